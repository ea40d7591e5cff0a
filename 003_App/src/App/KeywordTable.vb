' Maps lowercased keywords to formatting entries read from XML files beside the assembly, with one
' table for each kind of markup. Find picks the table for a markup kind, fills it through
' LoadKeywords the first time it is empty, and on a hit stores the entry as the current one. The
' read-only properties all read that current entry, so a caller must get True from Find before
' reading them. Rows that fail to parse are skipped one by one. Dispose clears and drops every
' table, after which Find can no longer be used.
Namespace App

    Friend Class KeywordTable
        Implements IDisposable
        '------------------------------------------------------------------------------------------------
        '[ CONSTANTES ]-- /// 
        Private Const KeywordsSection As String = "Keywords"
        '------------------------------------------------------------------------------------------------
        '[ VARIÁVEIS ]-- /// 
        Private _reportsTable As Hashtable
        Private _viewsTable As Hashtable
        Private _schedulesTable As Hashtable
        Private _openingTable As Hashtable
        Private _sequencesTable As Hashtable

        ''' <summary>
        ''' Set only by a successful Find, so the properties throw a NullReferenceException until
        ''' the first hit. A later miss leaves it pointing at the previous hit.
        ''' </summary>
        Private _current As KeywordEntry = Nothing
        Private _disposed As Boolean

        '------------------------------------------------------------------------------------------------
        '[ CONSTRUTOR ]-- /// 
        Friend Sub New()
            ' Each table starts empty, and Find takes an empty table as "not loaded yet".
            _viewsTable = New Hashtable
            _schedulesTable = New Hashtable
            _reportsTable = New Hashtable
            _openingTable = New Hashtable
            _sequencesTable = New Hashtable
        End Sub

        '------------------------------------------------------------------------------------------------
        '[ PROPRIEDADES ]-- /// 
        Friend ReadOnly Property IsTitle() As Boolean
            Get
                Return _current.IsTitle
            End Get
        End Property

        Friend ReadOnly Property IsDate() As Boolean
            Get
                Return _current.IsDate
            End Get
        End Property

        Friend ReadOnly Property IsTime() As Boolean
            Get
                Return _current.IsTime
            End Get
        End Property

        Friend ReadOnly Property IsPage() As Boolean
            Get
                Return _current.IsPage
            End Get
        End Property

        ''' <summary>
        ''' Widens the entry's Integer value to Long.
        ''' </summary>
        Friend ReadOnly Property StartValue() As Long
            Get
                Return _current.StartValue
            End Get
        End Property

        Friend ReadOnly Property EndValue() As Long
            Get
                Return _current.EndValue
            End Get
        End Property

        ''' <summary>
        ''' Writes a header line, then one line per entry numbered from 1 with its key and value,
        ''' then a blank line. The order is whatever order the Hashtable enumerates in.
        ''' </summary>
        Friend Sub DumpHashtable(ByVal table As Hashtable)
            Dim de As IDictionaryEnumerator
            Dim c As Integer
            de = table.GetEnumerator()
            c = 0
            Console.WriteLine(StringTable.ReadString(19974))
            While de.MoveNext()
                c = c + 1
                Console.WriteLine(StringTable.ReadString(20019), c, de.Key, de.Value)
            End While
            Console.WriteLine()
            Return
        End Sub

        Friend ReadOnly Property IsPercentPage() As Boolean
            Get
                Return _current.IsPercentPage
            End Get
        End Property

        '------------------------------------------------------------------------------------------------
        '[ PROCEDIMENTOS E FUNÇÕES ]-- /// 
        Friend Function Find(ByVal keyword As String, ByVal kind As Defaults.MarkupKind) As Boolean
            ' A kind with no table of its own holds no keyword.
            Dim result As Boolean = False
            ' Trim turns Nothing into an empty string, so a null keyword is just a miss. Only
            ' trimming and lowercasing happen here, so callers must pass keys in the cleaned form
            ' LoadKeywords stores.
            Dim key As String = Trim(keyword).ToLower
            Select Case kind
                Case Defaults.MarkupKind.Reports
                    ' The table is loaded lazily on first use. If the file is missing or yields no
                    ' valid rows, the table stays empty, so every later call tries the load again
                    ' and shows its message again.
                    If _reportsTable.Count = 0 Then
                        LoadKeywords(kind)
                    End If
                    If _reportsTable.ContainsKey(key) Then
                        _current = _reportsTable(key)
                        result = True
                    Else
                        result = False
                    End If
                Case Defaults.MarkupKind.Sequences
                    If _sequencesTable.Count = 0 Then
                        LoadKeywords(kind)
                    End If
                    If _sequencesTable.ContainsKey(key) Then
                        _current = _sequencesTable(key)
                        result = True
                    Else
                        result = False
                    End If
                Case Defaults.MarkupKind.Views
                    If _viewsTable.Count = 0 Then
                        LoadKeywords(kind)
                    End If
                    If _viewsTable.ContainsKey(key) Then
                        _current = _viewsTable(key)
                        result = True
                    Else
                        result = False
                    End If
                Case Defaults.MarkupKind.Schedules
                    If _schedulesTable.Count = 0 Then
                        LoadKeywords(kind)
                    End If
                    If _schedulesTable.ContainsKey(key) Then
                        _current = CType(_schedulesTable(key), KeywordEntry)
                        result = True
                    Else
                        result = False
                    End If
                ' These three kinds share one table, which is always loaded under Opening, because
                ' LoadKeywords has no file name for Operator or Code. Any kind not listed returns
                ' False and leaves the current entry unchanged.
                Case Defaults.MarkupKind.Opening, Defaults.MarkupKind.Operator, Defaults.MarkupKind.Code
                    ' The Basic parser and renderer ask with Operator and Code: their language's table.
                    If _openingTable.Count = 0 Then
                        LoadKeywords(Defaults.MarkupKind.Opening)
                    End If
                    If _openingTable.ContainsKey(key) Then
                        _current = _openingTable(key)
                        result = True
                    Else
                        result = False
                    End If
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Builds the file name from the assembly directory and the kind, then adds one entry per
        ''' valid row to that kind's table. It returns True once the file has been read, even if
        ''' every row was skipped. Calling it again on a filled table re-adds the same keys; those
        ''' Adds throw and the rows are skipped, so the existing entries stay.
        ''' </summary>
        Friend Function LoadKeywords(ByVal kind As Defaults.MarkupKind) As Boolean
            Dim _msgLog As String = ""
            Dim _xmlDoc As New Xml.XmlDocument
            Try
                FormatCommand.Logger.BeginAction(StringTable.ReadString(20050), StringTable.ReadString(20067), "")
                Dim rowNode As Xml.XmlNode
                Dim rowNodes As Xml.XmlNodeList

                Dim startText As String
                Dim endText As String
                Dim flagsText As String
                Dim titleFlag As String
                Dim endPart As String
                Dim startPart As String

                ' For a kind with no case below, the name stays the bare directory. File.Exists is
                ' False for a directory, so that path ends at the missing-file message.
                Dim _xmlFName As String = FormatCommand.GetAssemblyDirectory
                Select Case kind
                    Case Defaults.MarkupKind.Reports
                        _xmlFName = _xmlFName & StringTable.ReadString(20108)
                    Case Defaults.MarkupKind.Views
                        _xmlFName = _xmlFName & StringTable.ReadString(20159)
                    Case Defaults.MarkupKind.Schedules
                        _xmlFName = _xmlFName & StringTable.ReadString(20212)
                    Case Defaults.MarkupKind.Opening
                        _xmlFName = _xmlFName & StringTable.ReadString(20265)
                    Case Defaults.MarkupKind.Sequences
                        _xmlFName = _xmlFName & StringTable.ReadString(20320)
                End Select

                If System.IO.File.Exists(_xmlFName) = True Then
                    ' load xml document from disk
                    _xmlDoc.Load(_xmlFName)

                    rowNodes = _xmlDoc.SelectNodes(StringTable.ReadString(20367))
                    For Each rowNode In rowNodes
                        Try
                            Dim entry As New KeywordEntry
                            ' A missing attribute makes Attributes(...) return Nothing, which
                            ' throws here. The inner Catch then skips just this row.
                            Dim _cleanedKey As String = rowNode.Attributes(StringTable.ReadString(20386)).Value.ToLower
                            _cleanedKey = _cleanedKey.Replace(StringTable.ReadString(10785), "").Trim
                            startText = Trim(rowNode.Attributes(StringTable.ReadString(20395)).Value)
                            flagsText = Trim(rowNode.Attributes(StringTable.ReadString(20408)).Value)
                            endText = Trim(rowNode.Attributes(StringTable.ReadString(20423)).Value)

                            ' The start attribute must hold exactly two comma-separated numeric
                            ' parts, first the start value and then the end value. For example,
                            ' "3, 10" gives StartValue 3 and EndValue 10. Any other shape skips
                            ' the row, stopping in the debugger first if one is attached.
                            Dim startParts() As String = startText.Split(",")
                            If startParts.Length <> 2 Then
                                If Debugger.IsAttached Then Debugger.Break()
                            Else
                                startPart = Trim(startParts(0))
                                endPart = Trim(startParts(1))
                                If FormatCommand.IsNumeric(startPart) = False Then
                                    If Debugger.IsAttached Then Debugger.Break()
                                ElseIf FormatCommand.IsNumeric(endPart) = False Then
                                    If Debugger.IsAttached Then Debugger.Break()
                                Else
                                    With entry
                                        .Key = _cleanedKey
                                        ' The numeric text is converted implicitly into the
                                        ' Integer fields.
                                        .StartValue = startPart
                                        .EndValue = endPart
                                        .IsPage = (InStr(_cleanedKey, StringTable.ReadString(465)) > 0)
                                    End With

                                    ' The flags attribute must hold exactly three numeric parts,
                                    ' in the order title, date, time. Otherwise the row is
                                    ' skipped, even though the entry is already half filled.
                                    Dim flagParts() As String = flagsText.Split(",")
                                    If flagParts.Length <> 3 Then
                                        If Debugger.IsAttached Then Debugger.Break()
                                    Else
                                        Dim timeFlag As String
                                        Dim dateFlag As String
                                        titleFlag = Trim(flagParts(0))
                                        dateFlag = Trim(flagParts(1))
                                        timeFlag = Trim(flagParts(2))
                                        If FormatCommand.IsNumeric(titleFlag) = False Then
                                            If Debugger.IsAttached Then Debugger.Break()
                                        ElseIf FormatCommand.IsNumeric(dateFlag) = False Then
                                            If Debugger.IsAttached Then Debugger.Break()
                                        ElseIf FormatCommand.IsNumeric(timeFlag) = False Then
                                            If Debugger.IsAttached Then Debugger.Break()
                                        Else
                                            ' Repeats the assignments above so the entry is
                                            ' complete in one place before the flags are added.
                                            With entry
                                                .Key = _cleanedKey
                                                .StartValue = startPart
                                                .EndValue = endPart
                                                .IsPage = (InStr(_cleanedKey, StringTable.ReadString(465)) > 0)

                                                ' Each flag is True only when its text equals the
                                                ' same string-table value exactly. IsPercentPage
                                                ' applies that test to the trimmed end attribute.
                                                .IsTitle = (titleFlag = StringTable.ReadString(15875))
                                                .IsDate = (dateFlag = StringTable.ReadString(15875))
                                                .IsTime = (timeFlag = StringTable.ReadString(15875))
                                                .IsPercentPage = (endText = StringTable.ReadString(15875))
                                            End With

                                            Select Case kind
                                                Case Defaults.MarkupKind.Reports
                                                    ' Hashtable.Add throws on a key that is already
                                                    ' present. The inner Catch swallows it, so the first
                                                    ' row with a given cleaned key wins.
                                                    _reportsTable.Add(_cleanedKey, entry)
                                                Case Defaults.MarkupKind.Views
                                                    _viewsTable.Add(_cleanedKey, entry)
                                                Case Defaults.MarkupKind.Schedules
                                                    _schedulesTable.Add(_cleanedKey, entry)
                                                Case Defaults.MarkupKind.Opening
                                                    _openingTable.Add(_cleanedKey, entry)
                                                Case Defaults.MarkupKind.Sequences
                                                    _sequencesTable.Add(_cleanedKey, entry)
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            If Debugger.IsAttached Then Debugger.Break()
                        End Try
                    Next
                    ' Reached after the loop, however many rows were actually added.
                    Return True
                Else
                    '--- ficheiro não existe 
                    FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(20468)), _xmlFName), "", MsgBoxStyle.Critical)
                    Return False
                End If
            Catch ex As SystemException
                FormatCommand.LogError(ex, _msgLog)
                Return False
            End Try
        End Function

        '------------------------------------------------------------------------------------------------
        '[ DISPOSE DOS OBJETOS ]-- /// 
#Region " IDisposable Support "
        ''' <summary>
        ''' Dispose(False) changes nothing except the flag. Repeated calls are harmless because the
        ''' clearing happens only the first time.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then
                    _viewsTable.Clear()
                    _schedulesTable.Clear()
                    _reportsTable.Clear()
                    _openingTable.Clear()
                    _sequencesTable.Clear()

                    ' Once these are Nothing, Find and DumpHashtable on this instance would throw
                    ' a NullReferenceException.
                    _sequencesTable = Nothing
                    _viewsTable = Nothing
                    _schedulesTable = Nothing
                    _reportsTable = Nothing
                    _openingTable = Nothing
                End If
            End If
            Me._disposed = True
        End Sub

        'This code added by Visual Basic to correctly implement the disposable pattern.
        Friend Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Stops any finalizer from running again once the tables are released.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Holds the parsed fields of one keyword row. Find stores one of these as the current entry,
    ''' and the table's properties read from it.
    ''' </summary>
    Friend Class KeywordEntry
        ''' <summary>
        ''' The cleaned key: lowercased, trimmed and with one string-table substring removed. It
        ''' matches the key the entry is stored under.
        ''' </summary>
        Friend Key As String
        Friend StartValue As Integer
        Friend EndValue As Integer
        ''' <summary>
        ''' True when the cleaned key contains a particular string-table substring; the flags play
        ''' no part in it.
        ''' </summary>
        Friend IsPage As Boolean
        Friend IsTitle As Boolean
        Friend IsDate As Boolean
        Friend IsTime As Boolean
        ''' <summary>
        ''' Comes from the end attribute, not from the flags triple.
        ''' </summary>
        Friend IsPercentPage As Boolean
    End Class

End Namespace
