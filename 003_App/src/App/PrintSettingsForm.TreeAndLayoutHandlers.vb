' Handlers for a print settings form: alignment toolbar buttons, a navigation tree, and numeric
' and text inputs that write into FormatCommand.Options. Most option handlers then re-render
' through PrintReport(False, Defaults.MarkupKind.Standard). FormatCommand.SuppressOptionEvents is
' shared state that every guarded handler checks first. _optionsTreeNode holds the last selected
' tree node: OnNodeSelected writes it, and both tree handlers read it.
Imports System.Windows.Forms


Namespace App
Partial Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

#Region " Event Handlers "

    ''' <summary>
    ''' The clicked button's Tag is compared against three table strings. The match sets the
    ''' alignment and pushes only its own button by index 0, 1 or 2, so the toolbar order must be
    ''' left, center, right. A Tag that matches none changes nothing. This handler stores the
    ''' alignment but does not call PrintReport.
    ''' </summary>
    Private Sub OnAlignmentButtonClick( _
                              ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Dim errorText As String = ""

        Try

            ' While SuppressOptionEvents is True the handlers do nothing. This keeps values written
            ' back into the controls from storing themselves again and re-rendering.
            If Not FormatCommand.SuppressOptionEvents Then

                Select Case e.Button.Tag
                    Case StringTable.ReadString(32442)
                        FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Left
                        AlignmentToolBar.Buttons(0).Pushed = True
                        AlignmentToolBar.Buttons(1).Pushed = False
                        AlignmentToolBar.Buttons(2).Pushed = False
                    Case StringTable.ReadString(44542)
                        FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Center
                        AlignmentToolBar.Buttons(0).Pushed = False
                        AlignmentToolBar.Buttons(1).Pushed = True
                        AlignmentToolBar.Buttons(2).Pushed = False
                    Case StringTable.ReadString(32458)
                        FormatCommand.Options.PrintOptions.Alignment = FormatCommand.ReferenceKind.Right
                        AlignmentToolBar.Buttons(0).Pushed = False
                        AlignmentToolBar.Buttons(1).Pushed = False
                        AlignmentToolBar.Buttons(2).Pushed = True

                End Select

            End If

        Catch ex As System.Exception
            ' Exceptions are logged and swallowed, so a failure leaves the alignment and button
            ' states as they were when the throw happened.
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub

    ''' <summary>
    ''' Walks down through FirstNode until it reaches a node with no descendants (GetNodeCount(True)
    ''' counts the whole subtree), then selects it. If that leaf shares a parent with the remembered
    ''' node, the remembered node is selected instead. For example, if a group's first leaf is A and
    ''' B under the same parent was last shown, B is reselected. Two top-level nodes both have
    ''' Nothing as parent, so they also count as siblings.
    ''' </summary>
    Private Sub SelectFirstLeaf( _
                              ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.TreeViewEventArgs)

        Dim node As TreeNode = e.Node

        While True

            If node.GetNodeCount(True) = 0 Then
                If _optionsTreeNode Is Nothing Then
                    NavigationTree.SelectedNode = node
                ElseIf node.Parent Is _optionsTreeNode.Parent Then
                    NavigationTree.SelectedNode = _optionsTreeNode
                Else
                    NavigationTree.SelectedNode = node
                End If
                Exit While
            Else
                node = node.FirstNode
            End If

        End While

    End Sub

    ''' <summary>
    ''' Finds the root of the new selection and the root of the previous one. If the roots differ
    ''' and the old root has children, the old root is collapsed and given image 1. The new node is
    ''' then expanded, its tab shown and its image set to match. Finally it is remembered and its
    ''' parent's images are reset.
    ''' </summary>
    Private Sub OnNodeSelected( _
                              ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.TreeViewEventArgs)

        Dim selectedNode As TreeNode = e.Node
        Dim rootNode As TreeNode = selectedNode

        ' Go to the root
        '-----------------
        While True
            If rootNode.Parent Is Nothing Then
                Exit While
            Else
                rootNode = rootNode.Parent
            End If
        End While

        ' This must run before _optionsTreeNode is overwritten further down, because it climbs
        ' from the previous selection to that selection's root.
        If Not _optionsTreeNode Is Nothing Then
            Dim previousRoot As TreeNode = _optionsTreeNode
            While True
                If previousRoot.Parent Is Nothing Then
                    If Not rootNode Is previousRoot Then
                        If previousRoot.GetNodeCount(True) > 0 Then
                            previousRoot.Collapse()
                            previousRoot.ImageIndex = 1
                        End If
                    End If

                    Exit While
                Else
                    previousRoot = previousRoot.Parent
                End If
            End While
        End If

        If Not selectedNode.IsExpanded Then
            selectedNode.Expand()
        End If

        SelectTabForNode(selectedNode)

        ' Only images 0 and 1 are swapped, to show the expanded or collapsed state after the
        ' Expand call above. Nodes that use any other image index keep it.
        Select Case selectedNode.ImageIndex
            Case 0, 1
                If selectedNode.IsExpanded Then
                    selectedNode.ImageIndex = 0
                Else
                    selectedNode.ImageIndex = 1
                End If
        End Select

        _optionsTreeNode = selectedNode
        If Not selectedNode.Parent Is Nothing Then
            ResetNodeImages(selectedNode.Parent)
        End If

    End Sub

    ''' <summary>
    ''' The new value is copied into the intensity only when it differs from the stored one. The
    ''' flag is raised around PrintReport so that controls changed during the render do not run
    ''' their handlers.
    ''' </summary>
    Private Sub OnAlphaBlendChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        Dim errorText As String = ""

        If Not FormatCommand.SuppressOptionEvents Then
            Try
                Dim v As Decimal = ScaleNumeric.Value
                If Not FormatCommand.Options.AlternateLines.Intensity = v Then
                    FormatCommand.Options.AlternateLines.Intensity = v
                    FormatCommand.SuppressOptionEvents = True
                    PrintReport(False, Defaults.MarkupKind.Standard)
                    FormatCommand.SuppressOptionEvents = False
                End If
            Catch ex As System.Exception
                ' The flag is cleared on failure too. Otherwise one exception would leave every
                ' guarded handler disabled.
                FormatCommand.SuppressOptionEvents = False
                FormatCommand.LogError(ex, errorText)
            End Try
        End If
    End Sub

#Region " Settings Handlers "

    Private Sub OnImageFolderChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)
        ' This stores the value only, with no guard or refresh. The folder is read at the next
        ' render.
        FormatCommand.Options.PrintOptions.ImageFolder = FilePathTextBox.Text
    End Sub

#Region " Top Margin "

    ''' <summary>
    ''' The equality test skips the render when the control is set to the value already stored.
    ''' </summary>
    Private Sub OnTopMarginChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        If Not FormatCommand.SuppressOptionEvents Then
            ' PointSizeNumeric shows the bottom margin (LoadOptions), so its value is the bottom margin.
            Dim v As Decimal = PointSizeNumeric.Value
            If Not FormatCommand.Options.PageSetup.PageMargins.Bottom = v Then
                FormatCommand.Options.PageSetup.PageMargins.Bottom = v
                PrintReport(False, Defaults.MarkupKind.Standard)
            End If
        End If

    End Sub
#End Region

#Region " Header "

    ''' <summary>
    ''' There is no equality test here, so every text change, keystroke by keystroke, re-renders the
    ''' report.
    ''' </summary>
    Private Sub OnHeaderChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        If Not FormatCommand.SuppressOptionEvents Then
            FormatCommand.Options.HeaderText.Title = HeaderInput.Text
            PrintReport(False, Defaults.MarkupKind.Standard)
        End If

    End Sub
#End Region

#Region " Title "

    ''' <summary>
    ''' The title is stored trimmed, so "  Report " becomes "Report". Nothing is re-rendered here.
    ''' </summary>
    Private Sub OnTitleChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)
        '------------------------------------------------

        If Not FormatCommand.SuppressOptionEvents Then
            FormatCommand.Options.DocumentTitle = FooterTextBox.Text.Trim


        End If

    End Sub
#End Region

#Region " Right Margin "

    ''' <summary>
    ''' Like the other margin handlers, this stores the value and re-renders only when it changed.
    ''' </summary>
    Private Sub OnRightMarginChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        If Not FormatCommand.SuppressOptionEvents Then
            ' RightMarginInput shows the left margin (LoadOptions), so its value is the left margin.
            Dim v As Decimal = RightMarginInput.Value
            If Not FormatCommand.Options.PageSetup.PageMargins.Left = v Then
                FormatCommand.Options.PageSetup.PageMargins.Left = v
                PrintReport(False, Defaults.MarkupKind.Standard)
            End If
        End If

    End Sub
#End Region

#Region " Line Number Interval "

    Private Sub OnLineNumberIntervalChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        If Not FormatCommand.SuppressOptionEvents Then
            ' Unlike the margins, this re-renders even when the value is unchanged.
            FormatCommand.Options.LineNumbering.Interval = LineSpacingInput.Value
            PrintReport(False, Defaults.MarkupKind.Standard)
        End If

    End Sub
#End Region

#Region " Left Margin "

    ''' <summary>
    ''' The same store-if-changed-then-render pattern as the other margins.
    ''' </summary>
    Private Sub OnLeftMarginChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        If Not FormatCommand.SuppressOptionEvents Then
            ' BottomMarginUpDown shows the right margin (LoadOptions), so its value is the right margin.
            Dim v As Decimal = BottomMarginUpDown.Value
            If Not FormatCommand.Options.PageSetup.PageMargins.Right = v Then
                FormatCommand.Options.PageSetup.PageMargins.Right = v
                PrintReport(False, Defaults.MarkupKind.Standard)
            End If
        End If

    End Sub

#End Region


    ''' <summary>
    ''' The same pattern, applied to the top margin.
    ''' </summary>
    Private Sub OnBottomMarginChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        If Not FormatCommand.SuppressOptionEvents Then
            ' BottomMarginInput shows the top margin (LoadOptions), so its value is the top margin.
            Dim v As Decimal = BottomMarginInput.Value
            If Not FormatCommand.Options.PageSetup.PageMargins.Top = v Then
                FormatCommand.Options.PageSetup.PageMargins.Top = v
                PrintReport(False, Defaults.MarkupKind.Standard)
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' The footer title comes from DataPathBox and re-renders on every change without comparing
    ''' values.
    ''' </summary>
    Private Sub OnFooterChanged( _
                              ByVal sender As Object, _
                              ByVal e As System.EventArgs)

        If Not FormatCommand.SuppressOptionEvents Then
            FormatCommand.Options.FooterText.Title = DataPathBox.Text
            PrintReport(False, Defaults.MarkupKind.Standard)
        End If

    End Sub


    ''' <summary>
    ''' Styles ColorLabel2 from the font, size, bold and color inputs.
    ''' </summary>
    Private Sub UpdatePreview()

        '----------------------------------------------------------
        With Me.ColorLabel2
            '----------------------------------------------------------

            .BorderStyle = BorderStyle.FixedSingle
            ' EncodingComboBox text is used as the font family name and FontSizeBox text as the
            ' size. CType throws if the size text is not numeric, and this method has no Try block
            ' to catch it.
            .Font = New Drawing.Font(EncodingComboBox.Text, CType(FontSizeBox.Text, Single))
            If BoldCheck.Checked Then
                ' Xor toggles bold on the newly built font. That font uses the regular style, so
                ' the result is bold.
                .Font = New Drawing.Font(Me.ColorLabel2.Font.Name, Me.ColorLabel2.Font.Size, Me.ColorLabel2.Font.Style Xor Drawing.FontStyle.Bold)
            End If

            .ForeColor = Me.BorderColorPicker.Color
            .BackColor = Me.BackgroundColorPicker.Color


            '----------------------------------------------------------
        End With
        '----------------------------------------------------------

    End Sub

#End Region

End Class
End Namespace
