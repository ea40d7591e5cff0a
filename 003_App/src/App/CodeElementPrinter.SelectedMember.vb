' Finds the code element under the text selection of a project item and, if it is a function or
' property, prints it through PrintCodeElement between two log entries. Every path that finds
' nothing printable disposes the instance logger and shows a message instead. Option Compare Text
' makes the string equality test against the item kind case-insensitive.
Option Compare Text

Imports EnvDTE

Namespace App
Partial Friend Class CodeElementPrinter
  Implements IDisposable

  ''' <summary>
  ''' Returns True when a message was shown or an inner error was logged, and False after a
  ''' successful print; an exception caught by the outer handler leaves whatever value was already
  ''' set.
  ''' </summary>
  Private Function TrySelectCodeElement(item As EnvDTE.ProjectItem, selection As EnvDTE.TextSelection) As Boolean

    Dim result As Boolean
    Dim errorContext As String = ""

    Try

      ' Paired with the Reset in Finally, so the action is closed on every exit path.
      FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(10076), "")

      Dim element As EnvDTE.CodeElement = Nothing
      result = False

      If selection Is Nothing Then

        If Me.Logger IsNot Nothing Then
          Logger.Dispose()
          Logger = Nothing
        End If

        result = True

        Dim answer As MsgBoxResult = FormatCommand.ShowMessage(StringTable.ReadString(6752), StringTable.ReadString(10121), MsgBoxStyle.Exclamation)

      ElseIf FormatCommand.GetItemKind(item) = StringTable.ReadString(8875) Then

        If Me.Logger IsNot Nothing Then
          Logger.Dispose() : Logger = Nothing
        End If

        FormatCommand.ShowMessage(StringTable.ReadString(8952), StringTable.ReadString(8961), MsgBoxStyle.Information)

        result = True

      ElseIf item.FileCodeModel Is Nothing Then

        Dim answer As MsgBoxResult = FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(10273)), item.Name, FormatCommand.GetLanguageDisplayName(item.Kind), FormatCommand.GetItemLanguage(item).ToString()), MsgBoxStyle.Exclamation)

        result = True

      Else

        ' Any failure while collecting or printing, including inside PrintCodeElement, is written
        ' to the error log here. It never reaches the outer handler.
        Try

          ' Elements are looked up by key below, not by position.
          Dim elements As Collection = CollectElementsAtSelection()

          If elements.Count = 0 Then

            If Me.Logger IsNot Nothing Then Logger.Dispose() : Logger = Nothing

            Dim answer As MsgBoxResult = FormatCommand.ShowMessage(StringTable.ReadString(6752), StringTable.ReadString(10121), MsgBoxStyle.Exclamation)

            result = True

          Else

            ' Indexing a Collection with an absent key throws, so the empty Catch turns a missing
            ' entry into Nothing and lets the second key be tried.
            Try
              element = CType(elements(StringTable.ReadString(10282)), EnvDTE.CodeElement)
            Catch
            End Try

            If element Is Nothing Then
              Try
                element = CType(elements(StringTable.ReadString(10321)), EnvDTE.CodeElement)
              Catch
              End Try
            End If

            ' Reached when neither key is present in the collection.
            If element Is Nothing Then

              If Me.Logger IsNot Nothing Then Logger.Dispose() : Logger = Nothing

              Dim answer As MsgBoxResult = FormatCommand.ShowMessage(StringTable.ReadString(6752), StringTable.ReadString(10121), MsgBoxStyle.Exclamation)

              result = True

            ElseIf (element.Kind <> vsCMElement.vsCMElementFunction) And (element.Kind <> vsCMElement.vsCMElementProperty) Then

              If Me.Logger IsNot Nothing Then Logger.Dispose() : Logger = Nothing

              Dim answer As MsgBoxResult = FormatCommand.ShowMessage(StringTable.ReadString(6752), StringTable.ReadString(10121), MsgBoxStyle.Exclamation)

              result = True

            Else

              ' The element's name is formatted into the first log entry; the second entry is
              ' written only if PrintCodeElement returns without throwing.
              Me.WriteLog(StringTable.ReadString(10076), String.Format(StringTable.ReadString(10360), element.Name))
              PrintCodeElement(element, True)
              Me.WriteLog(StringTable.ReadString(10076), StringTable.ReadString(4965))

            End If

          End If

        Catch ex As Exception
          ' Setting result here reports the failure as handled, unlike the outer handler, which
          ' leaves it unchanged.
          If Me.Logger IsNot Nothing Then Logger.Dispose() : Logger = Nothing
          FormatCommand.LogError(ex, errorContext)

          result = True
        End Try

      End If

    Catch ex As Exception
      FormatCommand.LogError(ex, errorContext)
    Finally
      FormatCommand.Logger.Reset()
    End Try

    Return result

  End Function

End Class
End Namespace
