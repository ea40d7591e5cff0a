' Holds a character array and a cursor, and offers peeking, reading, matching and searching over
' it. Searches start at the cursor: IndexOfUnquoted does a plain scan in Any mode and otherwise
' hands off to IndexOfInMode, which tracks quote and comment state so that matches inside them are
' skipped. ReadUntil and SkipPast build on that search, while Read, Advance, SeekEnd and the
' Cursor setter move the cursor. Readers signal the end with Chr(0), an empty string or Nothing
' rather than by throwing.
Namespace App
Friend Class TextScanner
    Implements IDisposable
#Region "コンストラクタ"

    ''' <param name="TargetString">探索対象の文字列</param>
    Friend Sub New(TargetString As Char())
        ' The caller's array is stored as the same reference, so later changes to it are visible
        ' to the scanner; TextLength is cached here and must be refreshed whenever TextArray is
        ' replaced.
        TextArray = TargetString
        TextPointer = 0
        TextLength = TextArray.Length
    End Sub

    ''' <param name="TargetString">探索対象の文字列</param>
    Friend Sub New(TargetString As String)
        TextArray = TargetString.ToCharArray()
        TextPointer = 0
        TextLength = TextArray.Length
    End Sub

    ''' <param name="TargetString">探索対象の文字列</param>
    ''' <param name="Index">カーソル位置</param>
    Friend Sub New(TargetString As Char(), Index As Integer)
        TextArray = TargetString
        ' Index is taken as given with no range check; a value past the end makes Peek and Read
        ' return Chr(0) and IsAtEnd return True.
        TextPointer = Index
        TextLength = TextArray.Length
    End Sub
#End Region 'コンストラクタ

#Region "メソッド"
    ''' <summary>
    ''' テキストが指定された文字列で終わるかどうかを判定するメソッド
    ''' </summary>
    ''' <param name="Target">探索するキー文字列</param>
    ''' <returns>テキストがキー文字列で終わる場合はTrue</returns>
    Friend Function EndsWith(Target As String) As Boolean
        ' String.Equals compares ordinally and case-sensitively, unlike MatchesAt; a key longer
        ' than the text returns False before any substring is built.
        If (TextLength - Target.Length) >= 0 Then
            Return New String(TextArray, (TextLength - Target.Length), Target.Length).Equals(Target)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' テキストが指定された文字列群のいずれかで終わるかどうかを判定するメソッド（並列探索）
    ''' </summary>
    ''' <param name="Target">探索するキー文字列群</param>
    ''' <returns>テキストがいずれかのキー文字列で終わる場合はTrue</returns>
    Friend Function EndsWithAny(Target As String()) As Boolean
        Dim r As Boolean = False
        Dim str As String
        ' Empty text returns False without looking at the keys; otherwise keys are tried in order
        ' and the loop stops at the first hit.
        If TextLength > 0 Then
            For i As Integer = 0 To Target.Length - 1 Step 1
                str = Target(i)
                ' When the text's last character is a carriage return, each key gets a line feed
                ' appended before the length check and the comparison.
                If TextArray((TextLength - 1)) = ControlChars.Cr Then
                    str = str & ControlChars.Lf
                End If
                If (TextLength - str.Length) >= 0 Then
                    If New String(TextArray, (TextLength - str.Length), str.Length).Equals(str) Then
                        'てきとー
                        r = True
                        Exit For
                    ElseIf TextLength >= 2 Then
                        If TextArray((TextLength - 1)).Equals(str) And TextArray((TextLength - 2)).Equals(",") Then
                            'てきとー２
                            r = True
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        Return r
    End Function

    ''' <param name="Index">発見したい文字(Char)のインデックス</param>
    ''' <returns>指定したインデックスの文字(Char)</returns>
    ''' <summary>指定されたインデックスの文字(Char)を返す</summary>
    Friend Function PeekAt(Index As Integer) As Char
        Dim c As Char
        Try
            ' An index at or past the end yields Chr(0), the same end marker Read and Peek use;
            ' the cursor is never moved.
            If Index < TextLength Then
                c = TextArray(Index)
            Else
                c = Chr(0)
            End If
        Catch e As Exception ' 見つからない場合の処理
        End Try
        Return c
    End Function

    ''' <returns>現在のインデックスが指す文字(Char)を返す</returns>
    ''' <summary>現在のインデックスが指す文字(Char)を返し、インデックスをすすめる</summary>
    Friend Function Read() As Char
        ' Chr(0) marks the end, so text that itself contains Chr(0) cannot be told apart from
        ' running out; check IsAtEnd where that matters.
        If TextPointer < TextLength Then
            Read = TextArray(TextPointer)
            TextPointer = TextPointer + 1
        Else
            Read = Chr(0)
        End If
    End Function

    ''' <returns>現在のインデックスが指す所以降の文字(String)をすべて返す</returns>
    ''' <summary>現在のインデックスが指す所以降の文字(String)をすべて返す</summary>
    Friend Function ReadToEnd() As String
        Return New String(TextArray, TextPointer, (TextLength - TextPointer)) ' 残りすべての文字
    End Function

    ''' <param name="Max">取得したい数</param>
    ''' <returns>現在のインデックスが指す文字以降の文字(String)を指定した数だけ返す</returns>
    ''' <summary>現在のインデックスが指す文字以降の文字(String)を指定した数だけ返す</summary>
    Friend Function ReadChars(Max As Integer) As String
        ' Characters are returned only when cursor plus Max is strictly below TextLength: with
        ' length 10, cursor 6 and Max 4 the result is Nothing although four characters remain. The
        ' cursor does not move.
        If (TextPointer + Max) < TextLength Then ' すべてで足りる
            Return New String(TextArray, TextPointer, Max) ' すべての文字列を取得
        Else
            Return Nothing
        End If
    End Function

    ''' <param name="Start">開始インデックス</param>
    ''' <param name="Max">終了インデックス</param>
    ''' <returns>StartからMaxまでの文字列(String)を返す</returns>
    ''' <summary>StartからMaxまでの文字列(String)を返す</summary>
    Friend Function ReadRange(Start As Integer, Max As Integer) As String
        ' Max acts as an exclusive end: Start 2, Max 5 returns the three characters at 2, 3 and 4.
        ' Because Max must be below TextLength, the last character can never be included.
        If Start <= Max AndAlso Max < TextLength Then ' すべてで足りる
            Return New String(TextArray, Start, (Max - Start)) ' すべての文字列を取得
        Else
            Return Nothing
        End If
    End Function

    ''' <param name="Target">発見したいキーワード(String)</param>
    ''' <returns>現在の位置からキーワードの手前までの文字列、見つからなかった場合は空文字列</returns>
    ''' <summary>指定された文字列(String)が出現する場所までの文字列を返す</summary>
    Friend Function ReadUntil(Target As String) As String
        ' A miss returns an empty string, which looks the same as a match right at the cursor;
        ' neither case moves the cursor.
        Dim Index As Integer = IndexOfUnquoted(Target)
        If Index = -1 Then
            Return String.Empty
        Else
            Return New String(TextArray, TextPointer, (Index - TextPointer))
        End If
    End Function

    ''' <param name="Target">発見したいキーワード(String)</param>
    ''' <returns>見つかった場所のインデックス、見つからなかった場合は-1</returns>
    ''' <summary>指定された文字列(String)が最初に出現する場所を返す</summary>
    Friend Function IndexOfUnquoted(Target As String) As Integer
        ' Any mode skips quote and comment tracking entirely; every other mode goes through
        ' IndexOfInMode with the current mode.
        If CurrentMode = ScanMode.Any Then
            Dim TargetLength As Integer = Target.Length ' Targetの文字列長
            Dim EndPoint As Integer = Me.TextLength ' 終端時の値を保存
            Dim Found As Boolean
            For p As Integer = Me.TextPointer To (EndPoint - 1)
                Found = False
                For i As Integer = 0 To TargetLength - 1
                    If Me.MatchesAt(Target, p + i) Then
                        Found = True
                        Exit For
                    End If
                Next
                If Found Then Return p
            Next
            Return -1
        Else
            Return IndexOfInMode(Target, CurrentMode)
        End If
    End Function

    ''' <param name="Target">発見したいキーワード(String)</param>
    ''' <param name="findMode">探索モード</param>
    ''' <returns>見つかった場所のインデックス、見つからなかった場合は-1</returns>
    ''' <summary>クオートやコメントの中を除いて、指定された文字列(String)が最初に出現する場所を返す</summary>
    Friend Function IndexOfInMode(Target As String, findMode As ScanMode) As Integer
        Dim EndPoint As Integer = Me.TextLength ' 終端時の値を保存
        Dim inComment As Boolean = False ' コメント中かどうか
        Dim ComentMode As String = "" ' コメントでどのようになったか
        Dim ArrayLength As Integer = Me.TextArray.Length
        Dim inQuote As Boolean = False ' クオート中かどうか
        Dim quoteChar As Char = Chr(0) ' クオートの文字
        Dim c As Char ' 現在の処理相手（文字）
        ' The mode passed in is stored in the field, so it stays the scanner's mode for later
        ' IndexOfUnquoted, ReadUntil and SkipPast calls.
        Me.CurrentMode = findMode
        ' Quote and comment state start cleared at the cursor, so a cursor placed inside a string
        ' sees its closing quote as an opening one.
        For p As Integer = Me.TextPointer To (EndPoint - 1)
            c = Me.TextArray(p)
            Select Case c
                Case ControlChars.Cr, ChrW(15)
                    If inComment Then ' コメント中なら、
                        Select Case Me.CurrentMode ' モードに応じて、
                            Case ScanMode.BlockComment
                                If ComentMode = ", """ Then inComment = False ' コメントを解除する。
                            Case ScanMode.SingleQuoted
                                If ComentMode = ", """ Then inComment = False ' コメントを解除する。
                            Case ScanMode.Code
                                If ComentMode = """" Then inComment = False ' コメントを解除する。
                        End Select
                    End If
                Case "/"c
                    If Not inComment Then
                        If p + 1 < ArrayLength AndAlso Me.TextArray(p + 1) = "*"c Then
                            Select Case Me.CurrentMode ' モードに応じて、
                                Case ScanMode.BlockComment
                                    inComment = True ' コメント中とする
                                Case ScanMode.SingleQuoted
                                    inComment = True ' コメント中とする
                                Case ScanMode.Code
                                    inComment = True ' コメント中とする
                            End Select
                            ComentMode = Chr(34)
                        ElseIf p + 1 < ArrayLength AndAlso Me.TextArray(p + 1) = "/"c Then
                            Select Case Me.CurrentMode ' モードに応じて、
                                Case ScanMode.BlockComment
                                    inComment = True ' コメント中とする
                                Case ScanMode.SingleQuoted
                                    inComment = True ' コメント中とする
                            End Select
                            ComentMode = ", """
                        End If
                    End If
                Case "*"c
                    If p + 1 < ArrayLength AndAlso Me.TextArray(p + 1) = "/"c Then
                        ComentMode = "" ' コメントモードをクリアする
                        Select Case Me.CurrentMode ' モードに応じて、
                            Case ScanMode.BlockComment
                                inComment = False ' コメントを解除する。
                            Case ScanMode.SingleQuoted
                                inComment = False ' コメントを解除する。
                            Case ScanMode.Code
                                inComment = False ' コメントを解除する。
                        End Select
                    End If
                Case Chr(34) ' ダブルクオートの判定
                    If Not inComment Then
                        ' Once a quote is open, only the same quote character closes it, so an
                        ' apostrophe inside "..." is not treated as a quote. While inComment is set,
                        ' quote characters are ignored.
                        If inQuote Then
                            If c = quoteChar Then inQuote = Not inQuote
                        Else
                            inQuote = Not inQuote
                            quoteChar = c
                        End If
                    End If
                Case "'"c
                    If inComment Then
                        inComment = False
                    Else
                        If Me.CurrentMode = ScanMode.Code Then
                            ComentMode = CStr(c)
                            inComment = True
                        Else
                            If inQuote Then
                                If c = quoteChar Then inQuote = Not inQuote
                            Else
                                inQuote = Not inQuote
                                quoteChar = c
                            End If
                        End If
                    End If
            End Select
            ' クオート・コメント中は比較しない
            If inQuote Or inComment Then Continue For
            ' The check runs after the state update for the same character, so an opening quote is
            ' skipped but a closing quote is itself compared, ignoring case. In Code mode, text a
            ' "x" x with target x returns 6, not 3, because position 3 lies inside the quotes.
            If Me.MatchesAt(Target, p) Then Return p
        Next
        Return -1
    End Function

    ''' <param name="Offset">移動値(Integer)</param>
    ''' <returns>処理されたPointer、0以下/MaxLength以上へ移動する場合は0/MaxLengthになる</returns>
    ''' <summary>現在の位置を引数で指定された数だけ移動する。</summary>
    Friend Function Advance(Offset As Integer) As Integer
        ' The result is clamped to 0..TextLength: cursor 3 with Offset -5 lands on 0, and cursor 8
        ' with Offset 5 on text of length 10 lands on 10.
        If Offset < 0 Then 'マイナスの場合は前に移動する
            If (TextPointer + Offset) > 0 Then
                TextPointer = TextPointer + Offset
            Else
                TextPointer = 0
            End If
        Else 'それ以外は後方へ移動する場合。
            If (TextPointer + Offset) <= TextLength Then
                TextPointer = TextPointer + Offset
            Else
                TextPointer = TextLength
            End If
        End If
        Return TextPointer
    End Function

    ''' <param name="Target">発見したいキーワード(String)</param>
    ''' <returns>移動後のインデックス、見つからなかった場合は-1</returns>
    ''' <summary>指定された文字列(String)が発見できるまで、インデックスをすすめる</summary>
    Friend Function SkipPast(Target As String) As Integer
        ' On success the cursor lands just after the match, e.g. a three-character key found at 4
        ' leaves the cursor at 7; on a miss the cursor stays where it was.
        Dim Index As Integer = IndexOfUnquoted(Target)
        If Index = -1 Then
            Return -1
        Else
            TextPointer = Index + Target.Length
            Return TextPointer
        End If
    End Function

    Friend Function SeekEnd() As Integer
        TextPointer = TextLength
        Return TextPointer
    End Function

    ''' <returns>現在のインデックスが指す文字(Char)</returns>
    ''' <summary>インデックスをすすめずに、現在のインデックスが指す文字(Char)を返す</summary>
    Friend Function Peek() As Char
        If TextPointer < TextLength Then
            Return TextArray(TextPointer)
        Else
            Return Chr(0)
        End If
    End Function

    ''' <param name="Target">比較するキーワード(String)</param>
    ''' <returns>現在の位置にキーワードがある場合はTrue（大文字小文字を区別しない）</returns>
    Friend Function MatchesAhead(Target As String) As Boolean
        ' Compares Target.Length characters at the cursor, ignoring case under the current
        ' culture; a key that would run past the end returns False without building a substring.
        If TextPointer + Target.Length <= TextLength Then
            Return New String(TextArray, TextPointer, Target.Length).StartsWith(Target, StringComparison.CurrentCultureIgnoreCase)
        Else
            Return False
        End If
    End Function

    ''' <param name="Target">比較するキーワード(String)</param>
    ''' <param name="Index">比較する位置</param>
    ''' <returns>指定した位置にキーワードがある場合はTrue（大文字小文字を区別しない）</returns>
    Friend Function MatchesAt(Target As String, Index As Integer) As Boolean
        If Index + Target.Length <= TextLength Then
            Return New String(TextArray, Index, Target.Length).StartsWith(Target, StringComparison.CurrentCultureIgnoreCase)
        Else
            Return False
        End If
    End Function

    Public Overrides Function ToString() As String
        If TextPointer < TextLength Then
            Return New String(TextArray, TextPointer, (TextLength - TextPointer))
        Else
            Return String.Empty
        End If
    End Function
#End Region 'End:メソッド

#Region "プロパティ"
    Friend WriteOnly Property Cursor() As Integer
        Set(Value As Integer)
            ' No clamping is done here, unlike Advance; the value is used as-is by every reader.
            TextPointer = Value
        End Set
    End Property

    Friend WriteOnly Property Text() As String
        Set(value As String)
            ' Replacing the text also resets the cursor to 0 and recomputes the cached length; the
            ' mode is kept.
            Me.TextArray = value.ToCharArray
            Me.TextPointer = 0
            Me.TextLength = Me.TextArray.Length
        End Set
    End Property

    Friend ReadOnly Property Buffer() As Char()
        Get
            ' Returns the live array, so writes through it change what the scanner reads.
            Return Me.TextArray
        End Get
    End Property

    Friend ReadOnly Property Position() As Integer
        Get
            Return Me.TextPointer
        End Get
    End Property

    Friend ReadOnly Property IsAtEnd As Boolean
        Get
            Return TextPointer >= TextLength
        End Get
    End Property

    ''' <summary>
    ''' Setting Any makes IndexOfUnquoted use the plain scan; any other value routes searches
    ''' through the quote and comment tracking.
    ''' </summary>
    Friend WriteOnly Property Mode As ScanMode
        Set(value As ScanMode)
            Me.CurrentMode = value
        End Set
    End Property

#End Region

#Region "プロパティからフィールドへの変換"
    ''' <summary>
    ''' TextPointer is the cursor, normally 0 to TextLength; TextLength caches TextArray.Length and
    ''' is set by the constructors and the Text setter. CurrentMode starts as Code because the field
    ''' defaults to 0.
    ''' </summary>
    Private TextArray As Char()
    Private TextPointer As Integer
    Private TextLength As Integer
    Private CurrentMode As ScanMode
#End Region

#Region "モードの列挙"
    ''' <summary>
    ''' In IndexOfInMode only Code, SingleQuoted and BlockComment enable comment tracking; every
    ''' other mode except Any tracks quotes only, with the apostrophe counted as a quote.
    ''' </summary>
    Friend Enum ScanMode
        Code = 0
        SingleQuoted = 1
        Escaped = 2
        DoubleQuoted = 3
        Verbatim = 4
        LineComment = 5
        BlockComment = 6
        Preprocessor = 7
        Any = 8
    End Enum
#End Region

#Region "IDisposable"
    Friend Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private disposedValue As Boolean = False
    ''' <summary>
    ''' The class holds no disposable members, so the only effect is setting disposedValue, and a
    ''' second call does nothing more.
    ''' </summary>
    Protected Overridable Sub ReleaseResources(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
#End Region

End Class
End Namespace
