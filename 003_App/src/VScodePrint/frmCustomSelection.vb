' Shows the open solution as a checkable tree, built by App.SolutionTreeLoader inside the Visual
' Studio host, and lets the user choose what the CodeElementPrinter in Actions prints, previews or
' exports. RefreshTree is the central path. On first use it hooks the host events through
' InitializeActions and creates the loader and tree. Whenever App.FormatCommand.IsReady is set, it
' clears and reloads the tree and swaps it into picTreeView. Every host event handler sets
' IsReady, so the next refresh rebuilds the tree; most of them also show the wait panel until that
' refresh hides it. Save and Restore write and read one tab-separated line per node: its FullPath
' and its integer check state.
#Region " Imports "

Imports System.IO

Imports EnvDTE
Imports EnvDTE80

#End Region

Namespace VScodePrint
Partial Public Class frmCustomSelection

#Region " Private Constants "

    ''' <summary>
    ''' Passed as the first argument to Logger.BeginAction on each logged entry in this form.
    ''' </summary>
    Private Const kFileDescription As String = "CustomSelection"

#End Region '	Private Constants


#Region " Form Level Variables "

    Private fCheckedTags As Hashtable = New Hashtable
    ''' <summary>
    ''' Set from outside through the Actions property. The print, preview and export handlers call
    ''' GeneratePages on it, so it must be assigned before those buttons are used.
    ''' </summary>
    Private fActions As App.CodeElementPrinter
    Private flngStartTime As Long
    ''' <summary>
    ''' Guards InitializeActions so the host event handlers are attached only once. Both the Load
    ''' handler and RefreshTree check it, so whichever runs first does the hooking.
    ''' </summary>
    Private fblnInitialized As Boolean = False

#End Region '	Form Level Variables


#Region " Public Properties "

    ''' <summary>
    ''' Kept as fields so the host event objects stay referenced for as long as the handlers
    ''' attached in InitializeActions must keep firing. No Handles clauses use these fields;
    ''' AddHandler does all the wiring.
    ''' </summary>
    Private WithEvents m_CodeModelEvents As EnvDTE80.CodeModelEvents
    Private WithEvents m_ProjectItemsEvents As EnvDTE.ProjectItemsEvents
    Private WithEvents m_SolutionEvents As EnvDTE.SolutionEvents
    Private WithEvents m_ProjectsEvents As EnvDTE.ProjectsEvents

    ''' <summary>
    ''' Created lazily by the first RefreshTree and set back to Nothing in FormClosed, after which
    ''' the next RefreshTree builds a new one. Its ProgressChanged event updates the status label.
    ''' </summary>
    Private WithEvents m_SolutionLoader As App.SolutionTreeLoader
    ''' <summary>
    ''' Returns Nothing before the first RefreshTree or after FormClosed, so callers must check for
    ''' it.
    ''' </summary>
    Friend ReadOnly Property SolutionTreeAccess() As App.SolutionTreeLoader
        Get
            Return m_SolutionLoader
        End Get
    End Property
    ''' <summary>
    ''' The tree returned by the loader's CreateTree. RefreshTree replaces it with a fresh instance
    ''' on every rebuild and disposes the previous one.
    ''' </summary>
    Private fthvTreeView As App.CheckableTreeView
    Private fintNodeType As Integer = 0
    ''' <summary>
    ''' Passed as the reload argument when OnProjectRemoved refreshes the tree. It starts as False.
    ''' </summary>
    Private fblnShowClassView As Boolean = False
    ''' <summary>
    ''' Cleared when the solution closes. OnProjectRemoved rebuilds immediately only while it is
    ''' False, and OnProjectItemRemoved shows the wait panel only while it is True.
    ''' </summary>
    Private fblnAllowedToLoad As Boolean
    ''' <summary>
    ''' Refilled with translated text each time the form is activated.
    ''' </summary>
    Private fstrNewImageList As String = ""

#End Region '	Public Properties

    ''' <summary>
    ''' Builds only the designer controls. Event hooks and the tree are created later, by the Load
    ''' and Shown handlers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


#Region " Public Methods. "

#Region " Buttons "


#Region " Solution Events "

    ''' <summary>
    ''' Does not rebuild the tree. It marks the tree stale by setting IsReady and shows the
    ''' translated loading text, and the next RefreshTree does the reload and hides the panel.
    ''' </summary>
    Private Sub OnProjectAdded(ByVal sender As EnvDTE.Project)
        App.FormatCommand.IsReady = True

        WaitPanel.Visible = True
        WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
        ' Refresh repaints the label at once instead of waiting for the next paint message, so the
        ' text appears while the host is still busy.
        WaitLabel.Refresh()
    End Sub
    ''' <summary>
    ''' Marks the tree stale like the other handlers, but hides the wait panel instead of showing
    ''' it.
    ''' </summary>
    Private Sub OnProjectRenamed(ByVal sender As EnvDTE.Project, ByVal oldName As String)
        App.FormatCommand.IsReady = True

        WaitPanel.Visible = False
    End Sub
    ''' <summary>
    ''' Empties the loader's tree and clears fblnAllowedToLoad, so a later project removal triggers
    ''' an immediate rebuild.
    ''' </summary>
    Private Sub OnSolutionClosed()
        App.FormatCommand.IsReady = True

        ' The loader is Nothing if no refresh has run yet or after FormClosed.
        If Not m_SolutionLoader Is Nothing Then
            m_SolutionLoader.SolutionView.Nodes.Clear()
        End If
        fblnAllowedToLoad = False

        WaitPanel.Visible = False
    End Sub

#Region " Project Events "

    ''' <summary>
    ''' Because IsReady is set on the line before, the RefreshTree call made here does a full reload
    ''' rather than only a layout pass.
    ''' </summary>
    Private Sub OnProjectRemoved()
        App.FormatCommand.IsReady = True
        If Not fblnAllowedToLoad Then
            RefreshTree(fblnShowClassView, False)
        End If
    End Sub

    ''' <summary>
    ''' Project item added, renamed and opened share this same body: mark the tree stale and show
    ''' the loading text.
    ''' </summary>
    Private Sub OnProjectItemAdded(ByVal projectItem As EnvDTE.ProjectItem)
        App.FormatCommand.IsReady = True
        WaitPanel.Visible = True
        WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
        WaitLabel.Refresh()
    End Sub

    Private Sub OnProjectItemRenamed(ByVal projectItem As EnvDTE.ProjectItem, ByVal oldName As String)
        App.FormatCommand.IsReady = True
        WaitPanel.Visible = True
        WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
        WaitLabel.Refresh()
    End Sub

    Private Sub OnProjectItemOpened(ByVal projectItem As EnvDTE.ProjectItem)
        App.FormatCommand.IsReady = True
        WaitPanel.Visible = True
        WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
        WaitLabel.Refresh()
    End Sub

    ''' <summary>
    ''' Unlike the other item handlers, this one shows the wait panel only while fblnAllowedToLoad
    ''' is True; IsReady is set either way.
    ''' </summary>
    Private Sub OnProjectItemRemoved(ByVal projectItem As EnvDTE.ProjectItem)
        App.FormatCommand.IsReady = True
        If fblnAllowedToLoad Then
            WaitPanel.Visible = True
            WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
            WaitLabel.Refresh()
        End If
    End Sub

#End Region   '   Project Item Events
#End Region   '   Solution Events


#Region " Code Model Events "

    ''' <summary>
    ''' The three code-model handlers mark the tree stale on any element add, change or delete,
    ''' whatever element or change kind is passed.
    ''' </summary>
    Private Sub OnCodeModelElementAdded(ByVal sender As EnvDTE.CodeElement)
        App.FormatCommand.IsReady = True

        WaitPanel.Visible = True
        WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
        WaitLabel.Refresh()
    End Sub

    Private Sub OnCodeModelElementChanged(ByVal sender As EnvDTE.CodeElement, ByVal changeKind As EnvDTE80.vsCMChangeKind)
        App.FormatCommand.IsReady = True

        WaitPanel.Visible = True
        WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
        WaitLabel.Refresh()
    End Sub

    Private Sub OnCodeModelElementRemoved(ByVal parent As Object, ByVal sender As EnvDTE.CodeElement)
        App.FormatCommand.IsReady = True

        WaitPanel.Visible = True
        WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "loading")
        WaitLabel.Refresh()
    End Sub

    ''' <summary>
    ''' Takes the solution, project, project-item and code-model event objects from the host and
    ''' attaches each event to its own handler above. Runs once per form.
    ''' </summary>
    Private Sub InitializeActions()
        ' The cast to Events2 is needed because CodeModelEvents exists only on the EnvDTE80
        ' interface, not on the base Events object.
        Dim objEvents As EnvDTE80.Events2 = CType(App.FormatCommand.Dte.Events, EnvDTE80.Events2)
        m_SolutionEvents = objEvents.SolutionEvents
        m_ProjectsEvents = objEvents.ProjectsEvents
        m_ProjectItemsEvents = objEvents.ProjectItemsEvents
        m_CodeModelEvents = objEvents.CodeModelEvents
        AddHandler m_SolutionEvents.AfterClosing, AddressOf OnSolutionClosed
        AddHandler m_ProjectsEvents.ItemAdded, AddressOf OnProjectAdded
        AddHandler m_ProjectsEvents.ItemRenamed, AddressOf OnProjectRenamed
        AddHandler m_ProjectsEvents.ItemRemoved, AddressOf OnProjectRemoved
        AddHandler m_ProjectItemsEvents.ItemAdded, AddressOf OnProjectItemAdded
        AddHandler m_ProjectItemsEvents.ItemRemoved, AddressOf OnProjectItemRemoved
        AddHandler m_ProjectItemsEvents.ItemRenamed, AddressOf OnProjectItemRenamed
        AddHandler m_CodeModelEvents.ElementAdded, AddressOf OnCodeModelElementAdded
        AddHandler m_CodeModelEvents.ElementChanged, AddressOf OnCodeModelElementChanged
        AddHandler m_CodeModelEvents.ElementDeleted, AddressOf OnCodeModelElementRemoved
        ' Set last, so the flag is True only after every handler above has been attached.
        fblnInitialized = True
    End Sub

#End Region


    ''' <summary>
    ''' Asks for a target file, then writes the whole tree starting at the first root node. If the
    ''' dialog is cancelled, filename stays empty and nothing is written.
    ''' </summary>
    Private Sub ExportTreeViewToFile()
        'Use SaveFileDialog class to get a filename.
        Dim fileWriter As StreamWriter
        Dim phaseID As String = ""
        Dim filename As String = ""
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "Export", "")
            With FileSaveDialog
                .Filter = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "vsTXTfiles")
                ' FilterIndex is 1-based, so 2 selects the second description/pattern pair of the
                ' translated filter string.
                .FilterIndex = 2
                .DefaultExt = "txt"
                .CheckPathExists = True
                .FileName = "doOutputFile"
                If .ShowDialog() = DialogResult.OK Then
                    filename = .FileName
                End If
            End With

            'Only continue if filename is provided.          
            If Not (filename = "") Then
                'Open file for writing with UTF8 encoding, creating file if necessary.
                fileWriter = File.CreateText(filename)
                Try
                    ' An empty tree makes Nodes(0) throw; the outer Catch logs it. The Finally
                    ' still closes the writer when the recursion fails partway.
                    Call ExportTreeNodeToFile(m_SolutionLoader.SolutionView.Nodes(0), fileWriter)
                Finally
                    'Close the file to make sure it gets flushed.
                    fileWriter.Close()
                End Try
            End If
        Catch e As Exception
            App.FormatCommand.LogError(e, phaseID)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the node's FullPath, a tab and the integer value of its check state, then recurses
    ''' into the children, so parents come before children. For example, a root "Sln" with a child
    ''' "ProjA" gives "Sln&lt;tab&gt;n" then "Sln\ProjA&lt;tab&gt;m" with the tree's default
    ''' backslash separator.
    ''' </summary>
    Private Sub ExportTreeNodeToFile(ByVal objNode As System.Windows.Forms.TreeNode, ByVal file As StreamWriter)
        Dim strData As String = ""
        Dim objChild As System.Windows.Forms.TreeNode
        Dim enuState As App.Tier
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "Export", "")
            ' The state is read from fthvTreeView while the nodes being walked come from the
            ' loader's SolutionView.
            enuState = fthvTreeView.GetNodeCheckState(objNode)
            file.WriteLine(objNode.FullPath & vbTab & CInt(enuState))

            ' Each recursive call has its own Try, so a failing child subtree is logged and
            ' skipped while its siblings are still written.
            For Each objChild In objNode.Nodes
                ExportTreeNodeToFile(objChild, file)
            Next
        Catch e As Exception
            App.FormatCommand.LogError(e, strData)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a file in the Save format line by line with VB file-number I/O and reapplies states by
    ''' matching each path against the current tree. Only the Tertiary and Quaternary states are
    ''' restored; lines with any other state leave their node as it is.
    ''' </summary>
    Private Sub ImportTreeViewFromFile()
        Dim nodeStates As New Hashtable
        Dim file As String = ""
        Dim treeviewName As String = ""
        Dim fileNum As Integer

        Dim line As String
        Dim fields() As String
        Dim pathNode As TreeNode

        Dim state As App.Tier
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "Import", "")
            With FileOpenDialog
                .Filter = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "vsTXTfiles")
                .FilterIndex = 2
                .DefaultExt = "txt"
                .CheckFileExists = True
                .FileName = "doInputFile"
                If .ShowDialog() = DialogResult.OK Then
                    file = .FileName
                End If
            End With

            'Only continue if filename is provided. 
            If Not (file = "") Then
                ' FreeFile returns a file number not in use, which FileOpen, EOF, LineInput and
                ' FileClose then share.
                fileNum = FreeFile() 'Next free number 

                FileOpen(fileNum, file, OpenMode.Input)
                Dim row As Integer = 1
                Do While Not EOF(fileNum)
                    line = LineInput(fileNum)
                    ' fields(0) is the node path and fields(1) the state number. A line with no
                    ' tab yields only fields(0), so reading fields(1) throws and the inner Catch
                    ' skips that line, as it does for a non-numeric state.
                    fields = line.Split(vbTab)
                    Try
                        ' The search restarts from the root for each line, so a file of N lines
                        ' walks the tree N times.
                        pathNode = Me.FindTreeNode(Me.m_SolutionLoader.SolutionView.Nodes(0), fields(0))

                        If Not pathNode Is Nothing Then
                            state = CType(CInt(fields(1)), App.Tier)
                            If state = App.Tier.Tertiary Or state = App.Tier.Quaternary Then
                                ' Expand raises BeforeExpand, which calls the loader's
                                ' PruneItemNode on the node before its state is set.
                                pathNode.Expand()
                                m_SolutionLoader.SolutionView.SetNodeCheckState(pathNode, state)
                            End If
                        End If
                    Catch e As Exception
                    End Try
                    row = row + 1
                Loop
                FileClose(fileNum)
            End If
        Catch e As Exception
            App.FormatCommand.LogError(e, treeviewName)
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first search from objNode that checks a node before its children. It returns the first
    ''' node whose FullPath equals fullPath, or Nothing.
    ''' </summary>
    Private Function FindTreeNode(ByVal objNode As System.Windows.Forms.TreeNode, ByVal fullPath As String) As System.Windows.Forms.TreeNode
        Dim objChild As System.Windows.Forms.TreeNode
        Dim matchNode As System.Windows.Forms.TreeNode
        If objNode.FullPath = fullPath Then
            Return objNode
        Else
            ' Only nodes already present in each Nodes collection are searched; a path under a
            ' node whose children have not been loaded returns Nothing.
            For Each objChild In objNode.Nodes
                matchNode = Me.FindTreeNode(objChild, fullPath)
                If Not matchNode Is Nothing Then
                    Return matchNode
                End If
            Next
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Applies states from a table keyed by FullPath to a whole subtree. Any node whose path is not
    ''' a key gets Checked set to False, so the table must hold every node that should stay checked.
    ''' </summary>
    Private Sub ImportTreeNodeFromFile(ByVal objNode As System.Windows.Forms.TreeNode, ByVal nodeStates As Hashtable)
        Dim strData As String = ""
        Dim objChild As System.Windows.Forms.TreeNode
        Dim enuState As App.Tier
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "Import", "")
            If nodeStates.ContainsKey(objNode.FullPath) Then
                ' Table values are stored as Object and go through CInt before the cast to Tier,
                ' so a value that is not numeric throws and is logged.
                enuState = CType(CInt(nodeStates(objNode.FullPath)), App.Tier)
                m_SolutionLoader.SolutionView.SetNodeCheckState(objNode, enuState)
            Else
                objNode.Checked = False
            End If

            For Each objChild In objNode.Nodes
                ImportTreeNodeFromFile(objChild, nodeStates)
            Next

        Catch e As Exception
            App.FormatCommand.LogError(e, strData)
        End Try
    End Sub
    ''' <summary>
    ''' Gathers Tertiary nodes into checkedTags. A Tertiary solution, project, project item,
    ''' namespace, module or class node is added and its children are not visited. Any other
    ''' Tertiary code element is added and its children are searched as well. A node in any other
    ''' state is not added, but its children are searched. For example, a Tertiary class under a
    ''' non-Tertiary project yields just the class node.
    ''' </summary>
    Private Sub AddCheckedNodeToCollection(ByVal objNode As System.Windows.Forms.TreeNode, ByVal checkedTags As Collection)
        Dim strData As String = ""
        Dim objChild As System.Windows.Forms.TreeNode
        ' A node with no Tag gets an empty ControlProperties, so the type tests below see an unset
        ' elementType instead of failing on Nothing.
        Dim ptyElement As App.FormatCommand.ControlProperties = CType(If(objNode.Tag Is Nothing, New App.FormatCommand.ControlProperties, objNode.Tag), App.FormatCommand.ControlProperties)

        Dim enuState As App.Tier
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "UpdatSelections", "")
            If Not objNode Is Nothing Then
                enuState = m_SolutionLoader.SolutionView.GetNodeCheckState(objNode)
                If enuState = App.Tier.Tertiary Then
                    If TypeOf ptyElement.elementType Is EnvDTE.Solution Or TypeOf ptyElement.elementType Is EnvDTE.Project Or TypeOf ptyElement.elementType Is EnvDTE.ProjectItem Then
                        checkedTags.Add(objNode)
                    Else
                        ' Anything that is not a Solution, Project or ProjectItem is cast to
                        ' CodeElement. If that cast fails, the Catch logs it and the node is not
                        ' added.
                        Dim codElement As EnvDTE.CodeElement = CType(ptyElement.elementType, EnvDTE.CodeElement)

                        If codElement.Kind = vsCMElement.vsCMElementNamespace Or codElement.Kind = vsCMElement.vsCMElementModule Or codElement.Kind = vsCMElement.vsCMElementClass Then
                            checkedTags.Add(objNode)
                        Else
                            checkedTags.Add(objNode)
                            For Each objChild In objNode.Nodes
                                AddCheckedNodeToCollection(objChild, checkedTags)
                            Next
                        End If
                    End If
                Else
                    For Each objChild In objNode.Nodes
                        AddCheckedNodeToCollection(objChild, checkedTags)
                    Next
                End If
            End If

        Catch e As Exception
            App.FormatCommand.LogError(e, strData)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a label from the type of the node's Tag element: function, property, project item, or
    ''' a String taken as a project name. It then repeats this for each ancestor up to the root.
    ''' </summary>
    Private Sub GetItemCodeDefinition(ByVal objNode As System.Windows.Forms.TreeNode)
        Dim ptyElement As App.FormatCommand.ControlProperties
        Dim objName As String = ""

        Dim codFunction As EnvDTE.CodeFunction
        Dim codProperty As EnvDTE.CodeProperty
        Dim projItem As EnvDTE.ProjectItem
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "GetItemCodeDefinition", "")
            ptyElement = CType(If(objNode.Tag Is Nothing, New App.FormatCommand.ControlProperties, objNode.Tag), App.FormatCommand.ControlProperties)
            If TypeOf ptyElement.elementType Is EnvDTE.CodeElement Then
                Dim codElement As EnvDTE.CodeElement = CType(ptyElement.elementType, EnvDTE.CodeElement)
                If TypeOf codElement Is EnvDTE.CodeFunction Then
                    codFunction = CType(codElement, EnvDTE.CodeFunction)
                    objName = "Code Definition = " & codFunction.Name
                ElseIf TypeOf codElement Is EnvDTE.CodeProperty Then
                    codProperty = CType(codElement, EnvDTE.CodeProperty)
                    objName = "Code Property = " & codProperty.Name
                End If
            ElseIf TypeOf ptyElement.elementType Is EnvDTE.ProjectItem Then
                projItem = CType(ptyElement.elementType, EnvDTE.ProjectItem)
                objName = "Project Item = " & projItem.Name
            ElseIf TypeOf ptyElement.elementType Is String Then
                objName = "Project = " & ptyElement.elementType.ToString
            End If
            If Not IsNothing(objNode.Parent) Then
                GetItemCodeDefinition(objNode.Parent)
            End If
        Catch e As Exception
            App.FormatCommand.LogError(e, "")
        End Try
    End Sub

#End Region

#End Region '   Public Methods.


#Region " Form Events "

    ''' <summary>
    ''' Relabels the toolbar buttons by key with translated text on every activation, so a change of
    ''' language shows the next time the form is activated.
    ''' </summary>
    Private Sub frmCustomSelection_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        BottomToolBar.Buttons.Item("btnRefresh").Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "btnRefresh")
        BottomToolBar.Buttons.Item("btnSave").Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "btnSave")
        BottomToolBar.Buttons.Item("btnRestore").Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "btnRestore")

        fstrNewImageList = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "NewImageList")
    End Sub
    ''' <summary>
    ''' Cancelling every close request it handles keeps the form instance and its tree alive, and
    ''' hidden, for reuse. For the same reason FormClosed does not run after a close the user
    ''' starts.
    ''' </summary>
    Private Sub frmCustomSelection_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = True
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Drops the loader so the next RefreshTree builds a new one.
    ''' </summary>
    Private Sub frmCustomSelection_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        'clean up and remove all objects here
        m_SolutionLoader.ClearTrees()
        m_SolutionLoader = Nothing
    End Sub

    Private Sub frmCustomSelection_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        App.FormatCommand.Messages.ApplyTranslation(App.FormatCommand.SymbolKind.Current, Me, True)
        Me.Text = App.FormatCommand.StatusPrefix & App.StringTable.ReadString(465) & App.FormatCommand.StatusMessage
        ' On the first show fthvTreeView is Nothing, so a tree is created even when IsReady is
        ' False; nodes are loaded only if IsReady is True.
        RefreshTree(False, False)
    End Sub

    ''' <summary>
    ''' Print and export stay disabled while printing is unsupported. This is rechecked every time
    ''' the form's visibility changes.
    ''' </summary>
    Private Sub frmCustomSelection_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        tsPrint.Enabled = App.FormatCommand.IsPrintSupported
        tsExport.Enabled = App.FormatCommand.IsPrintSupported

    End Sub

    ''' <summary>
    ''' Hooks the host events and creates the loader if needed. When IsReady is set, it builds a
    ''' fresh tree, reloads the solution into it while the wait panel shows, expands the root and
    ''' puts the new tree in picTreeView. The wait panel is hidden at the end in every case,
    ''' including panels shown by the host event handlers.
    ''' </summary>
    Friend Sub RefreshTree(ByVal reload As Boolean, ByVal checkVisibleState As Boolean)
        Dim strPhaseID As String = ""
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "LoadTreeView", "")
            If Not fblnInitialized Then
                InitializeActions()
            End If
            If m_SolutionLoader Is Nothing Then
                m_SolutionLoader = New App.SolutionTreeLoader(CustomSelectionImages)
            End If
            ' A new tree is created on every ready refresh, each with its own expand and collapse
            ' handlers; the old instance is disposed further down.
            If App.FormatCommand.IsReady Or fthvTreeView Is Nothing Then
                fthvTreeView = CType(m_SolutionLoader.CreateTree(StateImages), App.CheckableTreeView)
                AddHandler fthvTreeView.BeforeExpand, AddressOf BeforeExpand
                AddHandler fthvTreeView.AfterExpand, AddressOf AfterExpand
                AddHandler fthvTreeView.AfterCollapse, AddressOf AfterCollapse
            End If
            If App.FormatCommand.IsReady Then
                fthvTreeView.Enabled = False
                WaitLabel.Text = App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, "updating")
                WaitLabel.Refresh()
                WaitPanel.Visible = True

                Dim tvwTreeView As App.CheckableTreeView = fthvTreeView
                ' BeginUpdate suppresses repainting while the nodes are cleared and reloaded;
                ' EndUpdate draws the result once.
                tvwTreeView.BeginUpdate()
                tvwTreeView.Nodes.Clear()
                m_SolutionLoader.LoadSolution(fthvTreeView, reload, checkVisibleState)
                If tvwTreeView.Nodes.Count > 0 Then
                    ' Expanding the root raises BeforeExpand and AfterExpand, so it is pruned by
                    ' the loader and its image index moves up by one.
                    tvwTreeView.Nodes(0).Expand()
                End If
                tvwTreeView.EndUpdate()

                ' Disposing a control removes it from its parent's Controls collection, so the
                ' loop runs downward to keep the remaining indexes valid. The previous tree is
                ' disposed here because it is no longer fthvTreeView.
                For intIndex As Integer = picTreeView.Controls.Count - 1 To 0 Step -1
                    If picTreeView.Controls(intIndex) IsNot fthvTreeView Then picTreeView.Controls(intIndex).Dispose()
                Next
                picTreeView.Controls.Clear()
                picTreeView.Controls.Add(fthvTreeView)


                Dim pctTreeView As App.CheckableTreeView = fthvTreeView
                pctTreeView.Dock = DockStyle.Fill
                pctTreeView.Location = New System.Drawing.Point(0, 0)
                pctTreeView.Name = "ftvTreeView"
                ' With Dock set to Fill, the panel's size overrides this Size once the tree is
                ' laid out.
                pctTreeView.Size = New System.Drawing.Size(472, 334)
                pctTreeView.ImageList = CustomSelectionImages


                fthvTreeView.Visible = True
                fthvTreeView.Enabled = True
            End If
            WaitPanel.Visible = False
            Me.BringToFront()
            StatusLabel.Text = ""
        Catch e As Exception
            App.FormatCommand.LogError(e, strPhaseID)
        End Try
    End Sub

    Friend Property Actions() As App.CodeElementPrinter
        Get
            Return fActions
        End Get
        Set(ByVal Value As App.CodeElementPrinter)
            fActions = Value
        End Set
    End Property

    ''' <summary>
    ''' Dispatches on the button's Tag text. "Reset" forces IsReady and rebuilds, "Save" exports and
    ''' "Restore" imports; any other tag does nothing, and a missing Tag throws on ToString and is
    ''' logged.
    ''' </summary>
    Private Sub tbrBottom_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles BottomToolBar.ButtonClick
        Dim strPhaseID As String = ""
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "ButtonClick", "")
            Select Case e.Button.Tag.ToString
                Case "Reset"
                    App.FormatCommand.IsReady = True
                    RefreshTree(False, False)
                Case "Save"
                    ExportTreeViewToFile()
                Case "Restore"
                    ImportTreeViewFromFile()
            End Select
        Catch e1 As Exception
            App.FormatCommand.LogError(e1, strPhaseID)
        End Try
    End Sub

    ''' <summary>
    ''' Collapsing subtracts one from the image index and expanding adds one, so a node moves
    ''' between two adjacent images in CustomSelectionImages. SelectedImageIndex follows, so the
    ''' selected node shows the same image.
    ''' </summary>
    Private Sub AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        e.Node.ImageIndex -= 1
        e.Node.SelectedImageIndex = e.Node.ImageIndex
    End Sub
    Private Sub AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        e.Node.ImageIndex += 1
        e.Node.SelectedImageIndex = e.Node.ImageIndex
    End Sub
    ''' <summary>
    ''' Lets the loader prune the node before its children are shown. The phase text is passed as
    ''' the action name for logging.
    ''' </summary>
    Private Sub BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)
        Dim strPhaseID As String = "functionReset"
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, strPhaseID, "")
            m_SolutionLoader.PruneItemNode(e.Node)
            StatusLabel.Text = ""

        Catch ex As Exception
            App.FormatCommand.LogError(ex, strPhaseID)
        End Try
    End Sub

    ''' <summary>
    ''' RefreshTree checks the same flag, so hooking happens once whether Load or Shown runs first.
    ''' </summary>
    Private Sub frmCustomSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not fblnInitialized Then InitializeActions()
    End Sub

    ''' <summary>
    ''' Runs for each ProgressChanged of the loader and shows the text it passes.
    ''' </summary>
    Private Sub SolutionLoader_ProgressChanged(ByVal counter As Integer, ByVal statusText As String) Handles m_SolutionLoader.ProgressChanged
        StatusLabel.Text = statusText
        App.FormatCommand.ProcessMessages()
    End Sub

    Private Sub btnDump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DumpButton.Click
        Dim intCounter As Integer = 1
        ' Passes the first root node and a counter starting at 1 to the loader's PrintTree; an
        ' empty tree makes the index throw.
        Call m_SolutionLoader.PrintTree(m_SolutionLoader.SolutionView.Nodes()(0), intCounter)
        StatusLabel.Text = "ClickSave"
        App.FormatCommand.ProcessMessages()
    End Sub

    ''' <summary>
    ''' Saves every image in the list under rootDirectory. rootDirectory is joined by plain
    ''' concatenation, so it needs a trailing separator. For example, index 3 with no key and the
    ''' Png format gives the name "3ImagelistindicatorPng", and the path then gets
    ''' "Imagelistindicator" and "Png" appended once more.
    ''' </summary>
    Public Sub ImageListToFiles(ByVal list As ImageList, _
                            ByVal rootDirectory As String, _
                            ByVal format As System.Drawing.Imaging.ImageFormat)
        Dim strFileName As String
        Dim intCounter As Integer = 0
        For Each img As Image In list.Images
            ' Images and Keys share positions in an ImageList, so the running counter pairs each
            ' image with its key.
            strFileName = list.Images.Keys(intCounter)

            If strFileName = "" Then
                strFileName = intCounter & "Imagelistindicator" & format.ToString
            Else
                If strFileName.StartsWith("Imagelistindicator") Then
                    strFileName = App.FormatCommand.GetTextAfter(strFileName, "Imagelistindicator")
                End If
                strFileName = strFileName.Replace("vbBackSlash", "vbUnderBar").Replace("vbForeSlash", "vbUnderBar").Replace("vbColon", "vbUnderBar")
            End If

            img.Save(rootDirectory & strFileName & "Imagelistindicator" & format.ToString)
            intCounter += 1
        Next
    End Sub

    ''' <summary>
    ''' Replaces every image in CustomSelectionImages with the matching files from the default file
    ''' path, using each file's name without its extension as the key and "New" when that name is
    ''' empty.
    ''' </summary>
    Private Sub ImportBitmaps()
        Dim dirinfo As New DirectoryInfo(App.FormatCommand.GetDefaultFilePath())
        Dim files As FileInfo() = dirinfo.GetFiles("ImagelistFilter")
        Me.CustomSelectionImages.Images.Clear()
        Dim fileinfo As FileInfo
        Dim myimg As Image
        Dim strFilename As String
        For Each fileinfo In files
            ' Copying into a new Bitmap lets the Using block dispose the source, because
            ' Image.FromFile keeps the file locked until its image is disposed.
            Using imgSource As Image = Image.FromFile(fileinfo.FullName)
                myimg = New Bitmap(imgSource)
            End Using
            strFilename = Path.GetFileNameWithoutExtension(fileinfo.FullName)
            If strFilename = "" Then strFilename = "New"
            If strFilename.StartsWith("Imagelistindicator") Then
                strFilename = strFilename.Substring(1)
            End If
            Me.CustomSelectionImages.Images.Add(strFilename, myimg)
        Next
    End Sub

    ''' <summary>
    ''' Prints with the SelectedProject scope. Nothing happens while the tree has no root, and
    ''' fActions must be set.
    ''' </summary>
    Private Sub tsPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsPrint.Click
        Dim objFolderOption As App.FormatCommand.ScopeKind
        Dim strPhaseID As String = ""
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "ToolStrip1_ItemClicked", "")
            StatusLabel.Text = ""
            objFolderOption = App.FormatCommand.ScopeKind.SelectedProject
            If Not (m_SolutionLoader.SolutionView.Nodes.Count < 1) Then
                fActions.GeneratePages(objFolderOption, m_SolutionLoader)
            End If
        Catch ex As Exception
            App.FormatCommand.LogError(ex, strPhaseID)
        End Try
    End Sub

    ''' <summary>
    ''' Same as print but with the ActiveDocument scope.
    ''' </summary>
    Private Sub tsPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsPreview.Click
        Dim objFolderOption As App.FormatCommand.ScopeKind
        Dim strPhaseID As String = ""
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "ToolStrip1_ItemClicked", "")
            StatusLabel.Text = ""
            objFolderOption = App.FormatCommand.ScopeKind.ActiveDocument
            If Not (m_SolutionLoader.SolutionView.Nodes.Count < 1) Then
                fActions.GeneratePages(objFolderOption, m_SolutionLoader)
            End If
        Catch ex As Exception
            App.FormatCommand.LogError(ex, strPhaseID)
        End Try
    End Sub

    Private Sub tsExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsExport.Click
        Dim objFolderOption As App.FormatCommand.ScopeKind
        Dim strPhaseID As String = ""
        Try
            App.FormatCommand.Logger.BeginAction(kFileDescription, "ToolStrip1_ItemClicked", "")
            StatusLabel.Text = ""
            objFolderOption = App.FormatCommand.ScopeKind.None
            ' The scope is always None here, so this test reduces to whether printing is
            ' supported: a message is shown if it is not, and pages are generated otherwise,
            ' provided the tree has a root.
            If objFolderOption = App.FormatCommand.ScopeKind.None And Not App.FormatCommand.IsPrintSupported Then
                App.FormatCommand.ShowMessage(String.Format(App.FormatCommand.Messages.GetTextByEnum(App.FormatCommand.SymbolKind.Current, App.StringTable.ReadString(40129)), App.StringTable.ReadString(24152)), "", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground)
            ElseIf m_SolutionLoader.SolutionView.Nodes.Count >= 1 Then
                fActions.GeneratePages(objFolderOption, m_SolutionLoader)
            End If
        Catch ex As Exception
            App.FormatCommand.LogError(ex, strPhaseID)
        End Try
    End Sub

    Private Sub frmCustomSelection_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Centers the wait panel in the client area. For example, a width of 800 and a panel width
        ' of 200 give Left = 300.
        WaitPanel.Left = (Me.ClientSize.Width - WaitPanel.Width) / 2
        WaitPanel.Top = (Me.ClientSize.Height - WaitPanel.Height) / 2
    End Sub


#End Region '   Form Events.

End Class
End Namespace
