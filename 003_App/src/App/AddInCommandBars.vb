' Builds the add-in's menus in the host IDE, a popup on the menu bar and one at the top of the
' code-window context menu, and turns executed commands into print, preview, export, formatting or
' dialog actions. InitializeAddIn links the custom-selection form, its CodeElementPrinter handler
' and the member enumerator, removes menus this instance still holds, then builds the menu bar and
' the context menu in that order. Each button is an EnvDTE named command whose name joins a prefix
' and a scope parameter with a string-table separator. HandleCommand splits that name into action
' and scope, records the scope through SetPrintWhat, and dispatches; ShutdownAddIn undoes the
' setup.
Imports Microsoft.VisualStudio.CommandBars

Namespace App
''' <summary>
''' Creates the VScodePrint menus and commands and handles their execution
''' </summary>
Friend Class AddInCommandBars

#Region "Class privates"

    Private Const cVScodePrintMenuHdlName = "clsMenuHandler"
    Private Const cVScodePrintCnstClassName = "VScodePrint"
    Private Const CBXX_STANDARD_TOOLBAR As String = "Standard"
    Private Const CBXX_MENUBAR As String = "MenuBar"
    Private Const CBXX_TOOLS_MENU As String = "Tools"
    Private Const CBXX_CODE_WINDOW_MENU As String = "Code Window"
    Private cbcVScodePrint As CommandBar
    ''' <summary>
    ''' Top-level popup placed first in the code-window context menu. Its submenus and buttons are
    ''' its children, so deleting this one control in CleanupContextMenuItems removes the whole
    ''' context-menu tree.
    ''' </summary>
    Private cbcCodeWindowVSCodePrintMenus As CommandBarControl
    ''' <summary>
    ''' Code-window command bar, looked up by name in CreateVSCodePrintContextMenu; it is the parent
    ''' of the context-menu popup.
    ''' </summary>
    Private cbcCodeWindowMenu As CommandBar
    Private cbcVScodePrintToolBar As CommandBarControl
    ''' <summary>
    ''' This field and the three after it hold the context-menu submenus. Each carries the Parameter
    ''' set by AddSubMenu, and AddMenuButton checks that Parameter for every button it adds beneath
    ''' it.
    ''' </summary>
    Private cbcCodeWindowExportMenu As CommandBarControl
    Private cbcCodeWindowPreviewMenu As CommandBarControl
    Private cbcCodeWindowPrintMenu As CommandBarControl
    Private cbcCodeWindowSmartFormatMenu As CommandBarControl
    ''' <summary>
    ''' Menu-bar Export submenu. Its Parameter is one of the two prefixes AddMenuButton tests, so
    ''' the buttons under it are disabled when they are created while printing is unsupported.
    ''' </summary>
    Private cbcMnuExport As CommandBarControl
    ''' <summary>
    ''' Top-level popup appended to the main menu bar. It is the parent of the four menu-bar
    ''' submenus and of the custom-selection, options, register, buy-now, help and about buttons.
    ''' CleanupUIMenuItems deletes it after the submenus.
    ''' </summary>
    Private cbcVScodePrintMenus As CommandBarControl
    ''' <summary>
    ''' Main menu bar, looked up by name in CreateVSCodePrintMenu.
    ''' </summary>
    Private cbcMenuBar As CommandBar
    Private cbcMnuPreview As CommandBarControl
    ''' <summary>
    ''' Menu-bar Print submenu. Like the Export one, its Parameter is a prefix that AddMenuButton
    ''' tests, so its buttons are disabled while FormatCommand.IsPrintSupported is False.
    ''' </summary>
    Private cbcMnuPrint As CommandBarControl
    Private cbcMnuSmartFormat As CommandBarControl
    Private cbcToolsMenu As CommandBar
    Private cbcStandardToolBar As CommandBar
    Private cbcMnuCustomSelection As CommandBarControl
    Private cbcBtnSmartFormat As CommandBarButton

    'FormKeyDown event hooking
    Private m_cfrmCustomSelection As VScodePrint.frmCustomSelection
    ''' <summary>
    ''' Runs print, preview and export, both for the custom-selection form, whose Actions property
    ''' points here, and for the menu commands in HandleCommand. InitializeAddIn gives it
    ''' m_oEnumerator through ProjectMembers, so it and this class share one enumerator.
    ''' </summary>
    Private m_oCustomSelectionHandler As CodeElementPrinter

    'used to enumerate solution members
    Private m_oEnumerator As VScodePrint.clsProjectItemMembers

    ''' <summary>
    ''' Each WithEvents field below holds a button returned by AddMenuButton. The menu-bar builder
    ''' fills the plain-named fields and the context-menu builder fills the _ContextMenu fields. A
    ''' rebuild overwrites them with the new controls.
    ''' </summary>
    Private WithEvents _AboutButton As CommandBarButton
    ''' <summary>
    ''' Assigned only when the menu bar is built while FormatCommand.IsPrintSupported is False. In
    ''' every other build this field is not touched.
    ''' </summary>
    Private WithEvents _BuyNowButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentClassButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentNamespaceButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentProcedureButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentProjectButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentProjectDetailsButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentProjectItemButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentSelectionButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentSolutionButton As CommandBarButton
    Private WithEvents _ContextMenuExportCurrentSolutionDetailsButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentClassButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentNamespaceButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentProcedureButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentProjectButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentProjectDetailsButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentProjectItemButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentSelectionButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentSolutionButton As CommandBarButton
    Private WithEvents _ContextMenuPreviewCurrentSolutionDetailsButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentClassButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentNamespaceButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentProcedureButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentProjectButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentProjectDetailsButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentProjectItemButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentSelectionButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentSolutionButton As CommandBarButton
    Private WithEvents _ContextMenuPrintCurrentSolutionDetailsButton As CommandBarButton
    Private WithEvents _ContextMenuSmartFormatCurrentClassButton As CommandBarButton
    Private WithEvents _ContextMenuSmartFormatCurrentNamespaceButton As CommandBarButton
    Private WithEvents _ContextMenuSmartFormatCurrentProcedureButton As CommandBarButton
    Private WithEvents _ContextMenuSmartFormatCurrentProjectButton As CommandBarButton
    Private WithEvents _ContextMenuSmartFormatCurrentProjectItemButton As CommandBarButton
    Private WithEvents _ContextMenuSmartFormatCurrentSelectionButton As CommandBarButton
    Private WithEvents _ContextMenuSmartFormatCurrentSolutionButton As CommandBarButton
    ''' <summary>
    ''' Both builders assign this field. The context menu is built second, so after InitializeAddIn
    ''' it holds the context-menu button.
    ''' </summary>
    Private WithEvents _CustomSelectionButton As CommandBarButton
    Private WithEvents _ExportCurrentClassButton As CommandBarButton
    Private WithEvents _ExportCurrentNamespaceButton As CommandBarButton
    Private WithEvents _ExportCurrentProcedureButton As CommandBarButton
    Private WithEvents _ExportCurrentProjectButton As CommandBarButton
    Private WithEvents _ExportCurrentProjectDetailsButton As CommandBarButton
    Private WithEvents _ExportCurrentProjectItemButton As CommandBarButton
    Private WithEvents _ExportCurrentSelectionButton As CommandBarButton
    Private WithEvents _ExportCurrentSolutionButton As CommandBarButton
    Private WithEvents _ExportCurrentSolutionDetailsButton As CommandBarButton
    Private WithEvents _HelpButton As CommandBarButton
    Private WithEvents _OptionsButton As CommandBarButton
    Private WithEvents _PreviewCurrentClassButton As CommandBarButton
    Private WithEvents _PreviewCurrentNamespaceButton As CommandBarButton
    Private WithEvents _PreviewCurrentProcedureButton As CommandBarButton
    Private WithEvents _PreviewCurrentProjectButton As CommandBarButton
    Private WithEvents _PreviewCurrentProjectDetailsButton As CommandBarButton
    Private WithEvents _PreviewCurrentProjectItemButton As CommandBarButton
    Private WithEvents _PreviewCurrentSelectionButton As CommandBarButton
    Private WithEvents _PreviewCurrentSolutionButton As CommandBarButton
    Private WithEvents _PreviewCurrentSolutionDetailsButton As CommandBarButton
    Private WithEvents _PrintCurrentClassButton As CommandBarButton
    Private WithEvents _PrintCurrentNamespaceButton As CommandBarButton
    Private WithEvents _PrintCurrentProcedureButton As CommandBarButton
    Private WithEvents _PrintCurrentProjectButton As CommandBarButton
    Private WithEvents _PrintCurrentProjectDetailsButton As CommandBarButton
    Private WithEvents _PrintCurrentProjectItemButton As CommandBarButton
    Private WithEvents _PrintCurrentSelectionButton As CommandBarButton
    Private WithEvents _PrintCurrentSolutionButton As CommandBarButton
    Private WithEvents _PrintCurrentSolutionDetailsButton As CommandBarButton
    ''' <summary>
    ''' Like _BuyNowButton, this is assigned only when the menu bar is built without print support.
    ''' </summary>
    Private WithEvents _RegisterButton As CommandBarButton
    Private WithEvents _SmartFormatCurrentClassButton As CommandBarButton
    Private WithEvents _SmartFormatCurrentNamespaceButton As CommandBarButton
    Private WithEvents _SmartFormatCurrentProcedureButton As CommandBarButton
    Private WithEvents _SmartFormatCurrentProjectButton As CommandBarButton
    Private WithEvents _SmartFormatCurrentProjectItemButton As CommandBarButton
    Private WithEvents _SmartFormatCurrentSelectionButton As CommandBarButton
    Private WithEvents _SmartFormatCurrentSolutionButton As CommandBarButton
    Private WithEvents cbcExport As CommandBarButton
    Private WithEvents cbcHelp As CommandBarButton
    Private WithEvents cbcOptions As CommandBarButton
    Private WithEvents cbcPreview As CommandBarButton
    Private WithEvents cbcPrint As CommandBarButton
    Private WithEvents cbcPrintWhat As CommandBarComboBox

#End Region 'Class privates

#Region " Constructor "

    ''' <summary>
    ''' Clears the menu-bar popup fields. The Nothing checks in the cleanup that starts
    ''' InitializeAddIn then skip every delete on first use. No controls exist until InitializeAddIn
    ''' runs.
    ''' </summary>
    Public Sub New()

        cbcVScodePrintToolBar = Nothing
        cbcMnuExport = Nothing
        cbcMnuPreview = Nothing
        cbcMnuPrint = Nothing
        cbcMnuSmartFormat = Nothing

    End Sub

#End Region 'Constructor

#Region "Implementation"

    ''' <summary>
    ''' Turns the scope part of a command name into a FormatCommand.PrintTag and stores it in
    ''' FormatCommand.Options.CollapseSettings.PrintWhat. HandleCommand reads that shared setting
    ''' right after this call. One string-table token is first removed from the input. The rest is
    ''' compared with the same scope tags whose resolved text the builders use as button captions.
    ''' The comparison is exact and case-sensitive. When nothing matches, PrintWhat keeps the value
    ''' left by the previous command.
    ''' </summary>
    Private Sub SetPrintWhat(ByVal strCommand As String)

        ' Replace removes every occurrence of the token anywhere in the string, not only at its
        ' start or end.
        Dim strTag As String = strCommand.Replace(StringTable.ReadString(465), "")

        ' The tags are tested in this order and the first exact match wins. Only one PrintWhat
        ' assignment runs per call.
        If strTag = StringTable.ReadString(22621) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentSolution
        ElseIf strTag = StringTable.ReadString(22652) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentSelection
        ElseIf strTag = StringTable.ReadString(22685) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProject
        ElseIf strTag = StringTable.ReadString(22714) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProjectItem
        ElseIf strTag = StringTable.ReadString(22751) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentNamespace
        ElseIf strTag = StringTable.ReadString(22784) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentClass
        ElseIf strTag = StringTable.ReadString(22809) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentMember
        ElseIf strTag = StringTable.ReadString(22836) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProcedure
        ElseIf strTag = StringTable.ReadString(22869) Then
            ' Either of the two details tags later makes HandleCommand refresh the
            ' custom-selection tree with details turned on.
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentSolutionDetails
        ElseIf strTag = StringTable.ReadString(22914) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProjectDetails
        ElseIf strTag = StringTable.ReadString(22957) Then
            FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CustomSelection
        End If

    End Sub

    ''' <summary>
    ''' Registers a named command for one menu entry and places its control at the end of the parent
    ''' popup. The command name is strCommandPrefix, the string-table separator and strParameter,
    ''' and strParameter is also stored on the button. If CreateNamedCommand fails and returns
    ''' Nothing, the AddControl call throws, and the calling builder's Try ends the whole build.
    ''' </summary>
    Private Function AddMenuButton(ByVal strCommandPrefix As String, ByVal cbcParent As CommandBarControl, _
                                   ByVal strCaption As String, ByVal strParameter As String, _
                                   ByVal blnBeginGroup As Boolean, ByVal intFaceId As Integer) As CommandBarButton

        Dim cbcControl As CommandBarControl
        Dim cmdCommand As EnvDTE.Command
        ' The cast throws InvalidCastException unless cbcParent is a popup. Every parent the
        ' builders pass comes from AddTopMenu or AddSubMenu, which both create popup controls.
        Dim objPopupControl As CommandBarPopup = CType(cbcParent, CommandBarPopup)
        Dim cbcButton As CommandBarButton = Nothing

        ' HandleCommand later splits the name it receives on this same separator. It acts only
        ' when there are exactly three parts, so neither the prefix nor the parameter may contain
        ' the separator. CreateNamedCommand normalises the name before registering it.
        cmdCommand = Me.CreateNamedCommand(strCommandPrefix & StringTable.ReadString(19895) & strParameter, strCaption, "", intFaceId)
        ' Position Count + 1 places the control after those already on the popup, so entries
        ' appear in the order the builders call this method.
        cbcControl = CType(cmdCommand.AddControl(objPopupControl.CommandBar, objPopupControl.CommandBar.Controls.Count + 1), CommandBarControl)
        cbcButton = CType(cbcControl, CommandBarButton)
        ' The scope string is kept on the control as well as in the command name. This is the same
        ' Parameter property that this method reads from the parent popup.
        cbcButton.Parameter = strParameter

        ' BeginGroup draws a separator line above the button. The builders use it before the
        ' details entries, the custom-selection entry, Smart format and the trailing option, help
        ' and about entries.
        If blnBeginGroup Then
            cbcButton.BeginGroup = True
        End If

        ' The parent popup's Parameter decides whether the button depends on printing support. It
        ' applies when the Parameter starts with either of the two string-table prefixes, which is
        ' the case for the menu-bar Print and Export submenus. Or evaluates both StartsWith calls.
        If objPopupControl.Parameter.StartsWith(StringTable.ReadString(22988)) Or objPopupControl.Parameter.StartsWith(StringTable.ReadString(23025)) Then
            ' The flag is read only at creation time. A later change in support does not re-enable
            ' the button until the menus are rebuilt, as HandleCommand does after registration.
            If Not FormatCommand.IsPrintSupported Then
                cbcButton.Enabled = False
            End If
        End If

        Return cbcButton

    End Function

    ''' <summary>
    ''' Returns a freshly registered EnvDTE command for strName, so a rerun replaces a command
    ''' rather than adding a second one. Any command already registered under the add-in ProgID, the
    ''' joiner and the name is deleted first, and then AddNamedCommand creates the new one. Failures
    ''' are logged through LastMessage, and Nothing is returned. The logger action begun here is
    ''' reset in Finally on every path.
    ''' </summary>
    Private Function CreateNamedCommand(ByVal strName As String, ByVal strCaption As String, _
                                        ByVal strToolTip As String, ByVal intFaceId As Integer) As EnvDTE.Command

        Dim cmdCommand As EnvDTE.Command
        Dim strMsg As String = ""

        cmdCommand = Nothing
        ' Normalises the name by turning one string-table token into the separator. The name
        ' registered and later split by HandleCommand therefore uses only that separator.
        strName = strName.Replace(StringTable.ReadString(23060), StringTable.ReadString(19895))

        ' Drops the final character when the name ends with the separator. This happens when the
        ' parameter was empty or ended with the replaced token.
        If strName.EndsWith(StringTable.ReadString(19895)) Then
            strName = strName.Substring(0, strName.Length - 1)
        End If

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(23092), "")

            ' Commands.Item throws when no command of that name exists. On a first load that is
            ' the normal path, and the inner Catch only logs it and continues with cmdCommand
            ' still Nothing.
            Try
                FormatCommand.Logger.AppendLog(StringTable.ReadString(23117) & FormatCommand.AddIn.ProgID & StringTable.ReadString(1239) & strName & StringTable.ReadString(10782))
                cmdCommand = FormatCommand.Dte.Commands.Item(FormatCommand.AddIn.ProgID & StringTable.ReadString(1239) & strName, -1)
                cmdCommand.Delete()
                ' Cleared after a successful delete so the test below creates a new command. If
                ' Delete itself throws, cmdCommand keeps the old command, creation is skipped, and
                ' that old command is returned.
                cmdCommand = Nothing
            Catch ex As Exception
                FormatCommand.Logger.AppendLog(FormatCommand.AddIn.ProgID & StringTable.ReadString(1239) & strName & StringTable.ReadString(23160))
            End Try

            If cmdCommand Is Nothing Then
                FormatCommand.Logger.AppendLog(StringTable.ReadString(23187) & strName & StringTable.ReadString(23214) & strCaption & StringTable.ReadString(10782))

                ' Both branches make the same AddNamedCommand call, with MSOButton True so the
                ' bitmap argument is read as an Office face ID. The last argument is the same for
                ' every command the add-in creates.
                If intFaceId = 0 Then
                    cmdCommand = FormatCommand.Dte.Commands.AddNamedCommand(FormatCommand.AddIn, strName, strCaption, strToolTip, True, 0, Nothing, 16)
                Else
                    cmdCommand = FormatCommand.Dte.Commands.AddNamedCommand(FormatCommand.AddIn, strName, strCaption, strToolTip, True, intFaceId, Nothing, 16)
                End If
            Else
                FormatCommand.Logger.AppendLog(FormatCommand.AddIn.ProgID & StringTable.ReadString(1239) & strName & StringTable.ReadString(23247))
            End If

        Catch ex As Exception

            ' An exception from AddNamedCommand or the logger lands here. cmdCommand is then
            ' Nothing or still holds the old command, and that value is returned.
            Call FormatCommand.LogError(ex, FormatCommand.Logger.LastMessage)

        Finally
            Call FormatCommand.Logger.Reset()

        End Try

        ' Callers pass the result straight to AddControl without a Nothing check.
        Return cmdCommand

    End Function

    ''' <summary>
    ''' Adds a popup at the end of the parent popup's controls, using Missing for every optional
    ''' argument. It then stamps the popup with caption, group flag and Parameter. The Parameter set
    ''' here is what AddMenuButton tests for each child button, so changing it can change whether
    ''' those buttons are enabled.
    ''' </summary>
    Private Function AddSubMenu(ByVal cbcParent As CommandBarControl, ByVal strCaption As String, _
                                ByVal strParameter As String, ByVal intPosition As Integer, _
                                ByVal blnBeginGroup As Boolean) As CommandBarControl

        Dim objParentPopup As CommandBarPopup = CType(cbcParent, CommandBarPopup)
        ' The parent must be a popup, or the cast above throws. The added control is always
        ' created as a popup so it can hold child controls.
        Dim cbcControl As CommandBarControl = objParentPopup.Controls.Add(MsoControlType.msoControlPopup, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing)
        Dim objPopupControl As CommandBarPopup = CType(cbcControl, CommandBarPopup)

        objPopupControl.Caption = strCaption
        objPopupControl.BeginGroup = blnBeginGroup
        objPopupControl.Parameter = strParameter

        Return objPopupControl

    End Function

    ''' <summary>
    ''' Adds a popup to a top-level command bar at objPosition: Missing appends it, and 1 puts it
    ''' first. Temporary is passed as True, so the host does not keep the control after the
    ''' application closes. The caller keeps the returned control so cleanup can delete the whole
    ''' tree.
    ''' </summary>
    Private Function AddTopMenu(ByVal cbcBar As CommandBar, ByVal strCaption As String, _
                                ByVal strParameter As String, ByVal objPosition As Object) As CommandBarControl

        Dim objPopupControl As CommandBarPopup
        Dim cbcControl As CommandBarControl = cbcBar.Controls.Add(MsoControlType.msoControlPopup, System.Type.Missing, System.Type.Missing, objPosition, True)

        objPopupControl = CType(cbcControl, CommandBarPopup)
        objPopupControl.Caption = strCaption
        ' The new popup is made visible here. The builders set Visible again once all children are
        ' added.
        cbcControl.Visible = True

        Return cbcControl

    End Function

    ''' <summary>
    ''' Builds the code-window context-menu tree. It holds Preview, Print and Export submenus of
    ''' seven scope buttons each, a custom-selection button, and a Smart format submenu of six
    ''' buttons. It returns False and logs on the first exception. Controls created before the
    ''' failure stay in place, which is why InitializeAddIn runs the cleanups before building.
    ''' </summary>
    Private Function CreateVSCodePrintContextMenu() As Boolean
        'This will create the menu and submenu structure for VSCodePrint in the code window

        Dim strCaption As String
        Dim blnResult As Boolean
        Dim strError As String = StringTable.ReadString(23278)

        blnResult = True
        strCaption = StringTable.ReadString(17489)

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(23289), "")

            ' HostApplication.CommandBars is cast to the Office CommandBars collection. The
            ' code-window bar is then fetched by a name read from the string table. Item throws if
            ' that bar does not exist, and that ends the build with False.
            Dim objCommandBars As CommandBars = CType(FormatCommand.HostApplication.CommandBars, CommandBars)

            cbcCodeWindowMenu = objCommandBars.Item(StringTable.ReadString(23324))

            ' Position 1 puts the popup above the host's own context-menu entries.
            Me.cbcCodeWindowVSCodePrintMenus = Me.AddTopMenu(cbcCodeWindowMenu, strCaption, StringTable.ReadString(8289), 1)

            'Preview
            Me.cbcCodeWindowPreviewMenu = Me.AddSubMenu(cbcCodeWindowVSCodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(23347)), StringTable.ReadString(23362), 0, False)
            ' Each command name is this prefix joined to a scope parameter that the menu-bar
            ' buttons also use. Only the prefix can keep the two sets of names apart.
            ' CreateNamedCommand deletes and recreates any name already registered.
            Me._ContextMenuPreviewCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPreviewMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(23446), False, 0)
            Me._ContextMenuPreviewCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPreviewMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(23493), False, 0)
            Me._ContextMenuPreviewCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPreviewMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(23538), False, 0)
            Me._ContextMenuPreviewCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPreviewMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(23591), False, 0)
            Me._ContextMenuPreviewCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPreviewMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(23640), False, 0)
            Me._ContextMenuPreviewCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPreviewMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(23681), False, 0)
            Me._ContextMenuPreviewCurrentSelectionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPreviewMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22652)), StringTable.ReadString(23730), False, 0)

            'Print
            Me.cbcCodeWindowPrintMenu = Me.AddSubMenu(cbcCodeWindowVSCodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(23779)), StringTable.ReadString(23790), 0, False)
            ' Whether these print buttons are disabled without print support depends on whether
            ' this submenu's Parameter starts with one of the two prefixes AddMenuButton tests.
            Me._ContextMenuPrintCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPrintMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(23847), False, 0)
            Me._ContextMenuPrintCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPrintMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(23890), False, 0)
            Me._ContextMenuPrintCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPrintMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(23931), False, 0)
            Me._ContextMenuPrintCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPrintMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(23980), False, 0)
            Me._ContextMenuPrintCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPrintMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(24025), False, 0)
            Me._ContextMenuPrintCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPrintMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(24062), False, 0)
            Me._ContextMenuPrintCurrentSelectionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowPrintMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22652)), StringTable.ReadString(24107), False, 0)

            'Export
            Me.cbcCodeWindowExportMenu = Me.AddSubMenu(cbcCodeWindowVSCodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(24152)), StringTable.ReadString(24165), 0, False)
            Me._ContextMenuExportCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowExportMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(24224), False, 0)
            Me._ContextMenuExportCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowExportMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(24269), False, 0)
            Me._ContextMenuExportCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowExportMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(24312), False, 0)
            Me._ContextMenuExportCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowExportMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(24363), False, 0)
            Me._ContextMenuExportCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowExportMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(24410), False, 0)
            Me._ContextMenuExportCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowExportMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(24449), False, 0)
            Me._ContextMenuExportCurrentSelectionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowExportMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22652)), StringTable.ReadString(24496), False, 0)

            'Custom selection
            Me._CustomSelectionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowVSCodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(22957)), StringTable.ReadString(24543), True, 329)

            'Smart format
            Me.cbcCodeWindowSmartFormatMenu = Me.AddSubMenu(cbcCodeWindowVSCodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(24598)), StringTable.ReadString(24621), 0, True)
            ' Smart format offers six scopes in both menus and no selection or details entry. Its
            ' parameters match those of the menu-bar Smart format buttons.
            Me._ContextMenuSmartFormatCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowSmartFormatMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(24690), False, 0)
            Me._ContextMenuSmartFormatCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowSmartFormatMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(24745), False, 0)
            Me._ContextMenuSmartFormatCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowSmartFormatMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(24798), False, 0)
            Me._ContextMenuSmartFormatCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowSmartFormatMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(24859), False, 0)
            Me._ContextMenuSmartFormatCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowSmartFormatMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(24916), False, 0)
            Me._ContextMenuSmartFormatCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(23423), cbcCodeWindowSmartFormatMenu, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(24965), False, 0)

            ' The solution and project print entries of the context menu are disabled on every
            ' build, whatever FormatCommand.IsPrintSupported returns.
            _ContextMenuPrintCurrentSolutionButton.Enabled = False
            _ContextMenuPrintCurrentProjectButton.Enabled = False

            ' Visible is set only after all children exist. An exception partway through skips
            ' this line.
            cbcCodeWindowVSCodePrintMenus.Visible = True

        Catch ex As Exception

            ' The catch leaves any partly built popup attached to the code-window bar. Only the
            ' next cleanup removes it.
            blnResult = False
            Call FormatCommand.LogError(ex, FormatCommand.Logger.LastMessage)

        End Try

        Return blnResult

    End Function 'CreateVSCodePrintContextMenu

    ''' <summary>
    ''' Builds the menu-bar tree and returns False after logging the first exception. It holds
    ''' Preview, Print and Export submenus of nine buttons each: the seven scopes, then solution and
    ''' project details after a separator. A custom-selection entry, a six-button Smart format
    ''' submenu, and Options, Help and About entries follow. Register and Buy now entries are added
    ''' only when printing is unsupported.
    ''' </summary>
    Private Function CreateVSCodePrintMenu() As Boolean
        'This will create the menu and submenu structure for VSCodePrint on the menu bar

        Dim strCaption As String
        Dim blnResult As Boolean
        Dim strError As String = StringTable.ReadString(23278)

        blnResult = True
        strCaption = StringTable.ReadString(17489)

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(25022), "")

            Dim objCommandBars As CommandBars = CType(FormatCommand.HostApplication.CommandBars, CommandBars)

            ' The menu bar is looked up by a string-table name. Item throws if no bar has that
            ' name, which ends the build.
            cbcMenuBar = objCommandBars.Item(StringTable.ReadString(17474))

            ' Missing as the position appends the popup after the host's existing menus.
            Me.cbcVScodePrintMenus = Me.AddTopMenu(cbcMenuBar, strCaption, StringTable.ReadString(8289), System.Type.Missing)

            'Preview
            Me.cbcMnuPreview = Me.AddSubMenu(cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(23347)), StringTable.ReadString(25051), 0, False)
            ' Every menu-bar button uses this prefix. HandleCommand reads the action from the
            ' second part of the split command name, so the prefix must add no separator of its
            ' own.
            Me._PreviewCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(23446), False, 0)
            Me._PreviewCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(23493), False, 0)
            Me._PreviewCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(23538), False, 0)
            Me._PreviewCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(23591), False, 0)
            Me._PreviewCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(23640), False, 0)
            Me._PreviewCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(23681), False, 0)
            Me._PreviewCurrentSelectionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22652)), StringTable.ReadString(23730), False, 0)
            ' BeginGroup separates the seven single-scope entries from the two details entries.
            ' Either details scope later makes HandleCommand refresh the tree with details.
            Me._PreviewCurrentSolutionDetailsButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22869)), StringTable.ReadString(25107), True, 0)
            Me._PreviewCurrentProjectDetailsButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPreview, FormatCommand.Messages.ResolveText(StringTable.ReadString(22914)), StringTable.ReadString(25168), False, 0)

            'Print
            Me.cbcMnuPrint = Me.AddSubMenu(cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(23779)), StringTable.ReadString(23025), 0, False)
            ' This submenu's Parameter equals a prefix that AddMenuButton tests, so every print
            ' button here is disabled while FormatCommand.IsPrintSupported is False.
            Me._PrintCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(23847), False, 0)
            Me._PrintCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(23890), False, 0)
            Me._PrintCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(23931), False, 0)
            Me._PrintCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(23980), False, 0)
            Me._PrintCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(24025), False, 0)
            Me._PrintCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(24062), False, 0)
            Me._PrintCurrentSelectionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22652)), StringTable.ReadString(24107), False, 0)
            Me._PrintCurrentSolutionDetailsButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22869)), StringTable.ReadString(25227), True, 0)
            Me._PrintCurrentProjectDetailsButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuPrint, FormatCommand.Messages.ResolveText(StringTable.ReadString(22914)), StringTable.ReadString(25284), False, 0)

            'Export
            cbcMnuExport = AddSubMenu(cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(24152)), StringTable.ReadString(22988), 0, False)
            ' Export buttons follow the same rule as the print buttons, because the Export
            ' submenu's Parameter is the other tested prefix.
            Me._ExportCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(24224), False, 0)
            Me._ExportCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(24269), False, 0)
            Me._ExportCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(24312), False, 0)
            Me._ExportCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(24363), False, 0)
            Me._ExportCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(24410), False, 0)
            Me._ExportCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(24449), False, 0)
            Me._ExportCurrentSelectionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22652)), StringTable.ReadString(24496), False, 0)
            Me._ExportCurrentSolutionDetailsButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22869)), StringTable.ReadString(25339), True, 0)
            Me._ExportCurrentProjectDetailsButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuExport, FormatCommand.Messages.ResolveText(StringTable.ReadString(22914)), StringTable.ReadString(25398), False, 0)

            'Custom selection
            Me._CustomSelectionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(22957)), StringTable.ReadString(25455), True, 329)

            'Smart format
            Me.cbcMnuSmartFormat = Me.AddSubMenu(cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(24598)), StringTable.ReadString(25504), 0, True)
            ' Smart format buttons use the same scope parameters as the context-menu Smart format
            ' buttons. They differ from those only by the command prefix.
            Me._SmartFormatCurrentSolutionButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuSmartFormat, FormatCommand.Messages.ResolveText(StringTable.ReadString(22621)), StringTable.ReadString(24690), False, 0)
            Me._SmartFormatCurrentProjectButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuSmartFormat, FormatCommand.Messages.ResolveText(StringTable.ReadString(22685)), StringTable.ReadString(24745), False, 0)
            Me._SmartFormatCurrentProjectItemButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuSmartFormat, FormatCommand.Messages.ResolveText(StringTable.ReadString(22714)), StringTable.ReadString(24798), False, 0)
            Me._SmartFormatCurrentNamespaceButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuSmartFormat, FormatCommand.Messages.ResolveText(StringTable.ReadString(22751)), StringTable.ReadString(24859), False, 0)
            Me._SmartFormatCurrentClassButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuSmartFormat, FormatCommand.Messages.ResolveText(StringTable.ReadString(22784)), StringTable.ReadString(24916), False, 0)
            Me._SmartFormatCurrentProcedureButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcMnuSmartFormat, FormatCommand.Messages.ResolveText(StringTable.ReadString(22836)), StringTable.ReadString(24965), False, 0)

            'Options, registration, help and about
            Me._OptionsButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(25551)), StringTable.ReadString(25566), True, 548)

            ' The menus are rebuilt after registration, and this test then runs again. So these
            ' two entries show only while print support is missing.
            If Not FormatCommand.IsPrintSupported Then
                Me._RegisterButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(25599)), StringTable.ReadString(25616), False, -1)
                Me._BuyNowButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(25651)), StringTable.ReadString(25664), True, 0)
            End If

            ' Help and About each begin their own group, so a separator is drawn above each of
            ' them.
            Me._HelpButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(25695)), StringTable.ReadString(25704), True, 983)
            Me._AboutButton = Me.AddMenuButton(StringTable.ReadString(25090), cbcVScodePrintMenus, FormatCommand.Messages.ResolveText(StringTable.ReadString(25731)), StringTable.ReadString(25742), True, -1)

            ' Made visible only after every child exists. If an earlier step throws, this line is
            ' skipped.
            cbcVScodePrintMenus.Visible = True

        Catch ex As Exception

            blnResult = False
            Call FormatCommand.LogError(ex, FormatCommand.Logger.LastMessage)

        End Try

        Return blnResult

    End Function 'CreateVSCodePrintMenu

    ''' <summary>
    ''' Deletes the code-window popup tree and clears its field, so a second call finds Nothing and
    ''' does no work. An exception from Delete is caught here, so shutdown and initialisation
    ''' continue after it.
    ''' </summary>
    Private Sub CleanupContextMenuItems()

        Dim blnRes As Boolean
        Dim strMsg As String = ""

        blnRes = True

        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(25771), "")

            ' Deleting the code-window popup deletes its submenus and buttons with it.
            If (Not (Me.cbcCodeWindowVSCodePrintMenus Is Nothing)) Then
                ' Deleting the popup also removes the submenu and button controls beneath it. The
                ' _ContextMenu button fields still hold references to those removed controls.
                Me.cbcCodeWindowVSCodePrintMenus.Delete(System.Reflection.Missing.Value)
                Me.cbcCodeWindowVSCodePrintMenus = Nothing
            End If

        Catch ex As Exception

            blnRes = False

        End Try

    End Sub

    ''' <summary>
    ''' Drops the references to the menu-bar scope buttons, then deletes each menu-bar submenu and
    ''' finally the top popup. An exception stops the remaining deletes and is caught here, so the
    ''' caller carries on.
    ''' </summary>
    Private Sub CleanupUIMenuItems()

        Dim blnRes As Boolean
        Dim strMsg As String = ""

        blnRes = True

        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(25806), "")

            ' Only the scope buttons of the four menu-bar submenus are cleared here. The
            ' custom-selection, options, register, buy-now, help and about fields keep their
            ' references.
            _PrintCurrentSolutionButton = Nothing
            _PrintCurrentProjectButton = Nothing
            _PrintCurrentProjectItemButton = Nothing
            _PrintCurrentNamespaceButton = Nothing
            _PrintCurrentClassButton = Nothing
            _PrintCurrentProcedureButton = Nothing
            _PrintCurrentSelectionButton = Nothing
            _PrintCurrentSolutionDetailsButton = Nothing
            _PrintCurrentProjectDetailsButton = Nothing

            _PreviewCurrentSolutionButton = Nothing
            _PreviewCurrentProjectButton = Nothing
            _PreviewCurrentProjectItemButton = Nothing
            _PreviewCurrentNamespaceButton = Nothing
            _PreviewCurrentClassButton = Nothing
            _PreviewCurrentProcedureButton = Nothing
            _PreviewCurrentSelectionButton = Nothing
            _PreviewCurrentSolutionDetailsButton = Nothing
            _PreviewCurrentProjectDetailsButton = Nothing

            _ExportCurrentSolutionButton = Nothing
            _ExportCurrentProjectButton = Nothing
            _ExportCurrentProjectItemButton = Nothing
            _ExportCurrentNamespaceButton = Nothing
            _ExportCurrentClassButton = Nothing
            _ExportCurrentProcedureButton = Nothing
            _ExportCurrentSelectionButton = Nothing
            _ExportCurrentSolutionDetailsButton = Nothing
            _ExportCurrentProjectDetailsButton = Nothing

            _SmartFormatCurrentSolutionButton = Nothing
            _SmartFormatCurrentProjectButton = Nothing
            _SmartFormatCurrentProjectItemButton = Nothing
            _SmartFormatCurrentNamespaceButton = Nothing
            _SmartFormatCurrentClassButton = Nothing
            _SmartFormatCurrentProcedureButton = Nothing
            _SmartFormatCurrentSelectionButton = Nothing

            ' Each submenu is deleted before the top popup, and a field that is still Nothing is
            ' skipped. On the first InitializeAddIn every field is Nothing, so nothing is deleted.
            If (Not (Me.cbcMnuPreview Is Nothing)) Then
                Me.cbcMnuPreview.Delete(System.Reflection.Missing.Value)
            End If

            If (Not (Me.cbcMnuPrint Is Nothing)) Then
                Me.cbcMnuPrint.Delete(System.Reflection.Missing.Value)
            End If

            If (Not (Me.cbcMnuExport Is Nothing)) Then
                Me.cbcMnuExport.Delete(System.Reflection.Missing.Value)
            End If

            If (Not (Me.cbcMnuSmartFormat Is Nothing)) Then
                Me.cbcMnuSmartFormat.Delete(System.Reflection.Missing.Value)
            End If

            ' The top popup is deleted last, after its submenus.
            If (Not (Me.cbcVScodePrintMenus Is Nothing)) Then
                Me.cbcVScodePrintMenus.Delete(System.Reflection.Missing.Value)
            End If

        Catch ex As Exception

            blnRes = False

        End Try

    End Sub

    ''' <summary>
    ''' Shows the about box modally and disposes it once the dialog closes. The dialog result is not
    ''' used.
    ''' </summary>
    Private Sub ShowAboutForm()

        Dim objform As New AboutForm

        Dim res As System.Windows.Forms.DialogResult

        res = objform.ShowDialog
        objform.Dispose()

    End Sub

    ''' <summary>
    ''' Shows the buy-now dialog modally and disposes it when it closes.
    ''' </summary>
    Private Sub ShowBuyNowForm()

        Dim objform As New BuyNowDialog

        Dim res As System.Windows.Forms.DialogResult

        res = objform.ShowDialog
        objform.Dispose()

    End Sub

    ''' <summary>
    ''' Shows the single custom-selection form created in InitializeAddIn without blocking. The form
    ''' is restored from a minimised state and brought in front of other windows. InitializeAddIn
    ''' must have run, and ShutdownAddIn must not have run since, because ShutdownAddIn sets the
    ''' field to Nothing.
    ''' </summary>
    Private Sub ShowCustomSelectionForm()

        m_cfrmCustomSelection.WindowState = System.Windows.Forms.FormWindowState.Normal
        m_cfrmCustomSelection.Show()
        m_cfrmCustomSelection.Refresh()
        m_cfrmCustomSelection.BringToFront()

    End Sub

    ''' <summary>
    ''' Opens the help form at its table of contents. Topic argument 1 is passed unchanged.
    ''' </summary>
    Private Sub ShowHelpContents()

        Dim objform As New HelpForm()

        Call objform.ShowHelpTopic(System.Windows.Forms.HelpNavigator.TableOfContents, 1)

    End Sub

    ''' <summary>
    ''' Builds a new options dialog in FormatCommand.Options2 behind a splash form, shows it
    ''' modally, and acts on the result. FormatCommand.ProcessMessages is called after each slow
    ''' step. Options2 exists only while this method runs, because Finally clears it on every path,
    ''' including a failure during loading.
    ''' </summary>
    Private Sub ShowOptionsForm()

        Dim strError As String = ""
        Dim frmSplash As TitleBarForm = Nothing

        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(25829), "")

            Dim res As System.Windows.Forms.DialogResult
            Dim strTempSettingsPath As String = ""

            ' The splash is shown before PrintSettingsForm is created, so it is on screen
            ' throughout loading, translation and control population.
            frmSplash = New TitleBarForm()
            frmSplash.Show()
            FormatCommand.ProcessMessages()

            FormatCommand.Options2 = New PrintSettingsForm()
            FormatCommand.Options2.LoadOptions()
            FormatCommand.ProcessMessages()

            ' Translation is applied after LoadOptions and before PopulateControls(False), which
            ' fills the controls from the loaded options.
            FormatCommand.Messages.ApplyTranslation(FormatCommand.SymbolKind.OptionsForm, FormatCommand.Options2, True)
            FormatCommand.ProcessMessages()

            FormatCommand.Options2.PopulateControls(False)
            FormatCommand.ProcessMessages()

            ' The splash closes before the dialog appears. Finally disposes it again, covering
            ' exceptions thrown before this line.
            frmSplash.Dispose()

            ' The path is the temp folder joined with the assembly name plus a fixed suffix; with
            ' a temp folder of C:\Temp\ and an assembly named Foo it begins C:\Temp\Foo. The
            ' settings are saved to it before the dialog opens, and the same path goes to the sync
            ' call when the dialog is not accepted.
            strTempSettingsPath = IO.Path.Combine(IO.Path.GetTempPath, My.Application.Info.AssemblyName & StringTable.ReadString(19629))
            FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(25856), strTempSettingsPath)

            ' The modal dialog blocks until the user closes it. Its result chooses between the two
            ' branches below.
            res = FormatCommand.Options2.ShowDialog()

            ' OK saves the settings and marks the add-in ready. Any other result syncs the file at
            ' strTempSettingsPath with the application data folder instead.
            If res = System.Windows.Forms.DialogResult.OK Then
                FormatCommand.Options.SaveSettingsFile(StringTable.ReadString(25959), "")
                FormatCommand.IsReady = True
            Else
                Dim oSyncer As New XmlSyncer()

                Dim blnResult As Boolean = oSyncer.SyncFiles(strTempSettingsPath, FormatCommand.GetAppDataFolder())
            End If

        Catch ex As Exception

            Call FormatCommand.LogError(ex, strError)

        Finally
            Call FormatCommand.Logger.Reset()
            If frmSplash IsNot Nothing Then
                frmSplash.Dispose()
            End If
            ' Cleared on every path, so FormatCommand.Options2 is set only while this dialog is
            ' being prepared or shown.
            FormatCommand.Options2 = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Shows the registration dialog modally and disposes it. HandleCommand checks
    ''' FormatCommand.IsPrintSupported after this returns and may rebuild the menus.
    ''' </summary>
    Private Sub ShowRegisterForm()

        Dim objform As New RegistrationForm

        Dim res As System.Windows.Forms.DialogResult

        res = objform.ShowDialog
        objform.Dispose()

    End Sub

#End Region 'Implementation

#Region "Command Handling"

    ''' <summary>
    ''' Sets up this instance: it creates and links the custom-selection form, its action handler
    ''' and the member enumerator. It then runs both cleanups and builds the menu bar, followed by
    ''' the context menu only if the menu bar succeeded. It returns True only when both builders
    ''' succeed. HandleCommand calls it again after ShutdownAddIn when registration turns print
    ''' support on.
    ''' </summary>
    Friend Function InitializeAddIn() As Boolean

        Dim blnResult As Boolean = False

        m_oCustomSelectionHandler = New CodeElementPrinter()
        m_oEnumerator = New VScodePrint.clsProjectItemMembers()
        m_cfrmCustomSelection = New VScodePrint.frmCustomSelection()
        ' The form gets the handler as its Actions, and the handler gets the enumerator this class
        ' holds. All three share state for the custom-selection and menu commands.
        m_cfrmCustomSelection.Actions = m_oCustomSelectionHandler
        m_oCustomSelectionHandler.ProjectMembers = m_oEnumerator

        ' Cleanup runs before building, so a repeat call removes any popups still referenced by
        ' this instance before new ones are added.
        CleanupUIMenuItems()
        CleanupContextMenuItems()

        ' The context menu is attempted only after the menu bar succeeds. If the menu bar fails,
        ' the context menu is left unbuilt and False is returned.
        If CreateVSCodePrintMenu() Then
            If CreateVSCodePrintContextMenu() Then
                blnResult = True
            End If
        End If

        Return blnResult

    End Function

    ''' <summary>
    ''' Undoes InitializeAddIn. It disposes the custom-selection form, drops the handler and
    ''' enumerator, then deletes the context menu and the menu-bar controls. Errors are logged, and
    ''' the logger action is reset in Finally.
    ''' </summary>
    Friend Sub ShutdownAddIn()

        Dim strError As String = ""

        Try

            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(26060), "")

            ' After this point ShowCustomSelectionForm and the print, preview and export branches
            ' of HandleCommand need InitializeAddIn to run again.
            If m_cfrmCustomSelection IsNot Nothing Then
                m_cfrmCustomSelection.Dispose()
                m_cfrmCustomSelection = Nothing
            End If

            m_oCustomSelectionHandler = Nothing
            m_oEnumerator = Nothing

            ' The context menu is cleaned first here, the reverse of the order used in
            ' InitializeAddIn. Each cleanup catches its own exceptions.
            CleanupContextMenuItems()
            CleanupUIMenuItems()

        Catch ex As Exception

            Call FormatCommand.LogError(ex, strError)

        Finally
            Call FormatCommand.Logger.Reset()

        End Try

    End Sub

    ''' <summary>
    ''' Runs an executed command. Its name is split on the separator and acted on only when there
    ''' are exactly three parts: the second is the action and the third the scope. The scope is
    ''' stored through SetPrintWhat before dispatch. Print, preview and export refresh the
    ''' custom-selection tree and call RunPrintPreview. The other actions run formatting or open
    ''' dialogs. For the actions named in the clipboard guard, the clipboard is backed up before and
    ''' restored in an inner Finally.
    ''' </summary>
    Friend Sub HandleCommand(ByVal strCommandName As String, ByRef blnHandled As Boolean)

        Dim strError As String = ""

        Try
            Dim blnContinue As Boolean
            Dim oCulture As System.Globalization.CultureInfo
            Dim strPrintWhat As String
            Dim oClipboard As ClipboardSnapshot
            Dim eScope As FormatCommand.ScopeKind
            Dim strParts() As String
            Dim blnPrintDetails, blnPreviewDetails, blnExportDetails As Boolean

            FormatCommand.Logger.BeginAction(StringTable.ReadString(23063), StringTable.ReadString(26083), "")

            blnContinue = True
            ' A snapshot is created for every command, but it is used only by the actions in the
            ' clipboard guard.
            oClipboard = New ClipboardSnapshot()
            strError = StringTable.ReadString(26116)

            ' The UI culture is applied at the start of every command, before any dialog or
            ' message below is shown.
            FormatCommand.CultureSettings.ApplyUiCulture()
            oCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            ' Reset at the start of each command, so every run starts from 1 rather than from
            ' where the previous command stopped.
            FormatCommand.CurrentSourceLine = 1

            ' Split on the separator: a name A, separator, B, separator, C gives three parts, with
            ' B the action and C the scope. A prefix holding one more separator would give four
            ' parts, and the command would be ignored.
            strParts = Split(strCommandName, StringTable.ReadString(19895))

            ' Any other part count falls through to the outer Finally, and no action runs.
            If strParts.Length = 3 Then
                strCommandName = strParts(1)
                strPrintWhat = strParts(2)

                Select Case strCommandName
                    Case StringTable.ReadString(23779)
                        eScope = FormatCommand.ScopeKind.SelectedProject
                    Case StringTable.ReadString(23347)
                        eScope = FormatCommand.ScopeKind.ActiveDocument
                    Case StringTable.ReadString(24152)
                        eScope = FormatCommand.ScopeKind.None
                    Case StringTable.ReadString(24598)
                        eScope = FormatCommand.ScopeKind.Solution
                End Select

                ' The scope must be stored before dispatch, because the print, preview and export
                ' branches read PrintWhat to decide on details. A scope with no matching tag
                ' leaves the previous command's value.
                SetPrintWhat(strPrintWhat)

                ' The same three-way test appears again in the inner Finally to restore the
                ' clipboard. The two tests must stay identical, or a backup would go unrestored or
                ' a restore would run without a backup.
                If strCommandName = StringTable.ReadString(23779) Or strCommandName = StringTable.ReadString(26155) Or strCommandName = StringTable.ReadString(24152) Then
                    strError = StringTable.ReadString(26172)

                    If Not oClipboard.BackupClipboard() Then
                        ' When the backup fails the user is asked. Yes cancels the command, and
                        ' any other answer continues without a backup.
                        If FormatCommand.ShowMessage(StringTable.ReadString(26205), StringTable.ReadString(26214), MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground) = MsgBoxResult.Yes Then
                            blnContinue = False
                        End If
                    End If
                End If

                If blnContinue Then
                    Try

                    ' Dispatch compares the action part with string-table entries. These are the
                    ' same entries the builders resolve into submenu captions or pass as button
                    ' parameters. An action matching no case does nothing.
                    Select Case strCommandName
                        Case StringTable.ReadString(23779)
                            strError = StringTable.ReadString(23779)
                            FormatCommand.Logger.AppendLog(StringTable.ReadString(26446))
                            blnPrintDetails = False
                            ' Details are turned on only for the two details tags. For example,
                            ' CurrentProjectDetails gives True and CurrentClass gives False.
                            If FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentSolutionDetails Or FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProjectDetails Then
                                blnPrintDetails = True
                            End If
                            m_cfrmCustomSelection.RefreshTree(False, blnPrintDetails)
                            ' Print, preview and export differ only in log text and in the
                            ' ScopeKind passed: SelectedProject, ActiveDocument and None. Each
                            ' refreshes the tree first, and RunPrintPreview then reads it through
                            ' SolutionTreeAccess.
                            m_oCustomSelectionHandler.RunPrintPreview(FormatCommand.ScopeKind.SelectedProject, m_cfrmCustomSelection.SolutionTreeAccess, True)

                        Case StringTable.ReadString(23347)
                            strError = StringTable.ReadString(23347)
                            FormatCommand.Logger.AppendLog(StringTable.ReadString(26473))
                            blnPreviewDetails = False
                            If FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentSolutionDetails Or FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProjectDetails Then
                                blnPreviewDetails = True
                            End If
                            m_cfrmCustomSelection.RefreshTree(False, blnPreviewDetails)
                            m_oCustomSelectionHandler.RunPrintPreview(FormatCommand.ScopeKind.ActiveDocument, m_cfrmCustomSelection.SolutionTreeAccess, True)

                        Case StringTable.ReadString(24152)
                            strError = StringTable.ReadString(24152)
                            FormatCommand.Logger.AppendLog(StringTable.ReadString(26504))
                            blnExportDetails = False
                            If FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentSolutionDetails Or FormatCommand.Options.CollapseSettings.PrintWhat = FormatCommand.PrintTag.CurrentProjectDetails Then
                                blnExportDetails = True
                            End If
                            m_cfrmCustomSelection.RefreshTree(False, blnExportDetails)
                            m_oCustomSelectionHandler.RunPrintPreview(FormatCommand.ScopeKind.None, m_cfrmCustomSelection.SolutionTreeAccess, True)

                        Case StringTable.ReadString(24598)
                            strError = StringTable.ReadString(24598)
                            ' Smart format hands off to FormatRunner and does not touch the
                            ' custom-selection tree or the clipboard.
                            FormatRunner.RunFormatCommand()

                        Case StringTable.ReadString(22957)
                            ' The form is shown without blocking, so this command returns while
                            ' the form stays open.
                            ShowCustomSelectionForm()

                        Case StringTable.ReadString(25551)
                            ShowOptionsForm()

                        Case StringTable.ReadString(25599)
                            ShowRegisterForm()
                            ' When registration has turned on print support, the whole add-in is
                            ' shut down and rebuilt. AddMenuButton then enables the print and
                            ' export buttons, and Register and Buy now are dropped. The
                            ' custom-selection form and handler are replaced while this method is
                            ' still running.
                            If FormatCommand.IsPrintSupported Then
                                ShutdownAddIn()
                                Dim blnRes As Boolean = InitializeAddIn()
                            End If

                        Case StringTable.ReadString(25651)
                            ShowBuyNowForm()

                        Case StringTable.ReadString(25695)
                            ShowHelpContents()

                        Case StringTable.ReadString(25731)
                            ShowAboutForm()
                    End Select

                    Finally
                    ' This runs even when the action throws, so the clipboard is restored before
                    ' the exception reaches the outer Catch.
                    If strCommandName = StringTable.ReadString(23779) Or strCommandName = StringTable.ReadString(26155) Or strCommandName = StringTable.ReadString(24152) Then
                        FormatCommand.Logger.AppendLog(StringTable.ReadString(26533))

                        ' A failed restore only shows a warning, and the command is still treated
                        ' as finished.
                        If Not oClipboard.RestoreClipboard() Then
                            Dim res As MsgBoxResult = FormatCommand.ShowMessage(StringTable.ReadString(26568), StringTable.ReadString(26577), MsgBoxStyle.Exclamation)
                        End If
                    End If
                    End Try

                End If
            End If

        Catch ex As Exception

            ' strError holds the last label set: the general label, the clipboard label, or the
            ' action label set on entry to a print, preview, export or smart-format branch.
            Call FormatCommand.LogError(ex, strError)

        Finally

            ' Resets the logger action begun at the top of this method on every path, including
            ' commands that were ignored.
            Call FormatCommand.Logger.Reset()

        End Try

    End Sub 'HandleCommand

#End Region 'Command Handling

End Class 'AddInCommandBars

End Namespace
