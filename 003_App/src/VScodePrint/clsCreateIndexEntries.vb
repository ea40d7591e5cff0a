#Region " Imports "

Imports VB = Microsoft.VisualBasic
Imports c1.C1Report
Imports c1.C1Preview
Imports BelveNex.PrintPreview

#End Region

Namespace VScodePrint
    ''' <summary>
    ''' Collects identifier-like words from code text into a help index and renders them as an index
    ''' area for a C1 preview document. NameStylePair and StyleSettings are small holders, and
    ''' StyleCollection stores StyleSettings keyed by their name. IndexBuilder carries the main
    ''' flow. Each AddEntry call takes the leading word of a routine's text, tags the given render
    ''' object with an anchor and records an occurrence that links back to that anchor.
    ''' CreateRenderArea then builds a RenderIndex from every entry that has occurrences and clears
    ''' the builder. All AddEntry calls for one index must therefore come before its
    ''' CreateRenderArea call.
    ''' </summary>
    Public Class clsGetCurrentProcedure
    End Class
End Namespace

Namespace App
#Region " Class NameStylePair "
    ''' <summary>
    ''' Pairs a name with a LanguageKind; the parameterless constructor leaves Name as Nothing and
    ''' Style at the enum's default value.
    ''' </summary>
    Class NameStylePair
        Private pvtName As String
        Private pvtStyle As FormatCommand.LanguageKind
        Public Sub New()
        End Sub
        Public Sub New(ByVal InName As String, ByVal InStyle As FormatCommand.LanguageKind)
            Me.pvtName = InName
            Me.pvtStyle = InStyle
        End Sub
        Friend Property Name() As String
            Get
                Name = pvtName
            End Get
            Set(ByVal value As String)
                pvtName = value
            End Set
        End Property
        Friend Property Style() As FormatCommand.LanguageKind
            Get
                Style = pvtStyle
            End Get
            Set(ByVal value As FormatCommand.LanguageKind)
                pvtStyle = value
            End Set
        End Property
    End Class
#End Region 'Class NameStylePair
#Region " Class StyleSettings "
    ''' <summary>
    ''' Holds one named text style as plain values; this code does not fix the units of Size,
    ''' Indent, Spacing or Padding.
    ''' </summary>
    Class StyleSettings
        Private pvtName As String
        Private pvtSize As Int32
        Private pvtIndent As Int32
        Private pvtSpacing As Int32
        Private pvtPadding As Int32
        Private pvtBold As Boolean
        Private pvtItalic As Boolean
        Friend Sub New()
        End Sub
        Friend Sub New(ByVal InName As String, ByVal InSize As Int32,
                       ByVal InIndent As Int32, ByVal InSpacing As Int32,
                       ByVal InPadding As Int32, ByVal InBold As Boolean,
                       ByVal InItalic As Boolean)
            Me.pvtName = InName
            Me.pvtSize = InSize
            Me.pvtIndent = InIndent
            Me.pvtSpacing = InSpacing
            Me.pvtPadding = InPadding
            Me.pvtBold = InBold
            Me.pvtItalic = InItalic
        End Sub
        Friend Property Name() As String
            Get
                Name = pvtName
            End Get
            Set(ByVal value As String)
                pvtName = value
            End Set
        End Property
        Friend Property Size() As Int32
            Get
                Size = pvtSize
            End Get
            Set(ByVal value As Int32)
                pvtSize = value
            End Set
        End Property
        Friend Property Indent() As Int32
            Get
                Indent = pvtIndent
            End Get
            Set(ByVal value As Int32)
                pvtIndent = value
            End Set
        End Property
        Friend Property Spacing() As Int32
            Get
                Spacing = pvtSpacing
            End Get
            Set(ByVal value As Int32)
                pvtSpacing = value
            End Set
        End Property
        Friend Property Padding() As Int32
            Get
                Padding = pvtPadding
            End Get
            Set(ByVal value As Int32)
                pvtPadding = value
            End Set
        End Property
        Friend Property Bold() As Boolean
            Get
                Bold = pvtBold
            End Get
            Set(ByVal value As Boolean)
                pvtBold = value
            End Set
        End Property
        Friend Property Italic() As Boolean
            Get
                Italic = pvtItalic
            End Get
            Set(ByVal value As Boolean)
                pvtItalic = value
            End Set
        End Property
    End Class
#End Region 'Class StyleSettings
#Region " Public Class StyleCollection "

    ''' <summary>
    ''' The key is the Name a style has when it is added, so renaming a stored StyleSettings later
    ''' does not move it to a new key.
    ''' </summary>
    Class StyleCollection
        Inherits System.Collections.DictionaryBase

        ''' <summary>
        ''' The underlying Hashtable throws on a duplicate name or a Nothing name, so callers must
        ''' check Contains first to add safely.
        ''' </summary>
        Friend Sub Add(ByVal InStyle As StyleSettings)
            Dictionary.Add(InStyle.Name, InStyle)
        End Sub

        Friend Sub Add(ByVal InName As String, ByVal InSize As Int32, ByVal InIndent As Int32,
                       ByVal InSpacing As Int32, ByVal InPadding As Int32, ByVal InBold As Boolean,
                       ByVal InItalic As Boolean)
            Dictionary.Add(InName, New StyleSettings(InName, InSize, InIndent,
                                                     InSpacing, InPadding, InBold,
                                                     InItalic))
        End Sub

        ''' <summary>
        ''' Removing a name that is not present does nothing and raises no error.
        ''' </summary>
        Friend Sub Remove(ByVal InName As String)
            Dictionary.Remove(InName)
        End Sub

        Friend Sub Remove(ByVal InStyle As StyleSettings)
            Dictionary.Remove(InStyle.Name)
        End Sub

        Friend Function Contains(ByVal InStyle As StyleSettings) As Boolean
            Contains = Dictionary.Contains(InStyle.Name)
        End Function

        Friend Function Contains(ByVal InName As String) As Boolean
            Contains = Dictionary.Contains(InName)
        End Function

        Friend Sub RemoveAll()
            Dictionary.Clear()
        End Sub

        Friend Function GetKeys() As ICollection
            GetKeys = Dictionary.Keys
        End Function

        ''' <summary>
        ''' Reading an absent name yields Nothing rather than throwing; assigning adds the name if
        ''' it is new, or replaces the stored style if it exists.
        ''' </summary>
        Default Friend Property Item(ByVal InName As String) As StyleSettings
            Get
                Item = DirectCast(Dictionary.Item(InName), StyleSettings)
            End Get
            Set(ByVal value As StyleSettings)
                Dictionary.Item(InName) = value
            End Set
        End Property
    End Class
#End Region 'Class StyleCollection


    Class IndexBuilder
        Private _moduleName As String
        ''' <summary>
        ''' Keyed by the extracted word with the default case-sensitive comparer, so "Foo" and "foo"
        ''' become separate index entries.
        ''' </summary>
        Private _pvtIndexEntryColl As Dictionary(Of String, IndexEntry)

        Sub New()
            _moduleName = "cclIndexEntry.New"
            _pvtIndexEntryColl = New Dictionary(Of String, IndexEntry)
        End Sub

        Friend Sub AddEntry(ByVal InVSCodeIndexEntryRoutine As String, ByVal InVSCodeIndexEntryRenderObject As RenderObject)
            Dim strParam1 As String = ""
            Dim sbTempIndexEntry As System.Text.StringBuilder
            Dim charIndexEntry As String
            Dim strTempIndexEntry As String
            Dim aryTempIndexEntry() As Char
            Dim intIndex As Int32
            Dim anchorIndexEntry As C1Anchor

            Try
                FormatCommand.Logger.BeginAction(_moduleName, "cclVSCodeIndexEntries", "")

                ' When help indexes are excluded, the call records nothing and adds no anchor.
                If Not (FormatCommand.Options.CollapseSettings.ExcludeHelpIndexes = FormatCommand.ContentAlignment2.Yes) Then

                    If Not InVSCodeIndexEntryRenderObject Is Nothing Then
                        ' Trimming first matters because a leading space would end the scan below
                        ' at once and give an empty word.
                        InVSCodeIndexEntryRoutine = InVSCodeIndexEntryRoutine.Trim()
                        aryTempIndexEntry = InVSCodeIndexEntryRoutine.ToCharArray
                        sbTempIndexEntry = New System.Text.StringBuilder
                        ' Copies characters until the first one outside the allowed set. For
                        ' example, "Print_Page(x)" yields "Print_Page", and the scan stops at "(".
                        For intIndex = 0 To (aryTempIndexEntry.Length - 1)
                            charIndexEntry = aryTempIndexEntry(intIndex)
                            Select Case charIndexEntry
                                Case "a" To "z", "A" To "Z", "0" To "9", "_", StringTable.ReadString(19898), "0"
                                    sbTempIndexEntry.Append(charIndexEntry)
                                Case Else
                                    Exit For
                            End Select
                        Next
                        strTempIndexEntry = sbTempIndexEntry.ToString
                        ' Rejects an empty result, anything FormatCommand.IsNumeric accepts, a
                        ' lone underscore, and any word starting with "0"; for instance "0x1F" is
                        ' dropped.
                        If Not String.IsNullOrEmpty(strTempIndexEntry) And Not FormatCommand.IsNumeric(strTempIndexEntry) And Not strTempIndexEntry = "_" And Not strTempIndexEntry.StartsWith("0") Then
                            anchorIndexEntry = Nothing
                            ' Only the first sighting of a word creates an entry; each later call
                            ' for the same word adds one more occurrence to that existing entry.
                            If Not Me._pvtIndexEntryColl.ContainsKey(strTempIndexEntry) Then
                                FormatCommand.Logger.AppendLog(String.Format("  Adding index Entry: {0}", strTempIndexEntry))
                                Me._pvtIndexEntryColl.Add(strTempIndexEntry, New IndexEntry(strTempIndexEntry))
                            End If
                            ' The anchor name joins the render object's hash code and the word. A
                            ' hash of 42 with "Foo" gives "VSCodeIE42_Foo_". The same object and
                            ' word therefore always produce the same name.
                            anchorIndexEntry = New C1Anchor(String.Format("VSCodeIE{0}_{1}_", InVSCodeIndexEntryRenderObject.GetHashCode(), strTempIndexEntry))
                            InVSCodeIndexEntryRenderObject.Anchors.Add(anchorIndexEntry)
                            ' The occurrence refers to the anchor by its name only, so the link
                            ' resolves to whatever anchor with that name the document holds.
                            Me._pvtIndexEntryColl.Item(strTempIndexEntry).Occurrences.Add(New IndexEntryOccurrence(New C1LinkTargetAnchor(anchorIndexEntry.Name)))
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Every exception is logged and absorbed, so the caller is never told that an
                ' entry may be missing.
                FormatCommand.LogError(ex, strParam1)
            End Try

        End Sub

        ''' <summary>
        ''' Clears the entries only; anchors already attached to render objects stay in place.
        ''' </summary>
        Friend Sub Reset()
            Me._pvtIndexEntryColl.Clear()
        End Sub

        Friend Sub RemoveEntry(ByVal InVSCodeIndexEntryName As String)
            Me._pvtIndexEntryColl.Remove(InVSCodeIndexEntryName)
        End Sub

        ''' <summary>
        ''' Returns an area holding the page header and one RenderIndex built from the collected
        ''' entries; the builder is emptied afterwards.
        ''' </summary>
        Friend Function CreateRenderArea(ByVal InDoc As S1PrintDocument, ByVal InIndexEntryStyle As C1.C1Preview.Style) As S1RenderArea
            Dim strParam As String = ""
            Dim rdrenGeneratedIndex As New RenderIndex
            Dim rdareaIndexEntry As New S1RenderArea(InDoc)

            Try
                FormatCommand.Logger.BeginAction(_moduleName, "GetIndexEntryRenderArea", "")
                'Added portion of code to toggle use of Color vs Black ink for Index Header

                rdareaIndexEntry.SetPageHeaderFooter("Help Index (VScodePrint)", FormatCommand.BuildHeader(), 3, False, False)

                FormatCommand.IsFirstHeadingPara = True
                FormatCommand.ProcessMessages()

                With rdrenGeneratedIndex
                    .HeadingStyle.FontName = InIndexEntryStyle.FontName
                    ' The heading is four points larger than the entry style, so a 10-point entry
                    ' font gives a 14-point heading.
                    .HeadingStyle.FontSize = (InIndexEntryStyle.FontSize + 4)
                    .HeadingStyle.FontBold = True

                    ' The ColorMode option selects dark blue headings; otherwise headings are
                    ' black.
                    If FormatCommand.Options.Fonts.ColorMode Then
                        .HeadingStyle.TextColor = System.Drawing.Color.DarkBlue
                    Else
                        .HeadingStyle.TextColor = System.Drawing.Color.Black
                    End If
                    .HeadingStyle.Padding.Top = CType("0.95", C1.C1Preview.Unit)

                    ' Only the first entry level is styled here, copying font name, size and
                    ' colour from the supplied style.
                    .EntryStyles(0).FontName = InIndexEntryStyle.FontName
                    .EntryStyles(0).FontSize = InIndexEntryStyle.FontSize
                    .EntryStyles(0).TextColor = InIndexEntryStyle.TextColor

                    ' Run-in layout with page numbers on the right, padded with spaces instead of
                    ' dot leaders.
                    .RunIn = True
                    .PageNumbersAtRight = True
                    .FillChar = " "c
                End With

                ' The RenderIndex is attached before its entries are filled; this works because
                ' the same object reference is filled afterwards.
                rdareaIndexEntry.Children.Add(rdrenGeneratedIndex)

                For Each entry As IndexEntry In Me._pvtIndexEntryColl.Values
                    ' Entries without occurrences are left out, so words removed or never anchored
                    ' produce no index line.
                    If entry.HasOccurrences Then
                        rdrenGeneratedIndex.Entries.Add(entry)
                    End If
                Next

            Catch ex As Exception
                FormatCommand.LogError(ex, strParam)
            End Try
            ' Runs after the Try block whether or not it failed, so the next index always starts
            ' empty and a partly built area is still returned.
            Reset()
            CreateRenderArea = rdareaIndexEntry
            Exit Function
        End Function

    End Class

End Namespace
