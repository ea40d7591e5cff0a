Namespace App
Partial Friend Class PrintSettingsForm
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' This fills the line list and entry map for one layout kind and assigns the resulting print
	''' document to the preview, which prints it when directPrint is True. The kind is taken from the
	''' selected item of PrinterComboBox.
	''' </summary>
	Friend Sub PrintReport(Optional ByVal directPrint As Boolean = False, Optional ByVal kind As Defaults.MarkupKind = Defaults.MarkupKind.c18e27b9a948f8c0e2b7b0ac5fe0be1a2)
		
		' This starts as c404032685f5b94ab0f358cd5ca22497a and changes only when PrinterComboBox
		' has an item selected. With no selection, that first layout is used.
		Dim selectedKind As Defaults.MarkupKind
		' Receives PrinterComboBox.SelectedItem. PopulateControls fills that combo only with
		' ColorItem entries, with ids 0, 1, 5, 8, 3, 7, 6 and 2 in display order, so the
		' conversion from Object holds for its items. The id, not the position in the list,
		' reaches selectedKind.
		Dim selectedItem As ColorItem
		' Used once, at the end of the Try, to turn the chosen kind, _entryMap and _controlItems
		' into the PrintDocument given to the preview.
		Dim codePrinter As CodeElementPrinter
		
		' Passed to FormatCommand.LogError with any caught exception. No statement in this method
		' assigns it, so the log call always gets an empty errorText.
		Dim errorText As String = ""
		
		' Assigned before the re-entry guard, so a call that returns early never reads
		' PrinterComboBox and never uses this value.
		selectedKind = Defaults.MarkupKind.c404032685f5b94ab0f358cd5ca22497a
		' A new printer is created on every call, so no state carries over from one build to the
		' next.
		codePrinter = New CodeElementPrinter()
		 
		' This runs before the _isInitializing check, so even a call that skips the rest still
		' replaces _entryMap with a new, empty SortedList.
		_entryMap = New SortedList()

        ' This guards against re-entry. While one call is building, any other call to PrintReport
        ' only resets _entryMap and then returns.
        If Not _isInitializing Then
            ' PopulateControls writes this same field and sets it to False at its start. The flag
            ' is True from here until the Finally, which covers the whole build, including
            ' UpdatePreview and BuildPrintDocument.
            _isInitializing = True
            ' SelectedItem is Nothing while the combo has no selection. After PopulateControls
            ' clears and refills the combo, that happens when the saved Wrapping value matched
            ' none of its Select Case entries.
            selectedItem = PrinterComboBox.SelectedItem
            ' If nothing is selected, the default kind set above stays in effect instead of a null
            ' item being dereferenced.
            If selectedItem IsNot Nothing Then
                ' The Value of the selected ColorItem becomes the kind, so the id that
                ' PopulateControls gave each PrinterComboBox entry picks the branch below,
                ' wherever that entry sits in the list.
                selectedKind = selectedItem.Value
            End If

            ' Exceptions from UpdatePreview, from building the line lists, from LoadEntries,
            ' BuildPrintDocument or Print are all caught and logged here, so none of them leaves
            ' PrintReport.
            Try


                ' This runs while _isInitializing is True, so any PrintReport call made during it
                ' does not rebuild the document.
                UpdatePreview()
                ' The preview settings in this block are applied again on every build that passes
                ' the guard. Changes made elsewhere to these properties last only until the next
                ' rebuild.
                With PreviewControl
                    ' The cast flag value limits which preview toolbar actions are available. Any
                    ' change has to stay a valid C1PreviewActionFlags combination.
                    .AvailablePreviewActions = CType(40894496, C1.Win.C1Preview.C1PreviewActionFlags)
                    ' Both of these views are switched off at every build, whatever they were set
                    ' to before.
                    .ShowNavigationPanel = False
                    .ShowPrintableArea = False
                    ' _controlItems is a field shared across calls. Without this Clear, the lines
                    ' of the previously selected layout would stay in front of the new ones.
                    _controlItems.Clear()

                    ' Each layout kind fills _controlItems exactly once through this Else-If
                    ' chain. A kind that matches no branch leaves _controlItems empty, but a print
                    ' document is still built from it below.
                    If selectedKind = Defaults.MarkupKind.c404032685f5b94ab0f358cd5ca22497a Then

                        ' This kind gives 22 items. The empty items sit at zero-based positions 3,
                        ' 12 and 20, and they split the list into blocks of 3, 8, 7 and 1 lines.
                        With _controlItems

                            .Add(StringTable.ReadString(51559))
                            .Add(StringTable.ReadString(51592))
                            .Add(StringTable.ReadString(51639))
                            ' Each empty string is its own item. Removing one shifts the position
                            ' of every later item in the list.
                            .Add("")
                            ' Blank source lines between Add calls add no items. Only .Add("")
                            ' creates an empty line in the output.
                            .Add(StringTable.ReadString(51698))
                            .Add(StringTable.ReadString(10782))
                            .Add(StringTable.ReadString(51793))
                            .Add(StringTable.ReadString(51820))
                            .Add(StringTable.ReadString(51863))
                            .Add(StringTable.ReadString(51926))
                            .Add(StringTable.ReadString(51943))
                            .Add(StringTable.ReadString(51986))
                            .Add("")
                            .Add(StringTable.ReadString(52069))

                            .Add(StringTable.ReadString(52130))

                            .Add(StringTable.ReadString(52215))
                            .Add(StringTable.ReadString(52238))

                            .Add(StringTable.ReadString(52329))
                            .Add(StringTable.ReadString(52424))
                            .Add(StringTable.ReadString(52457))
                            .Add("")

                            ' This is the last item, position 21, and the only line after the
                            ' third empty item.
                            .Add(StringTable.ReadString(52480))

                        End With

                    Else
                        ' This list has no empty-string items. Its first and last IDs, 52507 and
                        ' 416, are only two of its 18 entries.
                        If selectedKind = Defaults.MarkupKind.c2eb632101e67dcce6bcb20218f463122 Then
                            ' This kind gives 18 items. The .Add("") after 52886 puts an empty
                            ' item at zero-based position 10, with ten lines before it and seven
                            ' after it.
                            With _controlItems

                                .Add(StringTable.ReadString(52507))
                                .Add(StringTable.ReadString(413))
                                .Add(StringTable.ReadString(52572))
                                .Add(StringTable.ReadString(10785))
                                .Add(StringTable.ReadString(52623))
                                .Add(StringTable.ReadString(52702))
                                .Add(StringTable.ReadString(52727))
                                .Add(StringTable.ReadString(52816))
                                .Add(StringTable.ReadString(52841))
                                .Add(StringTable.ReadString(52886))
                                .Add("")
                                .Add(StringTable.ReadString(52933))
                                .Add(StringTable.ReadString(53085))
                                .Add(StringTable.ReadString(53108))
                                .Add(StringTable.ReadString(53159))
                                .Add(StringTable.ReadString(53212))
                                .Add(StringTable.ReadString(53348))
                                ' ID 416 also ends the c7274d03c697838e7e5e7abe454ae31a5,
                                ' ca4b3f511f47b7723d96e913ba4b50bf2 and
                                ' cede0e4c0a2665db20c2844f698257da9 lists.
                                .Add(StringTable.ReadString(416))

                            End With
                        Else
                            If selectedKind = Defaults.MarkupKind.c7274d03c697838e7e5e7abe454ae31a5 Then

                                ' This list has 19 items. ID 53694 at zero-based positions 7 and
                                ' 13, and ID 53908 at positions 11 and 16, each add two separate
                                ' lines.
                                With _controlItems

                                    .Add(StringTable.ReadString(53484))
                                    .Add(StringTable.ReadString(53511))
                                    ' This is the only empty item in this kind, at zero-based
                                    ' position 2, right after the opening pair 53484 and 53511.
                                    .Add("")
                                    .Add(StringTable.ReadString(53560))
                                    .Add(StringTable.ReadString(53581))
                                    .Add(StringTable.ReadString(53640))
                                    .Add(StringTable.ReadString(53673))
                                    .Add(StringTable.ReadString(53694))
                                    .Add(StringTable.ReadString(53721))
                                    .Add(StringTable.ReadString(53784))
                                    .Add(StringTable.ReadString(53875))
                                    .Add(StringTable.ReadString(53908))
                                    .Add(StringTable.ReadString(53919))
                                    .Add(StringTable.ReadString(53694))
                                    .Add(StringTable.ReadString(53944))
                                    .Add(StringTable.ReadString(54027))
                                    .Add(StringTable.ReadString(53908))
                                    .Add(StringTable.ReadString(54100))
                                    .Add(StringTable.ReadString(416))
                                End With
                            Else
                                ' This list has the same 19 items as the
                                ' c7274d03c697838e7e5e7abe454ae31a5 list. Only zero-based
                                ' positions 2, 3, 7 and 13 differ: 54107 and 54164 replace the
                                ' blank line and 53560, and 54183 replaces both 53694 entries.
                                If selectedKind = Defaults.MarkupKind.ca4b3f511f47b7723d96e913ba4b50bf2 Then

                                    ' This list has no .Add("") call, so this kind has no empty
                                    ' line. The blank source line between 53511 and 54107 adds
                                    ' nothing.
                                    With _controlItems

                                        ' The same opening pair, 53484 and 53511, starts the
                                        ' c7274d03c697838e7e5e7abe454ae31a5 list above.
                                        .Add(StringTable.ReadString(53484))
                                        .Add(StringTable.ReadString(53511))

                                        .Add(StringTable.ReadString(54107))
                                        .Add(StringTable.ReadString(54164))
                                        .Add(StringTable.ReadString(53581))
                                        .Add(StringTable.ReadString(53640))
                                        .Add(StringTable.ReadString(53673))
                                        .Add(StringTable.ReadString(54183))
                                        .Add(StringTable.ReadString(53721))
                                        .Add(StringTable.ReadString(53784))
                                        .Add(StringTable.ReadString(53875))
                                        .Add(StringTable.ReadString(53908))
                                        .Add(StringTable.ReadString(53919))
                                        ' ID 53908 repeats here at positions 11 and 16, just as it
                                        ' does in the c7274d03c697838e7e5e7abe454ae31a5 list.
                                        .Add(StringTable.ReadString(54183))
                                        .Add(StringTable.ReadString(53944))
                                        .Add(StringTable.ReadString(54027))
                                        .Add(StringTable.ReadString(53908))
                                        .Add(StringTable.ReadString(54100))
                                        .Add(StringTable.ReadString(416))
                                    End With
                                Else
                                    If selectedKind = Defaults.MarkupKind.c18e27b9a948f8c0e2b7b0ac5fe0be1a2 Then

                                        ' This kind gives 39 items. The empty items sit at
                                        ' zero-based positions 4, 17, 32 and 36. ID 54629 and ID
                                        ' 54770 are each added five times, and 54584, 54793,
                                        ' 54848, 54903 and 54958 twice each.
                                        With _controlItems
                                            ' Several IDs here, such as 54629, 54770 and 54958,
                                            ' appear more than once. Each occurrence adds a
                                            ' separate line in this order.
                                            .Add(StringTable.ReadString(54208))
                                            .Add(StringTable.ReadString(54404))
                                            .Add(StringTable.ReadString(54417))
                                            .Add(StringTable.ReadString(54484))
                                            ' This first empty item separates the four opening
                                            ' lines from the block that starts with 54501.
                                            .Add("")
                                            .Add(StringTable.ReadString(54501))
                                            .Add(StringTable.ReadString(54584))
                                            .Add(StringTable.ReadString(54629))
                                            .Add(StringTable.ReadString(54650))
                                            .Add(StringTable.ReadString(54693))
                                            .Add(StringTable.ReadString(54770))
                                            .Add(StringTable.ReadString(54629))
                                            .Add(StringTable.ReadString(54793))
                                            .Add(StringTable.ReadString(54848))
                                            .Add(StringTable.ReadString(54903))
                                            .Add(StringTable.ReadString(54770))
                                            .Add(StringTable.ReadString(54958))
                                            ' This empty item, at position 17, follows the first
                                            ' 54958. The second 54958, at position 31, ends the
                                            ' next block the same way.
                                            .Add("")
                                            .Add(StringTable.ReadString(54983))
                                            .Add(StringTable.ReadString(54584))
                                            .Add(StringTable.ReadString(54629))
                                            .Add(StringTable.ReadString(55060))
                                            .Add(StringTable.ReadString(54793))
                                            .Add(StringTable.ReadString(54770))
                                            .Add(StringTable.ReadString(54629))
                                            .Add(StringTable.ReadString(55117))
                                            .Add(StringTable.ReadString(54848))
                                            .Add(StringTable.ReadString(54770))
                                            .Add(StringTable.ReadString(54629))
                                            .Add(StringTable.ReadString(54903))
                                            .Add(StringTable.ReadString(54770))
                                            .Add(StringTable.ReadString(54958))
                                            .Add("")
                                            .Add(StringTable.ReadString(55196))
                                            .Add(StringTable.ReadString(55211))
                                            .Add(StringTable.ReadString(55343))
                                            ' This last empty item leaves 55360 and 55379 as the
                                            ' closing two lines.
                                            .Add("")
                                            .Add(StringTable.ReadString(55360))
                                            .Add(StringTable.ReadString(55379))
                                        End With
                                    Else
                                        If selectedKind = Defaults.MarkupKind.cede0e4c0a2665db20c2844f698257da9 Then
                                            ' This kind gives 46 items, and its only empty item is
                                            ' at zero-based position 24. ID 416 appears eight
                                            ' times and ID 465 six times. Each 465 comes right
                                            ' after a 416; the 416 before the empty item and the
                                            ' final 416 have no 465 after them.
                                            With _controlItems
                                                ' IDs 465 and 416 recur throughout this block. Every
                                                ' Add call appends a new item, so duplicates are
                                                ' kept and are not merged.
                                                .Add(StringTable.ReadString(38835))
                                                .Add(StringTable.ReadString(55394))
                                                .Add(StringTable.ReadString(55443))
                                                .Add(StringTable.ReadString(55448))
                                                .Add(StringTable.ReadString(55499))
                                                .Add(StringTable.ReadString(55538))
                                                .Add(StringTable.ReadString(55583))
                                                ' This is position 7, the first 416 of the list,
                                                ' followed at once by the first 465.
                                                .Add(StringTable.ReadString(416))
                                                .Add(StringTable.ReadString(465))
                                                .Add(StringTable.ReadString(55626))
                                                .Add(StringTable.ReadString(55643))
                                                .Add(StringTable.ReadString(416))
                                                .Add(StringTable.ReadString(465))
                                                .Add(StringTable.ReadString(55682))
                                                .Add(StringTable.ReadString(55693))
                                                .Add(StringTable.ReadString(55800))
                                                .Add(StringTable.ReadString(55843))
                                                .Add(StringTable.ReadString(55882))
                                                .Add(StringTable.ReadString(55929))
                                                .Add(StringTable.ReadString(416))
                                                .Add(StringTable.ReadString(465))
                                                .Add(StringTable.ReadString(56004))
                                                .Add(StringTable.ReadString(56041))
                                                .Add(StringTable.ReadString(416))
                                                ' This is the only empty item in this kind. The 416
                                                ' just before it ends the first half of the list.
                                                .Add("")
                                                .Add(StringTable.ReadString(56094))
                                                .Add(StringTable.ReadString(56121))
                                                .Add(StringTable.ReadString(56152))
                                                .Add(StringTable.ReadString(56209))
                                                .Add(StringTable.ReadString(416))
                                                .Add(StringTable.ReadString(465))
                                                .Add(StringTable.ReadString(56244))
                                                .Add(StringTable.ReadString(56275))
                                                .Add(StringTable.ReadString(56304))
                                                .Add(StringTable.ReadString(416))
                                                .Add(StringTable.ReadString(465))
                                                .Add(StringTable.ReadString(56345))
                                                .Add(StringTable.ReadString(56364))
                                                .Add(StringTable.ReadString(56403))
                                                .Add(StringTable.ReadString(416))
                                                .Add(StringTable.ReadString(465))
                                                .Add(StringTable.ReadString(56444))
                                                .Add(StringTable.ReadString(56463))
                                                .Add(StringTable.ReadString(56558))
                                                .Add(StringTable.ReadString(56609))
                                                .Add(StringTable.ReadString(416))
                                            End With


                                        Else
                                            ' Blank lines appear only after 56923 and after 56982,
                                            ' which keeps 56982 on its own between the two groups.
                                            If selectedKind = Defaults.MarkupKind.caa751027f059562a17adb63900fcdf07 Then
                                                ' This kind gives 37 items. The empty items are at
                                                ' zero-based positions 6 and 8, so 56982 sits alone
                                                ' at position 7.
                                                With _controlItems
                                                    .Add(StringTable.ReadString(56668))
                                                    .Add(StringTable.ReadString(56687))
                                                    .Add(StringTable.ReadString(56722))
                                                    .Add(StringTable.ReadString(56777))
                                                    .Add(StringTable.ReadString(56842))
                                                    .Add(StringTable.ReadString(56923))
                                                    .Add("")
                                                    .Add(StringTable.ReadString(56982))
                                                    .Add("")
                                                    .Add(StringTable.ReadString(57228))
                                                    .Add(StringTable.ReadString(57317))
                                                    .Add(StringTable.ReadString(57364))
                                                    .Add(StringTable.ReadString(57477))
                                                    .Add(StringTable.ReadString(57496))
                                                    .Add(StringTable.ReadString(57513))
                                                    .Add(StringTable.ReadString(57606))
                                                    .Add(StringTable.ReadString(57629))
                                                    .Add(StringTable.ReadString(57738))
                                                    .Add(StringTable.ReadString(57763))
                                                    .Add(StringTable.ReadString(57800))
                                                    .Add(StringTable.ReadString(57843))
                                                    .Add(StringTable.ReadString(57918))
                                                    .Add(StringTable.ReadString(57993))
                                                    ' ID 57738 repeats here at position 23 after first
                                                    ' appearing at 17. ID 57993 likewise appears at
                                                    ' positions 22 and 28.
                                                    .Add(StringTable.ReadString(57738))
                                                    .Add(StringTable.ReadString(58020))
                                                    .Add(StringTable.ReadString(58071))
                                                    .Add(StringTable.ReadString(58112))
                                                    .Add(StringTable.ReadString(58199))
                                                    .Add(StringTable.ReadString(57993))
                                                    .Add(StringTable.ReadString(58272))
                                                    .Add(StringTable.ReadString(58315))
                                                    .Add(StringTable.ReadString(58394))
                                                    .Add(StringTable.ReadString(58461))
                                                    .Add(StringTable.ReadString(58558))
                                                    .Add(StringTable.ReadString(58583))
                                                    .Add(StringTable.ReadString(58606))
                                                    ' This is position 36, the last of the 37 lines for
                                                    ' this kind.
                                                    .Add(StringTable.ReadString(58625))
                                                End With
                                            Else
                                                ' This is the last kind with a line list. Any other
                                                ' MarkupKind value falls through with _controlItems
                                                ' left empty.
                                                If selectedKind = Defaults.MarkupKind.c0d302594096825f75808915aa2e4364b Then
                                                    ' This kind gives 33 items with no empty line. Its
                                                    ' IDs rise from 58640 to 61020 without repeats, and
                                                    ' 465 is added last.
                                                    With _controlItems
                                                        .Add(StringTable.ReadString(58640))
                                                        .Add(StringTable.ReadString(58657))
                                                        .Add(StringTable.ReadString(58710))
                                                        .Add(StringTable.ReadString(58769))
                                                        .Add(StringTable.ReadString(58834))
                                                        .Add(StringTable.ReadString(58873))
                                                        .Add(StringTable.ReadString(58942))
                                                        .Add(StringTable.ReadString(59001))
                                                        .Add(StringTable.ReadString(59070))
                                                        .Add(StringTable.ReadString(59117))
                                                        .Add(StringTable.ReadString(59204))
                                                        .Add(StringTable.ReadString(59281))
                                                        .Add(StringTable.ReadString(59330))
                                                        .Add(StringTable.ReadString(59355))
                                                        .Add(StringTable.ReadString(59384))
                                                        .Add(StringTable.ReadString(59580))
                                                        .Add(StringTable.ReadString(59617))
                                                        .Add(StringTable.ReadString(59686))
                                                        .Add(StringTable.ReadString(59743))
                                                        .Add(StringTable.ReadString(59816))
                                                        .Add(StringTable.ReadString(59885))
                                                        .Add(StringTable.ReadString(59962))
                                                        .Add(StringTable.ReadString(60037))
                                                        .Add(StringTable.ReadString(60114))
                                                        .Add(StringTable.ReadString(60248))
                                                        .Add(StringTable.ReadString(60456))
                                                        .Add(StringTable.ReadString(60668))
                                                        .Add(StringTable.ReadString(60880))
                                                        .Add(StringTable.ReadString(60923))
                                                        .Add(StringTable.ReadString(60962))
                                                        .Add(StringTable.ReadString(60997))
                                                        .Add(StringTable.ReadString(61020))
                                                        ' This list is the only one that ends with 465
                                                        ' rather than 416 or another ID. The same 465
                                                        ' appears six times in the
                                                        ' cede0e4c0a2665db20c2844f698257da9 list.
                                                        .Add(StringTable.ReadString(465))

                                                    End With
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If


                    ' Only these four kinds get a LoadEntries call. The ID arrays are independent
                    ' of the line lists above, so changing a line list does not change which
                    ' entries are loaded.
                    If selectedKind = Defaults.MarkupKind.c404032685f5b94ab0f358cd5ca22497a Then
                        ' ID 17 is loaded only for this kind, which is also the fallback kind when
                        ' PrinterComboBox has no selection.
                        LoadEntries({17})
                    Else
                        ' The test order does not change which array loads. Each branch compares
                        ' selectedKind with a different MarkupKind member.
                        If selectedKind = Defaults.MarkupKind.c7274d03c697838e7e5e7abe454ae31a5 Then
                            ' This kind and ca4b3f511f47b7723d96e913ba4b50bf2 load the same two
                            ' entry IDs, 9 and 15.
                            LoadEntries({9, 15})
                        Else
                            ' This branch uses the same array as the branch above. Editing one
                            ' array and not the other makes these two kinds load different
                            ' entries.
                            If selectedKind = Defaults.MarkupKind.ca4b3f511f47b7723d96e913ba4b50bf2 Then
                                LoadEntries({9, 15})
                            Else
                                ' This kind loads entry ID 1. The
                                ' caa751027f059562a17adb63900fcdf07,
                                ' c0d302594096825f75808915aa2e4364b,
                                ' c18e27b9a948f8c0e2b7b0ac5fe0be1a2 and
                                ' cede0e4c0a2665db20c2844f698257da9 kinds fall past this test
                                ' without a LoadEntries call.
                                If selectedKind = Defaults.MarkupKind.c2eb632101e67dcce6bcb20218f463122 Then
                                    LoadEntries({1})
                                End If
                            End If
                        End If
                    End If

                End With

                ' This assignment is reached only if every earlier step in the Try succeeded. If
                ' any of them throws, the preview keeps whatever PrintDocument it already had.
                PreviewControl.PrintDocument = codePrinter.BuildPrintDocument(selectedKind, _entryMap, _controlItems)
                ' Printing follows the assignment, so it always uses the document built in this
                ' call. If the build throws, both the assignment and the print are skipped.
                If directPrint Then
                    ' This runs only when directPrint is True. Otherwise the new document is only
                    ' shown in the preview.
                    PreviewControl.Print(False)
                End If

            Catch ex As Exception
                ' The exception is logged and not rethrown, so the caller learns nothing of the
                ' failure apart from the log.
                FormatCommand.LogError(ex, errorText)
            Finally
                ' Clearing the flag in Finally ensures that an exception does not leave the form
                ' blocked from later rebuilds.
                _isInitializing = False
            End Try
            ' This runs after the Try finishes, whether the build succeeded or an exception was
            ' caught. The guard is open when the method returns, and the next PrintReport call
            ' rebuilds the document.
            _isInitializing = False

        End If

	End Sub	
	
End Class
End Namespace
