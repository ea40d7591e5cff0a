' Draws source code into a preview document, one styled text run at a time, building on the base
' outline renderer. One entry point walks a range of a project item's lines through a code-window
' parser and renders each colored segment. The other takes lines already split into parse items
' and picks a style for each item from a table built in the constructor. Statement bodies, block
' comments and if-conditions are re-parsed and either rendered by a recursive call or handed line
' by line to two helper renderers. Because Option Compare Text is on, plain string comparisons
' such as Select Case on item text ignore case.
Option Compare Text
Imports EnvDTE
Imports BelveNex.PrintPreview
Imports C1.C1Preview


Namespace App
''' <summary>
''' Holds the collaborators shared with its helper renderers, a table of style rules keyed by font
''' key, and parse state that nested RenderLine calls reset and reuse.
''' </summary>
Friend Class RenderBasic
  Inherits OutlineRenderer
  Implements IDisposable


#Region "Declaration"
#Region "Consts"

  Const msClassName As String = "clsRenderBasic"
  Private mItemList As ArrayList = New ArrayList
  Private mItemList2 As New ArrayList
  Private mIsStarted As Boolean
  Private mIsParsed As Boolean
#End Region
#Region "Member Variables"

  ''' <summary>
  ''' Replaced in the constructor by the caller's list, so the initial empty list is discarded.
  ''' </summary>
  Private mMethodList As SortedList = New SortedList

  Private mCurrentLine As Integer
  Private mOutline As BelveNex.Outlines.Outline

  ''' <summary>
  ''' Markup kind and collecting flags that RenderLine reads and overwrites while it handles nested
  ''' statements.
  ''' </summary>
  Private mContext As FormatCommand.ExportContext
  Private mStyle As C1.C1Preview.Style
  Private mIsFirst As Boolean


#End Region


#Region " IDisposable Support "
  Private mProgress As ProgressForm
  Private mText As String
  ''' <summary>
  ''' One StyleRule per font key, filled in the constructor and read only through FindStyle.
  ''' </summary>
  Private mStyles As StyleDictionary
  Private mIndexBuilder As IndexBuilder = New IndexBuilder
  Private mDefaults As Defaults
  ''' <summary>
  ''' The two helper renderers get the same progress form, render source, method list, index builder
  ''' and lookup list as this object, so they all work on one set of shared collections.
  ''' </summary>
  Private mBasicRenderer As BasicRenderer
  Private mSourceRenderer As BasicSourceRenderer
  Private mRenderSource As S1RenderSourceCode
  Private mLookupList As SortedList

  Private mSortOrder As FormatCommand.SortOrder
  Private mNode As FormatCommand.PrintNode
  ''' <summary>
  ''' Passed to both helper renderers but never assigned in this file, so they receive the enum's
  ''' default value.
  ''' </summary>
  Private mSortOrder2 As FormatCommand.SortOrder
  Private disposedValue As Boolean ' To detect redundant calls
#End Region
#End Region


#Region " Interface and SubNew"

  ''' <summary>
  ''' The lists and builder are reference types, so the base class, this object and both helper
  ''' renderers all hold the same instances the caller passed in.
  ''' </summary>
  Friend Sub New(ByVal progress As ProgressForm,
                 ByRef renderSource As S1RenderSourceCode,
                 ByRef methodList As SortedList,
                 ByRef indexBuilder As IndexBuilder,
                 ByRef lookupList As SortedList)
    MyBase.New(renderSource, progress, lookupList)

    mProgress = progress
    Me.mRenderSource = renderSource
    Me.mMethodList = methodList
    Me.mIndexBuilder = indexBuilder
    Me.mLookupList = lookupList
    Me.mIsParsed = False
    Me.mIsStarted = False

    mDefaults = New Defaults()
    mBasicRenderer = New BasicRenderer(mProgress,
                                       Me.mRenderSource,
                                       Me.mMethodList,
                                       Me.mIndexBuilder,
                                       Me.mLookupList)

    mSourceRenderer = New BasicSourceRenderer(mProgress,
                                              Me.mRenderSource,
                                              Me.mMethodList,
                                              Me.mIndexBuilder,
                                              Me.mLookupList)

    mStyles = New StyleDictionary()

    Me.mIsFirst = True

    ' Initial export context: code markup, normal image size, not collecting and not repeating
    ' pages, so ClassEnd and MethodEnd items write to the context buffer only after IsCollecting
    ' has been set elsewhere.
    mContext = New FormatCommand.ExportContext()
    mContext.Markup = Defaults.MarkupKind.Code
    mContext.ImageMode = FormatCommand.ImageSizeMode.Normal
    mContext.IsCollecting = False
    mContext.IsRepeatPage = False
#Region "Modify, take text out of fromat string"
    ' Every font key has exactly one rule; AddRule goes to a Hashtable-backed dictionary, so
    ' adding a key twice throws instead of replacing the rule.
    With mStyles
      ' Because of the StyleRule constructor's parameter order, the four numbers land as header,
      ' footer, body and note fonts. For Identifier, FindStyle therefore gives font 13 for
      ' DoubleQuoted and any other kind, 31 for Verbatim and 44 for LineComment.
      .AddRule(New StyleRule(Defaults.FontKey.Identifier, CType(13, enFonts), CType(44, enFonts), CType(31, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.ClassName, CType(14, enFonts), CType(45, enFonts), CType(32, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Keyword, CType(14, enFonts), CType(46, enFonts), CType(33, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.MethodName, CType(1, enFonts), CType(47, enFonts), CType(34, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Blank, CType(1, enFonts), CType(1, enFonts), CType(1, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Declaration, CType(15, enFonts), CType(48, enFonts), CType(35, enFonts), CType(15, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Statement, CType(20, enFonts), CType(49, enFonts), CType(36, enFonts), CType(1, enFonts)))
      ' For Region only the body font differs, so just the Verbatim kind gets font 37 and every
      ' other kind gets font 1.
      .AddRule(New StyleRule(Defaults.FontKey.Region, CType(1, enFonts), CType(1, enFonts), CType(37, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Attribute, CType(1, enFonts), CType(1, enFonts), CType(1, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Label, CType(1, enFonts), CType(1, enFonts), CType(1, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Directive, CType(1, enFonts), CType(1, enFonts), CType(1, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Separator, CType(1, enFonts), CType(1, enFonts), CType(1, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Other, CType(1, enFonts), CType(1, enFonts), CType(1, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Terminator, CType(16, enFonts), CType(54, enFonts), CType(41, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.PropertyName, CType(1, enFonts), CType(50, enFonts), CType(40, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.StringLiteral, CType(25, enFonts), CType(25, enFonts), CType(25, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.EventName, CType(1, enFonts), CType(55, enFonts), CType(42, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.CommentDelimiter, CType(19, enFonts), CType(1, enFonts), CType(1, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Comment, CType(20, enFonts), CType(49, enFonts), CType(36, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.FieldName, CType(1, enFonts), CType(56, enFonts), CType(43, enFonts), CType(1, enFonts)))
      .AddRule(New StyleRule(Defaults.FontKey.Number, CType(3, enFonts), CType(3, enFonts), CType(3, enFonts), CType(1, enFonts)))
    End With
#End Region
  End Sub

  ''' <summary>
  ''' Turns a font key and a line kind into a preview style by choosing one font of the key's rule
  ''' and passing it to the render source. A key with no rule yields an empty StyleRule, so its font
  ''' is the enum's zero value.
  ''' </summary>
  Private Function FindStyle(ByVal key As Defaults.FontKey,
                             ByVal lineKind As Defaults.MarkupKind) As C1.C1Preview.Style
    Dim rule As StyleRule = mStyles.Find(key)

    Select Case lineKind
      Case Defaults.MarkupKind.DoubleQuoted
        FindStyle = Me.mRenderSource.getStyle(rule.HeaderFont)
      Case Defaults.MarkupKind.Verbatim
        FindStyle = Me.mRenderSource.getStyle(rule.BodyFont)
      Case Defaults.MarkupKind.LineComment
        FindStyle = Me.mRenderSource.getStyle(rule.FooterFont)
      Case Else
        ' Kinds other than the three named ones fall back to the header font, the same as
        ' DoubleQuoted.
        FindStyle = Me.mRenderSource.getStyle(rule.HeaderFont)
    End Select
  End Function

  ''' <summary>
  ''' Renders lines firstLine through lastLine, both included, by asking the parser for each line's
  ''' text segments in order. Every segment is drawn with the same style derived from a single
  ''' custom font item. Progress is reported per line, and a cancel request stops the loop after the
  ''' current line has finished.
  ''' </summary>
  Friend Sub RenderProjectItem(ByRef projectItem As ProjectItem,
                               ByRef position As Integer,
                               ByRef itemName As String,
                               ByRef mode As Defaults.ConnectionMode,
                               ByVal parseFirst As Boolean,
                               ByRef items As List(Of Defaults.PrintItem),
                               ByVal lineKind As Defaults.MarkupKind,
                               ByVal isVisible As Boolean,
                               ByVal parser As CodeWindowRtfParser,
                               ByVal firstLine As Integer,
                               ByVal lastLine As Integer)

    Dim isBold As Boolean
    Dim backColor As String
    Dim lineText As String
    Dim lineNumber As Integer
    Dim foreColor As String
    Dim column As Integer
    Dim segment As Integer = 0

    foreColor = ""
    backColor = ""
    column = 0

    Dim fontItem As clsFontItem
    Dim rendered As C1.C1Preview.RenderObject = Nothing
    FormatCommand.CurrentLineNumber = firstLine

    lineText = ""
    ' Looked up once and reused for every segment; the color, back color and bold values the
    ' parser returns do not feed into the style chosen here.
    fontItem = FormatCommand.Options.Fonts.CustomFontItems.Font(CType(61, enFonts))

    mProgress.StartProgress(FormatCommand.BorderSide.Top, lastLine - firstLine, projectItem.Name)

    For lineNumber = firstLine To lastLine

      FormatCommand.CurrentSourceLine = lineNumber
      ' Segment numbering restarts at zero for each line, and the loop below requests segments 0,
      ' 1, 2 and so on until TryGetLineInfo returns False.
      segment = 0

      ' The line number is drawn before any segment, so a line for which the parser returns no
      ' segments still gets a number and a closing header line.
      RenderLineNumber(True)
      mProgress.UpdateProgress(FormatCommand.BorderSide.Bottom, 0, String.Format(StringTable.ReadString(10514), lineNumber, lastLine))

      Do While parser.TryGetLineInfo(lineNumber, segment, column, lineText, foreColor, backColor, isBold)
        ' When the color-mode lookup gives no style, font 3 is used, so RenderText never receives
        ' Nothing from this loop.
        Me.mStyle = GetStyle4(fontItem, FormatCommand.Options.Fonts.ColorMode)
        If Me.mStyle Is Nothing Then
          Me.mStyle = GetStyle3(CType(3, enFonts))
        End If
        rendered = RenderText(lineText, mStyle)
        segment += 1
      Loop

      Call WriteHeaderLine(True)
      mProgress.UpdateProgress(FormatCommand.BorderSide.Top, FormatCommand.CurrentLineNumber, "")
      ' Cancellation is checked only after a whole line has been written, so output never stops in
      ' the middle of a line.
      If FormatCommand.CancelRequested Then
        Exit For
      End If

    Next

    parser = Nothing


  End Sub


  ''' <summary>
  ''' Renders one parsed line. When parseFirst is set it first parses chars from position into
  ''' items, then draws each item with a style chosen from its font key. Statement, block comment
  ''' and if-condition items are split further and rendered through recursive calls or the helper
  ''' renderers. The items list is cleared at the end so the caller can refill it. Nested calls
  ''' share mStyle, mContext and mDefaults.ParseState with the outer call, so a nested call can
  ''' change them before the outer call reads them again.
  ''' </summary>
  Friend Sub RenderLine(ByRef chars As Char(),
                        ByRef position As Integer,
                        ByRef text As String,
                        ByRef mode As Defaults.ConnectionMode,
                        ByVal parseFirst As Boolean,
                        ByRef items As List(Of Defaults.PrintItem),
                        ByVal lineKind As Defaults.MarkupKind,
                        ByVal isVisible As Boolean)

    Dim element As EnvDTE.vsCMElement
    Dim elementFlag As Boolean
    Dim commentElement As EnvDTE.vsCMElement
    Dim commentFlag As Boolean
    Dim methodName As String = ""
    Dim rendered As C1.C1Preview.RenderObject
    Dim item As Defaults.PrintItem

    Try

      FormatCommand.Logger.BeginAction(StringTable.ReadString(72553), StringTable.ReadString(3836), "")

      rendered = Nothing

      ' Only the outermost call parses here; nested calls pass False because the branches below
      ' run ParseLine themselves before recursing.
      If parseFirst = True Then
        Select Case mDefaults.ParseLine(chars _
                                          , position _
                                          , items _
                                          , True _
                                          , lineKind _
                                          )
        End Select
      End If

      mNode = Nothing

      If mIsFirst Then
        mIsFirst = False
      End If
      ' Reset on every call, nested ones included, so no line inherits the previous line's
      ' connection type.
      Me.mRenderSource.CurrentLineConnectionType = BasPrintPreviewMain.LineConnectionType.None

      If items Is Nothing Then

        FormatCommand.Logger.AppendLog(String.Format(StringTable.ReadString(72888), chars))

        ' Moving position to the end lets loops that repeat until position reaches the length,
        ' such as the if-condition branch below, stop when nothing was parsed.
        position = chars.Length

      Else

        Dim index As Integer = -1

        For index = 0 To items.Count - 1

          item = items(index)

          Select Case item.Style

            Case Defaults.FontKey.ClassEnd
              If Me.mContext.IsCollecting Then
                Me.mContext.Buffer.Append(item.Text)
              End If
              ' A class end closes the current output line and then draws the line-number area
              ' without the flag used elsewhere.
              Call WriteHeaderLine(True)
              Call RenderLineNumber(False)

            Case Defaults.FontKey.MethodEnd
              If Me.mContext.IsCollecting Then
                Me.mContext.Buffer.Append(item.Text)
              End If
              Call WriteHeaderLine(True)
              ' Leaves the loop, so items after a method end are not rendered; they are still
              ' removed by the Clear that follows the loop.
              Exit For

            Case Defaults.FontKey.RepeatedCompleteComment
              ' Or evaluates both tests, and either one picks the delimiter style. A text that
              ' starts with the opening token but does not end with the closing token is still
              ' drawn as a delimiter.
              If item.Text.StartsWith(StringTable.ReadString(71259)) Or item.Text.EndsWith(StringTable.ReadString(71220)) Then
                Me.mStyle = FindStyle(Defaults.FontKey.CommentDelimiter, lineKind)

              Else
                Me.mStyle = FindStyle(Defaults.FontKey.Comment, lineKind)

              End If
              rendered = RenderText(item.Text, Me.mStyle)

            Case Defaults.FontKey.SimpleStatement
              Dim statementText As String = ""
              Dim lineText As String = ""
              Dim subItems As List(Of Defaults.PrintItem) = Nothing
              Dim subText As String = ""

              Dim itemText As String = item.Text
              Dim subPosition As Integer = 0
              Dim scanner As New TextScanner(itemText)

              ' Casting between the two enums relies on their members sharing numeric values.
              scanner.Mode = CType(lineKind, TextScanner.ScanMode)

              ' The head is the text up to the terminator token; that token is added back so the
              ' nested parse sees a complete statement.
              statementText = scanner.ReadUntil(StringTable.ReadString(110))
              lineText = statementText & StringTable.ReadString(110)

              Dim statementChars As Char() = lineText.ToCharArray

              ' The markup kind found from the head is used to parse the head, for the recursive
              ' render and for the ExportOptions override below.
              Me.mContext.Markup = FormatCommand.ParseVersionKind(statementText)

              Dim subMode As Defaults.ConnectionMode = Defaults.ConnectionMode.None2

              ' Resetting the parse state makes ParseLine treat the head as a fresh line instead
              ' of continuing the outer line's state.
              Me.mDefaults.ParseState = Defaults.ConnectionMode.None2

              Me.mDefaults.ParseLine(statementChars, subPosition, subItems, False, Me.mContext.Markup)

              ' The recursive call does not parse again, renders subItems and then clears them.
              Call RenderLine(statementChars _
                              , subPosition _
                              , subText _
                              , subMode _
                              , False _
                              , subItems _
                              , Me.mContext.Markup _
                              , isVisible)

              ' Skips the head and one more character, the terminator read above, so the next read
              ' starts at the body.
              scanner.Advance(statementText.Length + 1)

              ' ExportOptions and connecting-line drawing are overridden while the body is drawn
              ' and restored after the three closing tokens.
              Dim savedKind As Defaults.MarkupKind = FormatCommand.ExportOptions
              FormatCommand.ExportOptions = Me.mContext.Markup

              Dim savedDrawLines As Boolean = Me.mRenderSource.DrawConnectingLines
              Me.mRenderSource.DrawConnectingLines = False

              statementText = scanner.ReadUntil(StringTable.ReadString(71152))
              ' Splitting on vbCr alone leaves any following line-feed in the next piece. A body
              ' holding two vbCr characters gives three pieces, and only the last one is not given
              ' the line-end token.
              Dim lines As String() = statementText.Split(New Char() {CType(vbCr, Char)})
              Dim lineIndex As Integer = 0
              For lineIndex = 0 To lines.Length - 1
                lineText = lines(lineIndex)
                If lineIndex < lines.Length - 1 Then
                  lineText += StringTable.ReadString(3272)
                End If

                Dim isMatch As Boolean

                Select Case item.Mode
                  Case Defaults.MarkupKind.Code
                    ' For code markup the line is classified as a code element, and both the kind
                    ' and the match result go to the basic renderer.
                    isMatch = FormatCommand.TryGetCodeElementKind(lineText, element)

                    Me.mBasicRenderer.RenderLine(lineText _
                                                 , element _
                                                 , lineText _
                                                 , isMatch _
                                                 , False _
                                                 , False _
                                                 , False _
                                                 , False _
                                                 , False _
                                                 , mSortOrder2 _
                                                 , isVisible _
                                                 , Nothing)

                  Case Defaults.MarkupKind.SingleQuoted
                    ' For the other modes the match test looks at the whole item text, not at the
                    ' current line, so every line of this body gets the same value.
                    isMatch = item.Text.IndexOf(StringTable.ReadString(72941)) >= 0
                    Me.mSourceRenderer.RenderLine(Defaults.MarkupKind.SingleQuoted, _
                                                  FormatCommand.CurrentSourceLine, _
                                                  lineText, _
                                                  element, _
                                                  "", _
                                                  isMatch, _
                                                  elementFlag, _
                                                  False, False, False, _
                                                  mSortOrder2, _
                                                  isVisible, _
                                                  Nothing)

                  Case Defaults.MarkupKind.Escaped
                    isMatch = item.Text.IndexOf(StringTable.ReadString(72941)) >= 0
                    Me.mSourceRenderer.RenderLine(Defaults.MarkupKind.Escaped, _
                                                  FormatCommand.CurrentSourceLine, _
                                                  lineText, _
                                                  element, _
                                                  "", _
                                                  isMatch, _
                                                  elementFlag, _
                                                  False, False, False, _
                                                  mSortOrder2, _
                                                  isVisible, _
                                                  Nothing)

                  Case Else
                    isMatch = item.Text.IndexOf(StringTable.ReadString(72941)) >= 0

                    ' Any mode not named above is rendered as Escaped.
                    Me.mSourceRenderer.RenderLine(Defaults.MarkupKind.Escaped, _
                                                  FormatCommand.CurrentSourceLine, _
                                                  lineText, _
                                                  element, _
                                                  "", _
                                                  isMatch, _
                                                  elementFlag, _
                                                  False, False, False, _
                                                  mSortOrder2, _
                                                  isVisible, _
                                                  Nothing)

                End Select
              Next
              ' After the body, three fixed tokens are drawn in Statement, Terminator and
              ' Statement styles, whether or not the body was empty.
              Me.mStyle = FindStyle(Defaults.FontKey.Statement, lineKind)
              rendered = RenderText(StringTable.ReadString(71210), Me.mStyle)
              Me.mStyle = FindStyle(Defaults.FontKey.Terminator, lineKind)
              rendered = RenderText(StringTable.ReadString(67685), Me.mStyle)
              Me.mStyle = FindStyle(Defaults.FontKey.Statement, lineKind)
              rendered = RenderText(StringTable.ReadString(110), Me.mStyle)

              ' Restored in reverse order of the overrides above; ParseState is reset so the next
              ' item parses from a clean state.
              Me.mRenderSource.DrawConnectingLines = savedDrawLines
              Me.mDefaults.ParseState = Defaults.ConnectionMode.None2
              FormatCommand.ExportOptions = savedKind

              Me.mDefaults.ParseState = Defaults.ConnectionMode.None2

            Case Defaults.FontKey.BlockComment
              Dim commentText As String = ""
              Dim commentLine As String = ""
              Dim sourceText As String = item.Text

              ' The opening delimiter uses font 19 directly, whatever the line kind. The closing
              ' delimiter goes through the CommentDelimiter rule, whose header font is also 19, so
              ' they match for DoubleQuoted and fallback kinds, while Verbatim and LineComment
              ' give font 1 for the closing one.
              Me.mStyle = GetStyle3(CType(19, enFonts))
              rendered = RenderText(StringTable.ReadString(71259), Me.mStyle)

              Dim commentScanner As New TextScanner(sourceText)
              commentScanner.Mode = CType(lineKind, TextScanner.ScanMode)
              ' Reads up to the closing token; that token is not kept in commentText and is drawn
              ' separately after the loop.
              commentText = commentScanner.ReadUntil(StringTable.ReadString(71220))

              Dim startToken As String = StringTable.ReadString(71259)
              ' Removes everything up to and including the opening token, which was already drawn
              ' above.
              commentText = FormatCommand.GetTextAfter(commentText, startToken)
              ' Replaces one token with the line-end token before the split, so those occurrences
              ' stay inside each piece.
              commentText = commentText.Replace(StringTable.ReadString(10785), StringTable.ReadString(3272))
              Dim commentLines As String() = commentText.Split(New Char() {CType(vbCr, Char)})

              ' Connecting lines are turned off while the comment body is drawn and the old
              ' setting is put back after the closing delimiter.
              Dim savedCommentDrawLines As Boolean = Me.mRenderSource.DrawConnectingLines
              Me.mRenderSource.DrawConnectingLines = False

              Dim commentIndex As Integer = 0
              For commentIndex = 0 To commentLines.Length - 1
                commentLine = commentLines(commentIndex)
                If Not (commentIndex = commentLines.Length - 1) Then
                  commentLine += StringTable.ReadString(3272)
                End If

                Dim commentMatch As Boolean

                Select Case item.Mode
                  Case Defaults.MarkupKind.Code
                    commentMatch = FormatCommand.TryGetCodeElementKind(commentLine, commentElement)

                    Me.mBasicRenderer.RenderLine(commentLine _
                                                 , commentElement _
                                                 , commentLine _
                                                 , commentMatch _
                                                 , False _
                                                 , False _
                                                 , False _
                                                 , False _
                                                 , False _
                                                 , mSortOrder2 _
                                                 , isVisible _
                                                 , Nothing)

                  Case Defaults.MarkupKind.SingleQuoted
                    commentMatch = item.Text.IndexOf(StringTable.ReadString(72941)) >= 0
                    Me.mSourceRenderer.RenderLine(Defaults.MarkupKind.SingleQuoted, _
                                                  FormatCommand.CurrentSourceLine, _
                                                  commentLine, _
                                                  commentElement, _
                                                  "", _
                                                  commentMatch, _
                                                  commentFlag, _
                                                  False, False, False, _
                                                  mSortOrder2, _
                                                  isVisible, _
                                                  Nothing)

                  Case Defaults.MarkupKind.Escaped
                    commentMatch = item.Text.IndexOf(StringTable.ReadString(72941)) >= 0
                    Me.mSourceRenderer.RenderLine(Defaults.MarkupKind.Escaped, _
                                                  FormatCommand.CurrentSourceLine, _
                                                  commentLine, _
                                                  commentElement, _
                                                  "", _
                                                  commentMatch, _
                                                  commentFlag, _
                                                  False, False, False, _
                                                  mSortOrder2, _
                                                  isVisible, _
                                                  Nothing)

                  Case Else
                    commentMatch = item.Text.IndexOf(StringTable.ReadString(72941)) >= 0
                    Me.mSourceRenderer.RenderLine(Defaults.MarkupKind.Escaped, _
                                                  FormatCommand.CurrentSourceLine, _
                                                  commentLine, _
                                                  commentElement, _
                                                  "", _
                                                  commentMatch, _
                                                  commentFlag, _
                                                  False, False, False, _
                                                  mSortOrder2, _
                                                  isVisible, _
                                                  Nothing)

                End Select
              Next
              Me.mStyle = FindStyle(Defaults.FontKey.CommentDelimiter, lineKind)
              rendered = RenderText(StringTable.ReadString(71220), Me.mStyle)
              Me.mRenderSource.DrawConnectingLines = savedCommentDrawLines

              ' This branch leaves ExportOptions unchanged and resets only the parse state.
              Me.mDefaults.ParseState = Defaults.ConnectionMode.None2

            Case Defaults.FontKey.IfStatement
              Dim conditionText As String = ""
              Dim conditionItems As List(Of Defaults.PrintItem) = Nothing
              Dim conditionResult As String = ""
              Dim conditionPosition As Integer = 0

              conditionText = item.Text
              Dim conditionMode As Defaults.ConnectionMode = Defaults.ConnectionMode.None2

              ' Unlike the statement branch, ExportOptions is not restored here, so later items
              ' and lines see the value set from this condition.
              Me.mContext.Markup = FormatCommand.ParseVersionKind(conditionText)
              FormatCommand.ExportOptions = Me.mContext.Markup

              Me.mDefaults.ParseState = Defaults.ConnectionMode.None2

              Dim conditionChars As Char() = conditionText.ToCharArray

              ' Repeats parse and render until the whole condition text is consumed; each pass
              ' relies on ParseLine moving conditionPosition forward, or on RenderLine moving it
              ' to the end when no items come back.
              Do While conditionPosition < conditionChars.Length
                Me.mDefaults.ParseLine(conditionChars, conditionPosition, conditionItems, False, Me.mContext.Markup)
                ' The nested call clears conditionItems after drawing them, so each ParseLine pass
                ' starts with an empty list.
                Call RenderLine(conditionChars, conditionPosition, conditionResult, conditionMode, False, conditionItems, Me.mContext.Markup, isVisible)
              Loop

              Me.mDefaults.ParseState = Defaults.ConnectionMode.None2

            Case Defaults.FontKey.IfEnd
              ' Both if-end and color-legend items are drawn in the comment-delimiter style for
              ' the current line kind.
              Me.mStyle = FindStyle(Defaults.FontKey.CommentDelimiter, lineKind)

              rendered = RenderText(item.Text, mStyle)

            Case Defaults.FontKey.ColorLegend
              Me.mStyle = FindStyle(Defaults.FontKey.CommentDelimiter, lineKind)
              rendered = RenderText(item.Text, mStyle)

            Case Defaults.FontKey.CaseStatement
              ' Option Compare Text makes these matches ignore case. Text equal to any listed
              ' string is drawn as a keyword, and anything else as an identifier.
              Select Case item.Text
                Case StringTable.ReadString(72946),
                  StringTable.ReadString(72963),
                  StringTable.ReadString(72982),
                  StringTable.ReadString(73001),
                  StringTable.ReadString(73008),
                  StringTable.ReadString(73019),
                  StringTable.ReadString(73030),
                  StringTable.ReadString(73047),
                  StringTable.ReadString(71107),
                  StringTable.ReadString(73068),
                  StringTable.ReadString(21727),
                  StringTable.ReadString(73079),
                  StringTable.ReadString(73090),
                  StringTable.ReadString(73103),
                  StringTable.ReadString(73114),
                  StringTable.ReadString(73129),
                  StringTable.ReadString(71120),
                  StringTable.ReadString(73146),
                  StringTable.ReadString(73159)

                  Me.mStyle = FindStyle(Defaults.FontKey.Keyword, lineKind)
                  rendered = RenderText(item.Text, mStyle)
                Case Else
                  Me.mStyle = FindStyle(Defaults.FontKey.Identifier, lineKind)
                  rendered = RenderText(item.Text, mStyle)
              End Select

            Case Else
              ' Any other item uses its own font key. A key with no rule in the table gets an
              ' empty rule and therefore the zero-valued font.
              Me.mStyle = FindStyle(item.Style, lineKind)
              rendered = RenderText(item.Text, mStyle)
          End Select

        Next

        ' Empties the caller's list, which nested calls and the if-condition loop rely on before
        ' the next parse.
        items.Clear()
      End If

    Catch ex As Exception
      ' Errors are logged and not rethrown, so the caller carries on with the next line, and
      ' position and items may be left as they were when the error occurred.
      FormatCommand.LogError(ex, methodName)

    End Try

  End Sub
#End Region

#Region "IDisposable Support"
#Region "Standard"
  ' IDisposable
  Protected Overridable Sub ReleaseResources(ByVal disposing As Boolean)
    ' The disposedValue guard makes a second call do nothing. The flag is also set when disposing
    ' is False, even though no managed state is freed in that case.
    If Not Me.disposedValue Then
      If disposing Then
        ' free other state (managed objects).
        If Not (Me.mBasicRenderer Is Nothing) Then
          Me.mBasicRenderer.Dispose()
          Me.mBasicRenderer = Nothing
        End If
        If Not (Me.mSourceRenderer Is Nothing) Then
          Me.mSourceRenderer.Dispose()
          Me.mSourceRenderer = Nothing
        End If
        If Not (Me.mDefaults Is Nothing) Then
          Me.mDefaults.Dispose()
          Me.mDefaults = Nothing
        End If
        ' A fresh context replaces the old one instead of being set to Nothing, so code that reads
        ' mContext after disposal does not hit a null reference.
        Me.mContext = New FormatCommand.ExportContext()

        ' After clearing, every FindStyle lookup returns an empty rule.
        Me.mStyles.Clear()

      End If
    End If
    Me.disposedValue = True
  End Sub


  ' IDisposable
  Friend Sub Dispose() Implements IDisposable.Dispose
    ' Frees the helper renderers and parse state now and tells the runtime that no finalizer call
    ' is needed.
    ReleaseResources(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region
#End Region


  ''' <summary>
  ''' A value type, so a rule returned by StyleDictionary.Find is a copy, and setting its properties
  ''' does not change the stored rule.
  ''' </summary>
  Friend Structure StyleRule
    Private mKey As Defaults.FontKey
    Private mHeaderFont As enFonts
    Private mBodyFont As enFonts
    Private mFooterFont As enFonts
    Private mNoteFont As enFonts

    ''' <summary>
    ''' Parameters run header, footer, body, note, so callers pass the footer font second and the
    ''' body font third.
    ''' </summary>
    Friend Sub New(ByVal key As Defaults.FontKey,
                   ByVal headerFont As enFonts,
                   ByVal footerFont As enFonts,
                   ByVal bodyFont As enFonts,
                   ByVal noteFont As enFonts)
      mKey = key
      mHeaderFont = headerFont
      mBodyFont = bodyFont
      mFooterFont = footerFont
      mNoteFont = noteFont
    End Sub

    Friend Property Key As Defaults.FontKey
      Get
        Return mKey
      End Get
      Set(ByVal value As Defaults.FontKey)
        mKey = value
      End Set
    End Property

    Friend Property HeaderFont As enFonts
      Get
        Return mHeaderFont
      End Get
      Set(ByVal value As enFonts)
        mHeaderFont = value
      End Set
    End Property

    Friend Property BodyFont As enFonts
      Get
        Return mBodyFont
      End Get
      Set(ByVal value As enFonts)
        mBodyFont = value
      End Set
    End Property

    Friend Property FooterFont As enFonts
      Get
        Return mFooterFont
      End Get
      Set(ByVal value As enFonts)
        mFooterFont = value
      End Set
    End Property

    Friend Property NoteFont As enFonts
      Get
        Return mNoteFont
      End Get
      Set(ByVal value As enFonts)
        mNoteFont = value
      End Set
    End Property
  End Structure


  Private Class StyleDictionary
    Inherits DictionaryBase

    ''' <summary>
    ''' A Hashtable-backed lookup returns Nothing for a missing key, and that case is mapped to a
    ''' default StyleRule whose fonts all hold the enum's zero value.
    ''' </summary>
    Friend Function Find(ByVal key As Defaults.FontKey) As StyleRule
      Dim value As Object = Dictionary(key)
      Dim emptyRule As StyleRule = Nothing
      Return If(value Is Nothing, emptyRule, CType(value, StyleRule))
    End Function

    Friend Sub AddRule(ByVal rule As StyleRule)
      ' Stored under the rule's own key; adding a second rule with the same key throws.
      Dictionary.Add(rule.Key, rule)
    End Sub
  End Class


End Class

End Namespace
