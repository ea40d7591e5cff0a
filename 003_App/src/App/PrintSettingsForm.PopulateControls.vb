' Fills the print settings form's controls with their items, ranges and start selections, and on
' the first call attaches the event handlers. PopulateControls does this in one pass: number-input
' ranges, a thirteen-node navigation tree, handler wiring, six combo boxes sharing one list of
' items, installed font names, several id-tagged lists, and finally a selection of the first tree
' node. The shared FormatCommand.SuppressOptionEvents flag stays True for the whole pass. The
' handlers are attached partway through, so the selections made after the wiring block already
' raise their handlers, while the property sets before it do so only on repeat calls.
Namespace App
Partial Friend Class PrintSettingsForm
	Inherits Form

	''' <summary>
	''' handlersWired tells whether the AddHandler block has already run. The first caller leaves it
	''' False, and any later refill must pass True, because a second False attaches every handler
	''' again and each event then runs its handler twice.
	''' </summary>
	Friend Sub PopulateControls(Optional handlersWired As Boolean = False)
		Dim errorText As String = ""

		Try
			' Records the start of the fill with the logger, using two labels read from the string
			' table.
			FormatCommand.Logger.BeginAction(StringTable.ReadString(27930), StringTable.ReadString(49074), "")

			' Set True for the whole fill and reset to False after the last selection below, or
			' when a step of the fill fails.
			FormatCommand.SuppressOptionEvents = True
			_isInitializing = False

			' Growing the form by 5 and shrinking it back leaves the size unchanged but raises
			' Resize twice. On a repeat call, when OnFormResize is already attached, that handler
			' runs on each change before any control is refilled.
			Me.Height += 5
			Me.Height -= 5

			' Whole numbers from 1 to 100 in steps of 1. Value is not set here, so it keeps its
			' current value, which NumericUpDown pulls into 1..100 if the new bounds exclude it.
			With Me.LineSpacingInput
				.DecimalPlaces = 0
				.Minimum = 1
				.Maximum = 100
				.Increment = 1
			End With

			' These four inputs share one setup: two decimals, 0 to 20 in steps of 0.01, and a
			' reset to 0.5 on every call. On a repeat call, setting Value from another value
			' raises ValueChanged, so OnBottomMarginChanged, OnTopMarginChanged,
			' OnRightMarginChanged and OnLeftMarginChanged run while option events are suppressed.
			With Me.BottomMarginInput : .DecimalPlaces = 2 : .Minimum = 0 : .Maximum = 20 : .Increment = 0.01 : .Value = 0.5 : End With
			With Me.PointSizeNumeric : .DecimalPlaces = 2 : .Minimum = 0 : .Maximum = 20 : .Increment = 0.01 : .Value = 0.5 : End With
			With Me.RightMarginInput : .DecimalPlaces = 2 : .Minimum = 0 : .Maximum = 20 : .Increment = 0.01 : .Value = 0.5 : End With
			With Me.BottomMarginUpDown : .DecimalPlaces = 2 : .Minimum = 0 : .Maximum = 20 : .Increment = 0.01 : .Value = 0.5 : End With

			Me.Text = FormatCommand.StatusPrefix

			' Clearing first keeps a repeat call from doubling the tree. The thirteen nodes below
			' are all added at root level, each with its label looked up through
			' Messages.GetTextByEnum, image 3 when idle and 2 when selected, and a FontSizeOption
			' member in Tag to tell the nodes apart.
			Me.NavigationTree.Nodes.Clear()
			Dim node As TreeNode

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49103)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Lettertype
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49138)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.MemoKleur
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49185)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.PageNumberInHeaderOrFooter
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49236)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Titels
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49305)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kantjes
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49362)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop1
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49411)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop2
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49452)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop3
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49491)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop4
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49536)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop5
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49579)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop6
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49646)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop7
			End With

			node = Me.NavigationTree.Nodes.Add(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49677)))
			With node
				.ImageIndex = 3 : .SelectedImageIndex = 2 : .Tag = FormatCommand.FontSizeOption.Kop8
			End With

			Me.NavigationTree.ExpandAll()

			If Not handlersWired Then 'alleen eerste keer

				' The wiring sits after the margin inputs and the tree are set up, so on the first
				' call those steps raise no handler, while every selection from ElementList onward
				' already does. Some handlers serve several controls: SaveTitleTextValues and
				' SaveFooterTextValues each take three combos, and OnOutputModeChanged,
				' ScaleRadioButton_CheckedChanged, RangeRadioButton_CheckedChanged and
				' OnElementSelectionChanged each take a radio group.
				AddHandler Me.ColorUsingCombo.SelectedIndexChanged, AddressOf OnColorUsingChanged
				AddHandler Me.CloseButton.Click, AddressOf ApplySettingsClick
				AddHandler Me.ApplyButton.Click, AddressOf OnCancelClick
				AddHandler Me.SaveButton.Click, AddressOf ExportToFile
				AddHandler Me.BrowseButton2.Click, AddressOf RestoreOptions
				AddHandler Me.ColorTargetBox.DrawItem, AddressOf DrawFontItem
				AddHandler Me.ColorTargetBox.SelectedIndexChanged, AddressOf OnLineWidthChanged
				AddHandler Me.ColorLevelCombo.DrawItem, AddressOf DrawListItem
				AddHandler Me.ColorLevelCombo.SelectedIndexChanged, AddressOf SaveSelectedFonts
				AddHandler Me.EncodingComboBox.SelectedIndexChanged, AddressOf UpdateFontItems
				AddHandler Me.FontSizeBox.SelectedIndexChanged, AddressOf ApplyFontSize
				AddHandler Me.ColorNameCombo.SelectedIndexChanged, AddressOf OnMeasureUnitChanged
				AddHandler Me.PrinterComboBox.SelectedIndexChanged, AddressOf OnPageModeChanged
				AddHandler Me.OptionCheckBox.CheckedChanged, AddressOf OnPrintFlagChecked
				AddHandler Me.BoldCheck.CheckedChanged, AddressOf ApplyBoldStyle
				AddHandler Me.EmbedFontsCheckBox.CheckedChanged, AddressOf OnColorModeChanged
				AddHandler Me.ShowHeaderCheckBox.CheckedChanged, AddressOf OnShowHeaderChecked
				AddHandler Me.GrayscaleCheckBox.CheckedChanged, AddressOf OnDebugLoggingChecked
				AddHandler Me.AutoPreviewCheckBox.CheckedChanged, AddressOf OnConnectingLinesChecked
				AddHandler Me.PrintBackgroundCheckBox.CheckedChanged, AddressOf OnPrintBackgroundChecked
				AddHandler Me.IncludeHeadersCheckBox.CheckedChanged, AddressOf OnLineNumberingEnabledChanged
				AddHandler Me.BoldCheckBox.CheckedChanged, AddressOf OnBoldStyleChanged
				AddHandler Me.UnderlineCheckBox.CheckedChanged, AddressOf OnUnderlineStyleChanged
				AddHandler Me.StrikeoutCheckBox.CheckedChanged, AddressOf OnStrikeoutStyleChanged
				AddHandler Me.ItalicCheckBox.CheckedChanged, AddressOf OnItalicStyleChanged
				AddHandler Me.FitWidthCheckBox.CheckedChanged, AddressOf OnHeaderTextEnabledChanged
				AddHandler Me.DuplexCheckBox.CheckedChanged, AddressOf OnFooterTextEnabledChanged
				AddHandler Me.BackColorPicker.ColorChanged, AddressOf ApplyColorChanged
				AddHandler Me.HeaderColorPicker.ColorChanged, AddressOf RefreshColorPreview
				AddHandler Me.ElementColorPicker.ColorChanged, AddressOf ApplyElementColors
				AddHandler Me.BackgroundColorPicker.ColorChanged, AddressOf ApplyFontBackground
				AddHandler Me.BorderColorPicker.ColorChanged, AddressOf ApplyFontForeground
				AddHandler Me.PaperSizeComboBox2.SelectedIndexChanged, AddressOf PrinterChanged
				AddHandler Me.PaperSizeComboBox.TextChanged, AddressOf SaveTitleTextValues
				AddHandler Me.ScaleComboBox.TextChanged, AddressOf SaveTitleTextValues
				AddHandler Me.DpiComboBox.TextChanged, AddressOf SaveTitleTextValues
				AddHandler Me.CenterComboBox.TextChanged, AddressOf SaveFooterTextValues
				AddHandler Me.CollationComboBox.TextChanged, AddressOf SaveFooterTextValues
				AddHandler Me.DuplexComboBox.TextChanged, AddressOf SaveFooterTextValues
				AddHandler Me.FontComboBox.SelectedIndexChanged, AddressOf PaperSizeChanged
				AddHandler Me.OkButton.Click, AddressOf BrowseTemplate
				AddHandler Me.BrowseButton.Click, AddressOf ConfirmSettings
				AddHandler Me.ResetButton.Click, AddressOf BrowseDataFile
				AddHandler Me.PrintButton.Click, AddressOf BrowseFolder
				AddHandler Me.Resize, AddressOf OnFormResize
				AddHandler Me.Shown, AddressOf Me.OnFormLoad
				AddHandler Me.ElementList.SelectedIndexChanged, AddressOf ElementList_SelectedIndexChanged
				AddHandler Me.FontItemList.SelectedIndexChanged, AddressOf FontItemList_SelectedIndexChanged
				AddHandler Me.RadioOptionThird.CheckedChanged, AddressOf OnOutputModeChanged
				AddHandler Me.FitRadio.CheckedChanged, AddressOf OnOutputModeChanged
				AddHandler Me.LandscapeRadio.CheckedChanged, AddressOf OnOutputModeChanged
				AddHandler Me.ActualSizeRadio.CheckedChanged, AddressOf OnOutputModeChanged
				AddHandler Me.ActualSizeRadioButton.CheckedChanged, AddressOf ScaleRadioButton_CheckedChanged
				AddHandler Me.FitToWidthRadioButton.CheckedChanged, AddressOf ScaleRadioButton_CheckedChanged
				AddHandler Me.CustomRangeRadioButton.CheckedChanged, AddressOf RangeRadioButton_CheckedChanged
				AddHandler Me.CurrentPageRadioButton.CheckedChanged, AddressOf RangeRadioButton_CheckedChanged
				AddHandler Me.AllPagesRadioButton.CheckedChanged, AddressOf RangeRadioButton_CheckedChanged
				AddHandler Me.AllPagesRadio.CheckedChanged, AddressOf OnElementSelectionChanged
				AddHandler Me.MonochromeRadio.CheckedChanged, AddressOf OnElementSelectionChanged
				AddHandler Me.GrayscaleRadio.CheckedChanged, AddressOf OnElementSelectionChanged
				AddHandler Me.AlignmentToolBar.ButtonClick, AddressOf OnAlignmentButtonClick
				' AfterSelect is attached here, so the SelectedNode assignment at the end of the
				' fill reaches OnNodeSelected even on the first call.
				AddHandler Me.NavigationTree.AfterExpand, AddressOf SelectFirstLeaf
				AddHandler Me.NavigationTree.AfterSelect, AddressOf OnNodeSelected
				AddHandler Me.ScaleNumeric.ValueChanged, AddressOf OnAlphaBlendChanged
				AddHandler Me.PointSizeNumeric.ValueChanged, AddressOf OnTopMarginChanged
				AddHandler Me.HeaderInput.Leave, AddressOf OnHeaderChanged
				AddHandler Me.FooterTextBox.TextChanged, AddressOf OnTitleChanged
				AddHandler Me.RightMarginInput.ValueChanged, AddressOf OnRightMarginChanged
				AddHandler Me.LineSpacingInput.ValueChanged, AddressOf OnLineNumberIntervalChanged
				AddHandler Me.BottomMarginUpDown.ValueChanged, AddressOf OnLeftMarginChanged
				AddHandler Me.BottomMarginInput.ValueChanged, AddressOf OnBottomMarginChanged
				AddHandler Me.DataPathBox.Leave, AddressOf OnFooterChanged
				AddHandler Me.FilePathTextBox.TextChanged, AddressOf OnImageFolderChanged

			End If

			FormatCommand.ProcessMessages()

			Dim obj As VScodePrint.clsListItem ' clsListItem = class om een Id aan een tekst te binden
			obj = Nothing

			' CollationComboBox holds the master list of fifteen clsListItem entries, each pairing
			' a label from Messages.GetTextByEnum with a key string. The key is usually the same
			' string used for the label lookup, but the fourth and eighth entries take a different
			' key.
			With Me.CollationComboBox
				.Items.Clear()
				' DisplayMember names the item property whose value the combo shows, and the loop
				' below gives the same name to the other five combos.
				.DisplayMember = StringTable.ReadString(26984)

				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(31317)), StringTable.ReadString(31317)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(31582)), StringTable.ReadString(31582)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49716)), StringTable.ReadString(49716)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49795)), StringTable.ReadString(49876)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(49959)), StringTable.ReadString(49959)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(31708)), StringTable.ReadString(31708)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50038)), StringTable.ReadString(50038)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50125)), StringTable.ReadString(50214)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50305)), StringTable.ReadString(50305)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(31972)), StringTable.ReadString(31972)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50392)), StringTable.ReadString(50392)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50437)), StringTable.ReadString(50437)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(31846)), StringTable.ReadString(31846)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50490)), StringTable.ReadString(50490)))
				.Items.Add(New VScodePrint.clsListItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(31468)), StringTable.ReadString(31468)))

				Me.CenterComboBox.Items.Clear()
				Me.DuplexComboBox.Items.Clear()
				Me.ScaleComboBox.Items.Clear()
				Me.PaperSizeComboBox.Items.Clear()
				Me.DpiComboBox.Items.Clear()

				' Copies each item reference from CollationComboBox into the five other combos, so
				' all six lists hold the very same fifteen objects rather than copies.
				For n0 As Integer = 0 To .Items.Count - 1
					obj = CType(.Items(n0), VScodePrint.clsListItem)

					Me.CenterComboBox.DisplayMember = StringTable.ReadString(26984)
					Me.CenterComboBox.Items.Add(obj)

					Me.DuplexComboBox.DisplayMember = StringTable.ReadString(26984)
					Me.DuplexComboBox.Items.Add(obj)

					Me.ScaleComboBox.DisplayMember = StringTable.ReadString(26984)
					Me.ScaleComboBox.Items.Add(obj)

					Me.PaperSizeComboBox.DisplayMember = StringTable.ReadString(26984)
					Me.PaperSizeComboBox.Items.Add(obj)

					Me.DpiComboBox.DisplayMember = StringTable.ReadString(26984)
					Me.DpiComboBox.Items.Add(obj)
				Next

				' Turning Sorted on after the fill reorders each list by displayed text. The add
				' order above therefore does not decide the order the user sees, and item indexes
				' no longer follow it.
				Me.CollationComboBox.Sorted = True
				Me.CenterComboBox.Sorted = True
				Me.DuplexComboBox.Sorted = True
				Me.ScaleComboBox.Sorted = True
				Me.PaperSizeComboBox.Sorted = True
				Me.DpiComboBox.Sorted = True
			End With

			Me.ClampMargins()

			FormatCommand.ProcessMessages()

			' InstalledFontCollection lists the font families installed on the machine, and each
			' family name becomes a plain string item of EncodingComboBox.
			Dim fonts As New System.Drawing.Text.InstalledFontCollection

			Dim n1 As Integer

			Me.EncodingComboBox.Items.Clear()
			For n1 = 0 To fonts.Families.Length - 1
				' A family that fails to yield its name is skipped, so one bad font neither ends
				' the loop nor reaches the outer Catch.
				Try
					Me.EncodingComboBox.Items.Add(fonts.Families(n1).Name)
				Catch ex As Exception

				End Try
			Next
			' Disposed once all names are copied, since the list holds only the name strings.
			fonts.Dispose()

			FormatCommand.ProcessMessages()

			' Four ColorItem entries pair a label with an id string, in the id order 4, 3, 1, 2.
			' Clear leaves no selection, so setting index 0 (id "4") changes the selection and
			' raises ElementList_SelectedIndexChanged.
			With Me.ElementList
				.Items.Clear()
				.Items.Add(New ColorItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50559)), CStr(4)))
				.Items.Add(New ColorItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50590)), CStr(3)))
				.Items.Add(New ColorItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50613)), CStr(1)))
				.Items.Add(New ColorItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50638)), CStr(2)))
				.SelectedIndex = 0
			End With

			Me.FillColorCombos()

			' Unlike the other lists, these two labels come from Messages.ResolveText instead of
			' GetTextByEnum. Selecting index 0 raises OnMeasureUnitChanged.
			With Me.ColorNameCombo
				.Items.Clear()
				FormatCommand.ProcessMessages()
				.Items.Add(New ColorItem(FormatCommand.Messages.ResolveText(StringTable.ReadString(50667)), StringTable.ReadString(2214)))
				.Items.Add(New ColorItem(FormatCommand.Messages.ResolveText(StringTable.ReadString(50680)), StringTable.ReadString(32393)))
				.SelectedIndex = 0
			End With

			' Index 2 is the item with id "2". Selecting it runs OnColorUsingChanged.
			With Me.ColorUsingCombo
				.Items.Clear()
				FormatCommand.ProcessMessages()
				.Items.Add(New ColorItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(15408)), CStr(1)))
				.Items.Add(New ColorItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(33434)), CStr(0)))
				.Items.Add(New ColorItem(FormatCommand.Messages.GetTextByEnum(FormatCommand.SymbolKind.Label, StringTable.ReadString(50703)), CStr(2)))
				.SelectedIndex = 2
			End With

			' Thirty plain strings from the string table. Index 7 is the eighth entry, the one
			' read with key 2737, and selecting it raises ApplyFontSize.
			With Me.FontSizeBox
				.Items.Clear()
				.Items.AddRange(New Object() {StringTable.ReadString(50716), StringTable.ReadString(50719), StringTable.ReadString(50722), StringTable.ReadString(50725), StringTable.ReadString(50728), StringTable.ReadString(50731), StringTable.ReadString(14347), StringTable.ReadString(2737), StringTable.ReadString(2740), StringTable.ReadString(2745), StringTable.ReadString(2750), StringTable.ReadString(50734), StringTable.ReadString(2755), StringTable.ReadString(50739), StringTable.ReadString(50744), StringTable.ReadString(50749), StringTable.ReadString(50754), StringTable.ReadString(50759), StringTable.ReadString(50764), StringTable.ReadString(50769), StringTable.ReadString(50774), StringTable.ReadString(50779), StringTable.ReadString(50784), StringTable.ReadString(50789), StringTable.ReadString(50794), StringTable.ReadString(50799), StringTable.ReadString(50804), StringTable.ReadString(50809), StringTable.ReadString(50814), StringTable.ReadString(50819)})
				.SelectedIndex = 7
			End With

			FormatCommand.ProcessMessages()
			' Items are added in the id order 0, 1, 5, 8, 3, 7, 6, 2, so the list index differs
			' from the id. The Select Case below maps the stored Preview.Wrapping value back to
			' the index of the item with that id.
			With Me.PrinterComboBox
				.Items.Clear()
				.Items.Add(New ColorItem(StringTable.ReadString(15596), CStr(0))) '0
				.Items.Add(New ColorItem(StringTable.ReadString(15710), CStr(1))) '1
				.Items.Add(New ColorItem(StringTable.ReadString(50824), CStr(5))) '5
				.Items.Add(New ColorItem(StringTable.ReadString(50837), CStr(8))) '8
				.Items.Add(New ColorItem(StringTable.ReadString(15429), CStr(3))) '3
				.Items.Add(New ColorItem(StringTable.ReadString(15496), CStr(7))) '7
				.Items.Add(New ColorItem(StringTable.ReadString(15544), CStr(6))) '6
				.Items.Add(New ColorItem(StringTable.ReadString(18949), CStr(2))) '2

				' For example, Wrapping 3 selects index 4 and Wrapping 2 selects index 7. A value
				' with no item, such as 4, matches no Case, so the combo keeps no selection after
				' Clear and OnPageModeChanged does not run.
				Select Case CInt(FormatCommand.Options.Preview.Wrapping)
					Case 0 : .SelectedIndex = 0
					Case 1 : .SelectedIndex = 1
					Case 5 : .SelectedIndex = 2
					Case 8 : .SelectedIndex = 3
					Case 3 : .SelectedIndex = 4
					Case 7 : .SelectedIndex = 5
					Case 6 : .SelectedIndex = 6
					Case 2 : .SelectedIndex = 7
				End Select

			End With

			FillFontItemList()

			FormatCommand.ProcessMessages()

			' Runs after every list is filled, so OnNodeSelected, reached through AfterSelect, is
			' called only once all controls hold their items. Nodes(0) always exists here because
			' thirteen nodes were added above.
			Me.NavigationTree.SelectedNode = Me.NavigationTree.Nodes(0)

			' Set only after a successful fill, so a failure earlier leaves the preview's zoom
			' mode as it was.
			Me.PreviewControl.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.Custom
			FormatCommand.SuppressOptionEvents = False

		Catch exception As Exception

			FormatCommand.SuppressOptionEvents = False
			' The fill stops at the first failing step, and the controls already filled keep their
			' state. The exception goes to FormatCommand.LogError together with errorText.
			FormatCommand.LogError(exception, errorText)
		End Try

	End Sub
End Class
End Namespace
