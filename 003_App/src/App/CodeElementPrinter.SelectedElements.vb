' Prints one code element of the active document as its own print document. PrintSelectedElement
' and PrintCurrentElement check the selection and the project item, find the enclosing element
' through CollectElementsAtSelection, and hand it to PrintCodeElement. PrintCodeElement builds the
' print document and renderer, renders the element's lines and adds the result to _multiDocument.
' The methods share _printDocument, _renderSource, _outlinesByLine and Logger. Both entry points
' return True when they showed a message instead of printing, and they reset FormatCommand.Logger
' on every exit. Option Compare Text makes the string comparisons here, such as the item-kind
' check, case-insensitive.
Option Compare Text

Imports EnvDTE
Imports BelveNex.PrintPreview

Namespace App
Partial Friend Class CodeElementPrinter

	Implements IDisposable

	''' <summary>
	''' When bDisplay is True, this builds a new print document and source renderer and sets them up
	''' before rendering. When it is False, it skips that setup and renders into whatever
	''' _renderSource already holds. In both cases it then loads outlines and calls the printing
	''' overload.
	''' </summary>
	Private Sub PrintCodeElement(ByVal pCodeElement As CodeElement, _
		ByVal bDisplay As Boolean)
		Dim sErrorSource As String = ""

		Try
			FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(8312), "")

			Dim iCurrentLine As Integer = -1
			Dim iSelectionLine As Integer = 0
			Dim iLines As Integer = 0
			Dim bWasAlreadyOpen As Boolean = False
			Dim oWindow As EnvDTE.Window = Nothing
			Dim pProjectItem As ProjectItem = pCodeElement.ProjectItem
			FormatCommand.CurrentLanguage = FormatCommand.GetItemLanguage(pProjectItem)
			' Page numbering restarts at 1 for each element printed.
			FormatCommand.PageNumber = 1
			If bDisplay = True Then
				_printDocument = New S1PrintDocument(FormatCommand.Options.Fonts, False)
				ApplyPrinterSettings(_printDocument)
				_renderSource = New S1RenderSourceCode(_printDocument)
				_renderSource.ProcessingMarkupLanguage = False
				_renderSource.Trace = FormatCommand.Options.Diagnostics.HasEnd
				ApplyHeaderFooter(FormatCommand.BuildFooter(), FormatCommand.BuildHeader(), _
					0, False, False)

				' bWasAlreadyOpen reports whether the document window was open before this call.
				' It is checked at the end so that only a window opened here gets closed.
				oWindow = FormatCommand.OpenDocumentWindow(pProjectItem, bWasAlreadyOpen)

				FormatCommand.CurrentLanguage = FormatCommand.GetItemLanguage(pProjectItem)

				' The first matching file type picks the indent size. J# and JavaScript both use
				' the Java setting. If no type matches, IndentSize keeps whatever value the
				' renderer already had.
				If FormatCommand.IsBasicFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.BasicIndentSize

				ElseIf FormatCommand.IsCSharpFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.CSharpIndentSize

				ElseIf FormatCommand.IsJSharpFile(pProjectItem) = True Or _
					FormatCommand.IsJavaScriptFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.JavaIndentSize

				ElseIf FormatCommand.IsHtmlFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.HtmlIndentSize

				ElseIf FormatCommand.IsXmlFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.XmlIndentSize

				ElseIf FormatCommand.IsXamlFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.XamlIndentSize

				ElseIf FormatCommand.IsCssFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.CssIndentSize

				ElseIf FormatCommand.IsCppFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.CppIndentSize

				ElseIf FormatCommand.IsJavaScriptFile(pProjectItem) = True Then
					_renderSource.IndentSize = _
						FormatCommand.Options.JavaIndentSize
				End If

				' The document is built only after IndentSize is set, so the layout uses the
				' language's indent.
				BuildDocument(_printDocument, _renderSource)

			End If

			iSelectionLine = _
				pCodeElement.EndPoint.Line - pCodeElement.StartPoint.Line
			Logger.StartProgress(FormatCommand.BorderSide.Primary, iSelectionLine, pProjectItem.Name)

			FormatCommand.ItemPrintable = FormatCommand.ShouldPrintItem( _
				pProjectItem, _rtfParser, Logger)

			' Clearing first keeps outlines from a previously printed item out of this one. The
			' renderer then reads them by start line number.
			_outlinesByLine.Clear()
			Call LoadOutlines(pProjectItem.Document, _outlinesByLine)

			_renderSource.OutlinesByStartLineNumber = _
				_outlinesByLine

			' The member cache is rebuilt for this item before printing, so lookups match the
			' current file.
			_projectItemMembers.RebuildCache(pProjectItem, _nodeLocator, Logger)

			' A current line of -1 makes printing start at the element's first line.
			Call PrintCodeElement(pCodeElement, iCurrentLine, _
			  FormatCommand.Options.CollapseSettings.Enabled, Nothing, True)
			If bDisplay = True Then

				' Source lines are finalised before the watermark and notice are added, and before
				' the document joins the multi-document at the configured page size.
				_renderSource.FinaliseSourceCodeLines()

				Call AddWatermark(_printDocument)
				Call AddReservedNotice(_printDocument)

				_multiDocument.AddDocument(_printDocument, FormatCommand.Options.PageSetup.Document.PageSize)

			End If

			Logger.ShowProgressBars(FormatCommand.BorderSide.Primary)

			' A window this method opened is closed without saving. A window the user already had
			' open is left as it was.
			If bWasAlreadyOpen = False Then
				If oWindow IsNot Nothing Then
					oWindow.Close(vsSaveChanges.vsSaveChangesNo)
				End If
			End If

		Catch oException As System.Exception
			' Errors are logged and not rethrown, so the caller continues.
			FormatCommand.LogError(oException, sErrorSource)

		End Try

	End Sub

	''' <summary>
	''' The checks run in order: no selection, an item kind equal to StringTable entry 8875, and no
	''' FileCodeModel. After that it looks up the class entry, falls back to the module entry, and
	''' prints only a class or module. The result is True whenever a message was shown in place of
	''' printing.
	''' </summary>
	Private Function PrintSelectedElement( _
	  ByVal pProjectItem As ProjectItem, _
	  ByVal pTextSelection As TextSelection) As Boolean
		Dim sErrorSource As String = ""

		Dim bHasErrorOrAlert As Boolean = False
		Try
			FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(8680), "")

			Dim pCodeElement As CodeElement = Nothing
			If pTextSelection Is Nothing = True Then

				' Logger is disposed and cleared before the message, so no progress output stays
				' open behind the dialog.
				If Logger IsNot Nothing Then
					Logger.Dispose()
					Logger = Nothing
				End If

				Call FormatCommand.ShowMessage(StringTable.ReadString(6542), StringTable.ReadString(8733), _
				  MsgBoxStyle.Exclamation)
				bHasErrorOrAlert = True

				'---------------------------------------
				' No valid text point. Cannot proceed.
				'---------------------------------------
			ElseIf FormatCommand.GetItemKind(pProjectItem) = StringTable.ReadString(8875) Then
				FormatCommand.ShowMessage(StringTable.ReadString(8952), StringTable.ReadString(8961), _
				  MsgBoxStyle.Information)
				bHasErrorOrAlert = True

			ElseIf pProjectItem.FileCodeModel Is Nothing Then

				' The message is formatted with the item name, its language display name and its
				' detected language.
				FormatCommand.ShowMessage(String.Format( _
					FormatCommand.Messages.ResolveText(StringTable.ReadString(9503)), _
						pProjectItem.Name, FormatCommand.GetLanguageDisplayName(pProjectItem.Kind), _
						FormatCommand.GetItemLanguage(pProjectItem).ToString()), _
				  MsgBoxStyle.Exclamation)
				bHasErrorOrAlert = True

			Else
				FormatCommand.Logger.AppendLog(StringTable.ReadString(9512))

				Dim pCodeElements As Collection = CollectElementsAtSelection()
				Try
					' A Collection indexed by a missing key throws. The empty Catch then leaves
					' pCodeElement as Nothing, which triggers the module fallback below.
					pCodeElement = CType(pCodeElements(StringTable.ReadString(9539)), CodeElement)
				Catch
					'---------------------------------------------
					' - CONSCIOUS USE OF EMPTY CATCH STATEMENT...
					' - Named Item Was Not Found In The Collection
					'---------------------------------------------
				End Try

				If pCodeElement Is Nothing Then
					Try
						pCodeElement = _
							CType(pCodeElements(StringTable.ReadString(9572)), CodeElement)
					Catch
					End Try
				End If


				' Two cases show the same message: no class or module was found, or the element
				' found is neither a class nor a module.
				If pCodeElement Is Nothing Then
					If Logger IsNot Nothing Then
						Logger.Dispose()
						Logger = Nothing
					End If

					FormatCommand.ShowMessage(StringTable.ReadString(6542), StringTable.ReadString(8733), _
					  MsgBoxStyle.Exclamation)
					bHasErrorOrAlert = True

				ElseIf pCodeElement.Kind = vsCMElement.vsCMElementClass = False And _
				  pCodeElement.Kind = vsCMElement.vsCMElementModule = False Then
					If Logger IsNot Nothing Then
						Logger.Dispose()
						Logger = Nothing
					End If

					FormatCommand.ShowMessage(StringTable.ReadString(6542), StringTable.ReadString(8733), _
					  MsgBoxStyle.Exclamation)
					bHasErrorOrAlert = True

				Else
					FormatCommand.Logger.AppendLog(StringTable.ReadString(9607))
					' Passing True builds and displays a fresh print document for the element.
					PrintCodeElement(pCodeElement, True)
				End If
			End If
		Catch oException As System.Exception
			FormatCommand.LogError(oException, sErrorSource)

		Finally
			' The reset runs on every path, including early alerts and caught errors.
			Call FormatCommand.Logger.Reset()

		End Try
		PrintSelectedElement = bHasErrorOrAlert

	End Function

	''' <summary>
	''' This looks up the element under key 9981, which CollectElementsAtSelection stores for the
	''' namespace kind. It prints that enclosing namespace and logs before and after. The return
	''' value has the same meaning as in PrintSelectedElement.
	''' </summary>
	Private Function PrintCurrentElement( _
	  ByVal pProjectItem As ProjectItem, _
	  ByVal pTextSelection As TextSelection) As Boolean
		Dim sErrorSource As String = ""
		Dim sCodeElementText As String = ""
		Dim bHasErrorOrAlert As Boolean = False
		Try
			FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(9634), "")

			If pTextSelection Is Nothing = True Then
				If Logger IsNot Nothing Then
					Logger.Dispose()
					Logger = Nothing
				End If

				Call FormatCommand.ShowMessage(StringTable.ReadString(6147), StringTable.ReadString(9679), _
				  MsgBoxStyle.Exclamation)
				bHasErrorOrAlert = True

			Else
				Dim pCodeElement As CodeElement = Nothing

				If FormatCommand.GetItemKind(pProjectItem) = StringTable.ReadString(8875) Then
					If Logger IsNot Nothing Then
						Logger.Dispose()
						Logger = Nothing
					End If

					FormatCommand.ShowMessage(StringTable.ReadString(9813), StringTable.ReadString(9822), _
					  MsgBoxStyle.Information)
					bHasErrorOrAlert = True

				ElseIf pProjectItem.FileCodeModel Is Nothing Then
					FormatCommand.ShowMessage(String.Format( _
					FormatCommand.Messages.ResolveText(StringTable.ReadString(9972)), _
						 pProjectItem.Name, _
					  FormatCommand.GetLanguageDisplayName(pProjectItem.Kind), _
					  FormatCommand.GetItemLanguage(pProjectItem).ToString()), MsgBoxStyle.Exclamation)
					bHasErrorOrAlert = True

				Else
					Dim iCurrentLine As Integer = -1
					Dim iSelectionLine As Integer = 0
					Dim iLines As Integer = 0
					' The page number is reset here as well as inside PrintCodeElement.
					FormatCommand.PageNumber = 1

					Dim pCodeElements As Collection = CollectElementsAtSelection()
					Try
						pCodeElement = CType(pCodeElements(StringTable.ReadString(9981)), CodeElement)
					Catch
					End Try

					If pCodeElement Is Nothing Then
						If Logger IsNot Nothing Then
							Logger.Dispose()
							Logger = Nothing
						End If

						bHasErrorOrAlert = True
						FormatCommand.ShowMessage(StringTable.ReadString(6147), StringTable.ReadString(9679), _
						  MsgBoxStyle.Exclamation)
					Else
						' The element's name is written to the log before printing, and a
						' completion entry is written after.
						WriteLog(StringTable.ReadString(9634), _
						  String.Format(StringTable.ReadString(10022), pCodeElement.Name))
						PrintCodeElement(pCodeElement, True)
						WriteLog(StringTable.ReadString(9634), StringTable.ReadString(10067))
					End If
				End If
			End If

		Catch oException As System.Exception
			FormatCommand.LogError(oException, sErrorSource)

		Finally
			Call FormatCommand.Logger.Reset()

		End Try

		PrintCurrentElement = bHasErrorOrAlert

	End Function

	''' <summary>
	''' The code elements that enclose the caret of the active document, one per kind, keyed by
	''' the StringTable entries the callers look up: namespace, class, module, function and
	''' property. A kind with no enclosing element is left out.
	''' </summary>
	Private Function CollectElementsAtSelection() As Collection
		Dim elements As New Collection
		Dim document As Document = FormatCommand.Dte.ActiveDocument
		' The caret position is taken from the active document's selection, not from any project
		' item passed by a caller.
		Dim point As TextPoint = CType(document.Selection, TextSelection).ActivePoint
		' kinds and keys are parallel arrays. The element found for kinds(i) is stored under
		' keys(i).
		Dim kinds() As vsCMElement = {vsCMElement.vsCMElementNamespace, vsCMElement.vsCMElementClass, _
		  vsCMElement.vsCMElementModule, vsCMElement.vsCMElementFunction, vsCMElement.vsCMElementProperty}
		Dim keys() As String = {StringTable.ReadString(9981), StringTable.ReadString(9539), _
		  StringTable.ReadString(9572), StringTable.ReadString(10282), StringTable.ReadString(10321)}
		For i As Integer = 0 To kinds.Length - 1
			Try
				' Each kind is queried on its own. A caret inside a function within a class
				' therefore yields both the function and the class entries.
				Dim element As CodeElement = document.ProjectItem.FileCodeModel.CodeElementFromPoint(point, kinds(i))
				If element IsNot Nothing Then elements.Add(element, keys(i))
			Catch
				' CodeElementFromPoint throws when no element of this kind encloses the point.
			End Try
		Next
		' If no kind encloses the caret, the collection is empty, and callers see every key lookup
		' fail.
		Return elements
	End Function

End Class
End Namespace
