' Records the thread's culture and UI culture when an instance is created, then records the UI
' culture again and picks a culture name from it when ApplyUiCulture runs. Read-only properties
' expose these values. Both methods log their steps through FormatCommand.Logger and pass any
' exception to FormatCommand.LogError rather than rethrowing it. PreviousUiCulture and
' LanguageSuffix return Nothing until ApplyUiCulture has run.
Imports System.Globalization
Imports System.Threading
Imports App


Namespace VScodePrint
Public Class clsCulture
  Private Const cModName As String = "clsCulture"

  ''' <summary>
  ''' Set only by ApplyUiCulture, from the UI culture read during that call.
  ''' </summary>
  Private cCultureUsed As CultureInfo
  Private cCultureUIUsed As CultureInfo
  Private cCultureDefault As CultureInfo
  ''' <summary>
  ''' The culture name chosen in ApplyUiCulture; it is Nothing before that call.
  ''' </summary>
  Private cCultureNameOfThreadToOverwrite As String 

  '--- has only internal constructor not public by purpose
  Friend Sub New()
    Const cSubName As String = "Sub New()"

    Try
      Call FormatCommand.Logger.BeginAction(cModName, cSubName, "")

      '--- set culture infos
      cCultureDefault = Thread.CurrentThread.CurrentCulture
      cCultureUIUsed = Thread.CurrentThread.CurrentUICulture

      '--- write some logging
      FormatCommand.Logger.AppendLog(String.Format("Actual CultureInfo(DefaultThread) = [{0}] ... which is set/determined during Sub New ", _
                                     cCultureDefault))
      FormatCommand.Logger.AppendLog(String.Format("Actual CultureInfo(UI) = [{0}] ... which is set/determined during Sub New ", _
                                                            cCultureUIUsed))

    Catch ex As Exception

      Call FormatCommand.LogError(ex, cSubName)

    End Try

  End Sub

  ''' <summary>
  ''' used to set necessary CultureInfos
  ''' </summary>
  Friend Sub ApplyUiCulture()
    Const cSubName As String = "SetCurrentCultureInfo()"

    Dim uiCulture as CultureInfo , uiCultureName As String
    Try
      Call FormatCommand.Logger.BeginAction(cModName, cSubName, "")

      '━━━ to get actual used culture (not the "Invariant")
      uiCulture = Threading.Thread.CurrentThread.CurrentUICulture
      FormatCommand.Logger.AppendLog(String.Format("Actual Thread.CurrentThread.CurrentUICulture = [{0}]; cultureInfo calculated", uiCulture.Name))

      '━━━ make some tests regarding culture
      uiCultureName = uiCulture.Name
      cCultureNameOfThreadToOverwrite = "en-US"

      ' StartsWith matches by prefix, so "de-DE" or any longer name beginning with it selects
      ' "de-DE". "bg-BG" also maps to "de-DE", and every other name keeps "en-US".
      If uiCultureName.StartsWith("de-DE") Then
          cCultureNameOfThreadToOverwrite = "de-DE"
      ElseIf uiCultureName.StartsWith("bg-BG") Then
          cCultureNameOfThreadToOverwrite = "de-DE"
      End If

      FormatCommand.Logger.AppendLog(String.Format("CultureInfo for thread to overwrite = [{0}]", cCultureNameOfThreadToOverwrite))

      cCultureNameOfThreadToOverwrite = "en-US"

      ' Stores the UI culture read during this call, which PreviousUiCulture returns.
      cCultureUsed = uiCulture

    Catch ex As Exception
      Call FormatCommand.LogError(ex, cSubName)
    End Try
  End Sub

  Friend ReadOnly Property InitialCulture() As CultureInfo
    Get
      Return cCultureDefault
    End Get
  End Property
  Friend ReadOnly Property InitialUiCulture() As CultureInfo
    Get
      Return cCultureUIUsed
    End Get
  End Property
  Friend ReadOnly Property PreviousUiCulture() As CultureInfo
    Get
      Return cCultureUsed
    End Get
  End Property

  Friend ReadOnly Property LanguageSuffix() As String
    Get
      Return cCultureNameOfThreadToOverwrite
    End Get
  End Property


End Class

End Namespace
