Option Compare Text
Option Explicit On
Option Strict Off

Imports BelveNex.PrintPreview
Imports BelveNex.Outlines

Namespace App
''' <summary>
''' Renders code from a project item or a selection into the preview, one styled text run per word.
''' It creates the parser and the analyser it holds and releases both in Dispose.
''' </summary>
Friend Class RenderTextBuilder
    Inherits OutlineRenderer
    Implements IDisposable

#Region "Private Attributes"

    Private Const C_MODULE = "clsRenderText"

    'Reference to the progress form
    Private _progressForm As ProgressForm

    'Reference to RTF collection and Debug collection. Used in RTF Only
    Private _DbgObjs As New ArrayList
    Private _Rtfs As New ArrayList

    'Used as internal flag to detect copy text process
    Private _GenEvns As Boolean
    Private _LastRTF As Boolean

    'Collection of code objects
    Private _VsCodeObjs As SortedList

    'Position in the RenderText
    Private _LastPos As Integer

    'Current font style
    Private _FontStyle As C1.C1Preview.Style

    'A reference to the index builder
    Private _indexBuilder As IndexBuilder

    'Source code renderer
    Private _renderSource As BelveNex.PrintPreview.S1RenderSourceCode

    'Code parser
    Private _codeParser As BasicCodeParser

    'A reference to the Print Opt collection
    Private _VSCodeOptsObjs As SortedList

    'A reference to the Last RTF word node
    Private _LastWordFont As FormatCommand.PrintNode

    Private _connectionAnalyser As ConnectionAnalyser

    Private _disposedValue As Boolean        ' To detect redundant calls

#End Region

#Region "Private and Friend Functions"

    Friend Sub New(ByVal progressForm As ProgressForm, _
                   ByRef RenderSource As BelveNex.PrintPreview.S1RenderSourceCode, _
                   ByRef VsCodeObjs As SortedList, _
                   ByRef indexBuilder As IndexBuilder, _
                   ByRef VsCodeOptsObjs As SortedList)
        MyBase.New(RenderSource, progressForm, VsCodeOptsObjs)
        _progressForm = progressForm
        _renderSource = RenderSource
        _VsCodeObjs = VsCodeObjs
        _indexBuilder = indexBuilder
        _VSCodeOptsObjs = VsCodeOptsObjs
        'Reset the processing flags
        _LastRTF = False
        _GenEvns = False
        _codeParser = New BasicCodeParser()
        _connectionAnalyser = New ConnectionAnalyser()
    End Sub

    Friend Function IsKeyword(ByVal word As String) As Boolean
        Return _codeParser.IsKeyword(word)
    End Function

    '/ <summary>
    '/ The render procedure for RTF Document
    '/ </summary>
    Friend Sub RenderItem(ByRef item As EnvDTE.ProjectItem, ByVal parser As CodeWindowRtfParser)
        Dim isBold As Boolean = False
        Dim fgColor As String, bgColor As String, wordText As String
        Dim leadingSpaces As Integer
        Dim Pos As Integer = 0
        Dim fontItem As BelveNex.PrintPreview.clsFontItem

        fgColor = ""
        bgColor = ""
        leadingSpaces = 0

        'Reset to first Line in RTF
        FormatCommand.CurrentLineNumber = 1
        wordText = ""

        _progressForm.StartProgress(FormatCommand.BorderSide.Lines, parser.LineCount, item.Name)
        If parser.ConvertProjectItem(item, Nothing) Then
            fontItem = FormatCommand.Options.Fonts.CurrentFontItems.Font(BelveNex.PrintPreview.enFonts.Comment)
            ' Each pass handles one source line. CurrentLineNumber is the 1-based line counter here, and
            ' CurrentSourceLine passes the same number to TryGetLineInfo.
            While FormatCommand.CurrentLineNumber <= parser.LineCount
                Pos = 0
                FormatCommand.CurrentSourceLine = FormatCommand.CurrentLineNumber
                RenderLineNumber(False)
                ' Pos is the word index within the line. The loop ends when the parser has no word
                ' at that index, so an empty line gets only its number and header line.
                While parser.TryGetLineInfo(FormatCommand.CurrentSourceLine, Pos, _
                    leadingSpaces, wordText, fgColor, bgColor, isBold)
                    ' The same Comment font item is reused for every word, so its colours and
                    ' weight always come from the latest TryGetLineInfo call.
                    With fontItem
                        .Foreground = fgColor
                        .Background = bgColor
                        .Bold = isBold
                    End With
                    _FontStyle = GetStyle4(fontItem, FormatCommand.Options.Fonts.ColorMode)
                    ' Falls back to the Default style when none can be built for the colour mode,
                    ' so RenderText always gets a style.
                    If _FontStyle Is Nothing Then _FontStyle = GetStyle3(BelveNex.PrintPreview.enFonts.Default)
                    RenderText(wordText, _FontStyle)
                    Pos = Pos + 1
                End While
                WriteHeaderLine(True)
                _progressForm.UpdateProgress(FormatCommand.BorderSide.Lines, FormatCommand.CurrentLineNumber, "")
                ' Rendering stops after the current line once CancelRequested is set, and the
                ' remaining lines are not rendered.
                If FormatCommand.CancelRequested Then Exit While
            End While
            parser = Nothing
        End If
    End Sub

    '/ <summary>
    '/ The render procedure for checking the text in selection type
    '/ </summary>
    Friend Sub RenderPage(ByVal text As String, ByVal noLineNumber As Boolean, ByVal parser As CodeWindowRtfParser)
        Dim errorText As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(74569), StringTable.ReadString(3836), "")
            Dim FgColor As String = ""
            Dim outText As String = "", TextStyle As String = ""
            ' Pending window messages are handled before CancelRequested is checked, so a change made
            ' by the UI is seen here.
            ProcessMessages()
            If FormatCommand.CancelRequested Then Exit Sub

            ' outText is used only on the plain-text path. The rich-text path takes its words from
            ' the parser.
            outText = FormatCommand.ExpandTabs(text, FormatCommand.Options.MaxLineLength, Defaults.MarkupKind.Text2)

            If Not (noLineNumber) Then RenderLineNumber(True)
            _LastWordFont = Nothing
            'Renders using rich text functions
            If FormatCommand.UseRichText Then
                Dim Pos As Integer = 0
                Dim fontItem As BelveNex.PrintPreview.clsFontItem
                Dim bgColor As String, wordText As String
                Dim isBold As Boolean
                Dim leadingSpaces As Integer
                fgColor = ""
                bgColor = ""
                leadingSpaces = 0
                wordText = ""
                fontItem = FormatCommand.Options.Fonts.CurrentFontItems.Font(BelveNex.PrintPreview.enFonts.Comment)
                ' Reads words for the line number already held in CurrentSourceLine. Unlike
                ' RenderItem, this method never sets or advances it.
                While parser.TryGetLineInfo(FormatCommand.CurrentSourceLine, _
                                            Pos, leadingSpaces, wordText, fgColor, bgColor, isBold)
                    With fontItem
                        .Foreground = fgColor
                        .Background = bgColor
                        .Bold = isBold
                    End With
                    _FontStyle = GetStyle4(fontItem, FormatCommand.Options.Fonts.ColorMode)
                    If _FontStyle Is Nothing Then _FontStyle = GetStyle3(BelveNex.PrintPreview.enFonts.Default)
                    RenderText(wordText, _FontStyle)
                    Pos = Pos + 1
                End While
                WriteHeaderLine(True)
            Else
                _FontStyle = GetStyle3(BelveNex.PrintPreview.enFonts.Text)
                RenderText(outText, _FontStyle)
                WriteHeaderLine(True)
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, errorText)
        End Try
    End Sub

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' Members are released only when disposing is True. The flag is set either way, so any later
    ''' call does nothing.
    ''' </summary>
    Protected Overridable Sub DisposeResources(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                If Not (_connectionAnalyser Is Nothing) Then
                    _connectionAnalyser.Dispose()
                    _connectionAnalyser = Nothing
                End If
                If Not (_codeParser Is Nothing) Then
                    _codeParser.Dispose()
                    _codeParser = Nothing
                End If
            End If
        End If
        Me._disposedValue = True
    End Sub

    ' This code added to correctly implement the disposable pattern.
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' Put cleanup code in DisposeResources(ByVal disposing As Boolean) above.
        DisposeResources(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
