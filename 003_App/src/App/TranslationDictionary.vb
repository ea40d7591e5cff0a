' Holds translated UI strings as Entry records keyed by table name plus member, with a Text,
' Caption, Tooltip and Hint variant for each. LoadFromDatabase fills it from an OLE DB file in the
' application folder: three shared queries first, then one table named after the form, each row
' going through AddEntriesFromTable. Translate picks an Entry field by language code, and
' TranslateControls walks a form's control tree, setting leaf captions through GetQualifiedText.
' LanguageCode must be set before lookups, and the shared FormatCommand.CancelRequested flag stops
' loading and translation once a read fails.
Option Compare Text

Namespace App
''' <summary>
''' Entries live in DictionaryBase's inner Hashtable as boxed Entry values, so key matching there
''' ignores Option Compare Text and depends on exact, trimmed keys.
''' </summary>
Friend Class TranslationDictionary
    Inherits System.Collections.DictionaryBase
    ''' <summary>
    ''' Read once in the constructor and passed to every Logger.BeginAction call.
    ''' </summary>
    Private m_AppName As String
    ''' <summary>
    ''' Shared by Translate's miss branch and LoadFromDatabase; each of them replaces it with a new
    ''' connection and closes it in its Finally.
    ''' </summary>
    Private AccessDbConn As OleDb.OleDbConnection
    ''' <summary>
    ''' Set by any successful shared query so the three shared queries run once; only Reset clears
    ''' it.
    ''' </summary>
    Private AccessDbDSLoaded As Boolean
    ''' <summary>
    ''' Passed as Language by FormatMessage, GetQualifiedText and both one-argument Translate
    ''' overloads.
    ''' </summary>
    Private _languageCode As String
    Public Sub New()
        m_AppName = StringTable.ReadString(22584)
    End Sub
    ''' <summary>
    ''' Caption, Tooltip and Hint fall back to Text when their column is null at load time.
    ''' </summary>
    Friend Structure Entry
        Friend Key As String
        Friend Text As String
        Friend Caption As String
        Friend Tooltip As String
        Friend Hint As String
    End Structure
    ''' <summary>
    ''' The key is not trimmed here, so callers trim it first; True only when that exact key is
    ''' stored.
    ''' </summary>
    Friend Function ContainsKey(ByVal Key As String) As Boolean
        If Me.Dictionary.Contains(Key) Then
            Return Me.Dictionary.Contains(Key)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Builds the message key from a prefix plus the integer value of code, so a code of 12 looks
    ''' up prefix &amp; "12", then fills each argument into two placeholder forms.
    ''' </summary>
    Friend Function FormatMessage(ByVal code As FormatCommand.ErrorCode2, ByVal ParamArray args As Object()) As String
        Dim ParamArrayString As String
        Dim I As Integer
        Dim TargetString As String = Translate(StringTable.ReadString(20477) & CStr(CInt(code)), _languageCode)
        Dim J As Integer = 0
        ' With no arguments UBound is -1 and the loop is skipped, leaving the text with only the
        ' final replacement.
        For I = J To UBound(args)
            If FormatCommand.IsNumeric(args(I)) Then
                ParamArrayString = Format(args(I), StringTable.ReadString(20494))
            Else
                ParamArrayString = CStr(args(I))
            End If
            ' Addition binds before &, so argument index 0 fills the placeholder ending in 1 here
            ' (one-based) and the wrapped placeholder holding 0 on the next line (zero-based);
            ' CompareMethod.Text makes both matches ignore case.
            TargetString = Replace(TargetString, StringTable.ReadString(17514) & I + 1, ParamArrayString, , , CompareMethod.Text)
            TargetString = Replace(TargetString, StringTable.ReadString(413) & I & StringTable.ReadString(416), ParamArrayString, , , CompareMethod.Text)
        Next
        ' Runs after all substitutions, so it also rewrites matching text that came from the
        ' arguments.
        TargetString = Replace(TargetString, StringTable.ReadString(20515), StringTable.ReadString(3822), , , CompareMethod.Text)
        FormatMessage = TargetString.Trim
    End Function

    ''' <summary>
    ''' Only the whole prefixed key is trimmed later, so Key " Save" keeps its inner space after the
    ''' prefix, while Translate2 trims it away.
    ''' </summary>
    Friend Function Translate(ByVal Key As String) As String
        Translate = Translate(StringTable.ReadString(20524) & Key, _languageCode)
    End Function
    ''' <summary>
    ''' Builds the same form-name, separator, member shape that AddEntriesFromTable stores, so a
    ''' table named after the form supplies its controls' text.
    ''' </summary>
    Friend Function GetQualifiedText(ByVal FormName As String, ByVal Key As String) As String
        Return Translate(FormName & StringTable.ReadString(1239) & Key.Trim, _languageCode)
    End Function

    Friend Function Translate2(ByVal Key As String) As String
        Return Translate(StringTable.ReadString(20524) & Key.Trim, _languageCode)
    End Function
    ''' <summary>
    ''' A hit returns the Entry field chosen by Language; a miss runs a database command built from
    ''' the key's dot-separated parts and returns a fixed string; any other exception leaves Result
    ''' at "".
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Friend Function Translate(ByVal Key As String, ByVal Language As String) As String
        Dim Result = ""
        Dim Source As Entry
        Dim CmdText As String = ""
        Dim dbCmd As OleDb.OleDbCommand
        Dim databasePath As String
        Dim KeyArray() As String
        Try

            FormatCommand.Logger.BeginAction(m_AppName, StringTable.ReadString(20539), "")
            ' _languageCode must be set before a lookup that finds an entry. Otherwise Language.IndexOf
            ' throws, the outer Catch logs it and "" is returned.
            If Me.ContainsKey(Key.Trim) Then
                FormatCommand.Logger.AppendLog(StringTable.ReadString(20560))
                ' Entry is a structure, so Source is a copy and changing it would not change the
                ' stored entry.
                Source = CType(Dictionary(Key.Trim), Entry)
                ' The test is > 0, so the code is cut to its first two characters only when the
                ' separator appears after the first character.
                If Language.IndexOf(StringTable.ReadString(20587)) > 0 Then
                    Language = Language.Substring(0, 2)
                End If
                ' Select Case compares under Option Compare Text, so the codes match in any case;
                ' unknown codes get Text.
                Select Case Language
                    Case StringTable.ReadString(20590)
                        Result = Source.Caption
                    Case StringTable.ReadString(20595)
                        Result = Source.Text
                    Case StringTable.ReadString(20600)
                        Result = Source.Tooltip
                    Case StringTable.ReadString(18038)
                        Result = Source.Hint
                    Case Else
                        Result = Source.Text
                End Select
                FormatCommand.Logger.AppendLog(StringTable.ReadString(20605))
                ' Null columns were already defaulted to Text at load, so this handles fields that
                ' were loaded as empty strings.
                If Result.Equals("") Then
                    Result = Source.Text
                End If
            Else
                dbCmd = New OleDb.OleDbCommand
                FormatCommand.Logger.AppendLog(StringTable.ReadString(20656))
                ' Same path and connection-string pieces that LoadFromDatabase uses.
                databasePath = IO.Path.Combine(My.Application.Info.DirectoryPath, StringTable.ReadString(20695))
                AccessDbConn = New OleDb.OleDbConnection(StringTable.ReadString(20744) & databasePath & StringTable.ReadString(20835))
                Try
                    AccessDbConn.Open()

                    ' A key with no "." makes KeyArray(1) throw. That lands in the inner Catch,
                    ' which shows a message box and sets CancelRequested, and that flag stops later
                    ' loads.
                    KeyArray = Key.Split("."c)
                    ' Only the first two parts are used; a second part equal to the marker that
                    ' LoadFromDatabase probes with skips the command.
                    If KeyArray(1) <> StringTable.ReadString(20918) Then
                        dbCmd.Connection = AccessDbConn
                        With dbCmd
                            ' The command text is concatenated from the trimmed key parts, and
                            ' ExecuteNonQuery's row count is not used.
                            .CommandText = StringTable.ReadString(20935) & KeyArray(0).Trim & StringTable.ReadString(20962) & KeyArray(1).Trim & StringTable.ReadString(21059)
                        End With
                        dbCmd.ExecuteNonQuery()
                        AccessDbConn.Close()
                    End If
                Catch Excp As Exception
                    MsgBox(StringTable.ReadString(21102) & Excp.Message, vbMsgBoxSetForeground + vbCritical)
                    Result = StringTable.ReadString(21288)
                    FormatCommand.CancelRequested = True
                Finally
                    ' Runs even after the Close inside the Try; closing an already-closed
                    ' OleDbConnection has no effect.
                    AccessDbConn.Close()
                End Try
                ' Runs after the inner Try in all cases, so it replaces the value set in the Catch
                ' and every miss reaching here returns this string.
                Result = StringTable.ReadString(465)
            End If
            FormatCommand.Logger.AppendLog(StringTable.ReadString(21303))
        Catch Excp As Exception
            FormatCommand.LogError(Excp, CmdText)
        End Try
        Return Result
    End Function

    Friend Function GetKeys() As ICollection
        Return Dictionary.Keys
    End Function

    ''' <summary>
    ''' Containers get no lookup and keep their Text. Controls with an empty Name are
    ''' skipped together with their children.
    ''' </summary>
    Friend Function TranslateControls(ByVal MasterSourceName As String, ByVal Owner As System.Windows.Forms.Control, Optional ByVal skipDatabaseLoad As Boolean = False) As Boolean
        Dim Member As String = ""
        Dim Value As String = ""
        ' Stays True unless CancelRequested is found set; exceptions are logged without changing
        ' it.
        TranslateControls = True
        Dim SubCntrlName = ""
        Try
            FormatCommand.Logger.BeginAction(m_AppName, StringTable.ReadString(21340), "")
            ' Recursive calls pass True, so the database is read only once, for the top-level
            ' owner.
            If Not skipDatabaseLoad Then
                Me.LoadFromDatabase(MasterSourceName)
            End If
            ' Checked after loading so a failed read leaves the form untranslated.
            If FormatCommand.CancelRequested Then Return False
            For Each ctrl As Windows.Forms.Control In Owner.Controls
                Member = ctrl.Name
                Dim HasNestedControls = False
                If Member <> "" Then
                    Value = ""
                    ' TypeName gives the runtime class name, and the two Case lists of seven names
                    ' each, compared ignoring case, mark containers.
                    Select Case TypeName(ctrl)
                        Case StringTable.ReadString(21373), StringTable.ReadString(21396), StringTable.ReadString(21425), StringTable.ReadString(21448), StringTable.ReadString(21465), StringTable.ReadString(21488), StringTable.ReadString(21503)
                            HasNestedControls = True
                        Case StringTable.ReadString(21518), StringTable.ReadString(21545), StringTable.ReadString(21566), StringTable.ReadString(21593), StringTable.ReadString(21610), StringTable.ReadString(21631), StringTable.ReadString(21660)
                            HasNestedControls = True
                    End Select
                    If Not HasNestedControls Then Value = Me.GetQualifiedText(MasterSourceName, Member)
                    Try
                        FormatCommand.Logger.AppendLog(MasterSourceName & StringTable.ReadString(1239) & ctrl.Name & StringTable.ReadString(21679) & Value)
                        ' The empty Catch drops failures for this one control and the loop goes on
                        ' to its siblings.
                        If Not HasNestedControls Then ctrl.Text = Value
                    Catch Excp As Exception

                    End Try
                    ' Named controls with children are descended into whether or not they are
                    ' containers; the recursive result is ignored.
                    If ctrl.Controls.Count > 0 Then Me.TranslateControls(MasterSourceName, ctrl, True)
                End If
            Next
        Catch Excp As Exception
            FormatCommand.LogError(Excp, SubCntrlName)
        End Try
    End Function
    Private Sub AddEntriesFromTable(ByVal table As DataTable)
        Dim Member As String = ""
        Dim MemberKey As String = ""
        Dim dR As DataRow
        Dim entryText As String
        Dim caption As String
        Dim tooltip As String
        Dim hint As String
        Dim CmdText As String = ""
        Try
            FormatCommand.Logger.BeginAction(m_AppName, StringTable.ReadString(21682), "")
            For Each dR In table.Rows
                ' Rows whose member column is null are skipped without a log entry.
                If Not IsDBNull(dR(StringTable.ReadString(21727))) Then
                    ' CallByName reads a property, named by the looked-up string, from the cell
                    ' value and converts it to String.
                    Member = CStr(CallByName(dR(StringTable.ReadString(21727)), StringTable.ReadString(21732), CallType.Get))
                    ' TableName comes from the name given to Fill, so form rows get the form-name
                    ' prefix that GetQualifiedText builds.
                    MemberKey = table.TableName & StringTable.ReadString(1239) & Member
                    ' The first row loaded for a key wins, including rows from earlier tables;
                    ' later duplicates are only logged.
                    If Me.ContainsKey(MemberKey) Then
                        FormatCommand.Logger.AppendLog(StringTable.ReadString(21741) & table.TableName & StringTable.ReadString(21796) & Member & StringTable.ReadString(10782))
                    Else
                        ' A null Text becomes "", and the other fields then copy the resolved
                        ' Text.
                        If IsDBNull(dR(StringTable.ReadString(21807))) Then
                            entryText = ""
                        Else
                            entryText = Me.ResolveReference(table, dR(StringTable.ReadString(21807)).ToString.Trim)
                        End If
                        If IsDBNull(dR(StringTable.ReadString(21822))) Then
                            caption = entryText
                        Else
                            caption = Me.ResolveReference(table, dR(StringTable.ReadString(21822)).ToString.Trim)
                        End If
                        If IsDBNull(dR(StringTable.ReadString(21835))) Then
                            tooltip = entryText
                        Else
                            tooltip = ResolveReference(table, dR(StringTable.ReadString(21835)).ToString.Trim)
                        End If
                        If IsDBNull(dR(StringTable.ReadString(21848))) Then
                            hint = entryText
                        Else
                            hint = Me.ResolveReference(table, dR(StringTable.ReadString(21848)).ToString.Trim)
                        End If
                        Try
                            ' AddEntry already skips duplicates and logs its own errors; this
                            ' empty Catch drops anything else.
                            Me.AddEntry(MemberKey, entryText, caption, tooltip, hint)
                        Catch Excp As Exception

                        End Try
                    End If
                End If
            Next
        Catch Excp As Exception
            FormatCommand.LogError(Excp, CmdText)
        End Try
    End Sub
    ''' <summary>
    ''' Resolution uses _languageCode at load time, so a reference's text stays fixed in that
    ''' language until Reset and a reload.
    ''' </summary>
    Private Function ResolveReference(ByVal table As DataTable, ByVal value As String) As String
        Dim Result = value
        Dim SubString As String
        ' Replace removes every occurrence of both markers, not just the outer ones, so a wrapped
        ' "abc" yields "abc".
        If (value.StartsWith(StringTable.ReadString(21863)) And value.EndsWith(StringTable.ReadString(21866))) Then
            SubString = value.Replace(StringTable.ReadString(21863), "").Replace(StringTable.ReadString(21866), "")
            ' The referenced key must already be stored from an earlier row or one of the earlier
            ' shared tables, so load order decides what resolves.
            If Me.ContainsKey(StringTable.ReadString(20524) & SubString) Then
                Result = Me.Translate(SubString)
            Else
                ' An unresolved reference is stored permanently as its name wrapped in other
                ' markers.
                Result = StringTable.ReadString(21869) & SubString & StringTable.ReadString(21878)
            End If
        End If
        Return Result
    End Function

    Friend Sub AddEntry(Key As String, Text As String, Caption As String, Tooltip As String, Hint As String)
        Dim Source As Entry
        Dim CmdText As String = ""
        Try
            FormatCommand.Logger.BeginAction(m_AppName, StringTable.ReadString(19873), "")
            ' The key is trimmed so it matches the trimmed lookups in Translate; an existing key
            ' is silently kept.
            Key = Key.Trim
            If Not Me.ContainsKey(Key) Then
                With Source
                    .Key = Key
                    .Text = Text
                    .Tooltip = Tooltip
                    .Hint = Hint
                    .Caption = Caption
                    Me.Dictionary.Add(.Key, Source)
                End With
            End If
        Catch Excp As Exception
            FormatCommand.LogError(Excp, CmdText)
        End Try
    End Sub
    ''' <summary>
    ''' No trim and no duplicate check; Hashtable.Add throws ArgumentException for an existing key
    ''' and it reaches the caller.
    ''' </summary>
    Friend Sub AddEntry(Source As Entry)

        Me.Dictionary.Add(Source.Key, Source)
    End Sub
    Friend Sub PrintEntries()
        Dim de As IDictionaryEnumerator = CType(Me.GetKeys().GetEnumerator(), IDictionaryEnumerator)
        ' Only the header goes to the console; each entry goes to the log.
        Console.WriteLine(StringTable.ReadString(21899))
        While de.MoveNext
            ' Each key is translated with the four selector codes, so the log shows Text, Caption,
            ' Tooltip and Hint, with empty ones shown as Text.
            FormatCommand.Logger.AppendLog(de.Key & StringTable.ReadString(22022) & Me.Translate(CStr(de.Key), StringTable.ReadString(20595)) & StringTable.ReadString(22039) &
                                           StringTable.ReadString(22046) & Me.Translate(CStr(de.Key), StringTable.ReadString(20590)) & StringTable.ReadString(22039) &
                                           StringTable.ReadString(22061) & Me.Translate(CStr(de.Key), StringTable.ReadString(20600)) & StringTable.ReadString(22039) &
                                           StringTable.ReadString(22076) & Me.Translate(CStr(de.Key), StringTable.ReadString(18038)) & StringTable.ReadString(22039))
        End While
    End Sub
    ''' <summary>
    ''' Returns False when CancelRequested is set on entry or an exception reaches the outer Catch,
    ''' and True otherwise, including when nothing needed loading.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Friend Function LoadFromDatabase(ByVal MasterSourceName As String) As Boolean

        Dim AccessDataAdapter As New OleDb.OleDbDataAdapter
        Dim AccessDbCmd As OleDb.OleDbCommand
        Dim AccessDBDataSet As DataSet
        Dim databasePath As String = ""
        Dim table As DataTable
        LoadFromDatabase = True
        Dim CmdText As String = ""
        Try
            FormatCommand.Logger.BeginAction(m_AppName, StringTable.ReadString(22093), "")
            If Not FormatCommand.CancelRequested Then
                ' Loading goes ahead only when the form's marker key yields blank text.
                If Me.GetQualifiedText(MasterSourceName, StringTable.ReadString(20918)).Trim = "" Then
                    ' Checked again because the lookup above can reach Translate's miss branch,
                    ' whose Catch sets the flag.
                    If FormatCommand.CancelRequested Then Return False
                    databasePath = IO.Path.Combine(My.Application.Info.DirectoryPath, StringTable.ReadString(20695))
                    AccessDbConn = New OleDb.OleDbConnection(StringTable.ReadString(20744) & databasePath & StringTable.ReadString(20835))
                    AccessDBDataSet = New DataSet
                    AccessDBDataSet.Clear()
                    ' Each shared query has its own Try, so one failure does not stop the others,
                    ' but it sets CancelRequested and so skips the form table.
                    If Not AccessDbDSLoaded Then

                        AccessDbCmd = New OleDb.OleDbCommand(StringTable.ReadString(22124), AccessDbConn)
                        AccessDataAdapter.SelectCommand = AccessDbCmd
                        Try
                            ' The name given to Fill becomes the DataTable's TableName and thus
                            ' the key prefix; Fill opens and closes the connection itself.
                            AccessDataAdapter.Fill(AccessDBDataSet, StringTable.ReadString(22171))
                            table = AccessDBDataSet.Tables(0)
                            AddEntriesFromTable(table)
                            AccessDbDSLoaded = True
                        Catch Excp As Exception
                            MsgBox(StringTable.ReadString(22184) & Excp.Message, vbMsgBoxSetForeground + vbCritical)
                            ' A failed read sets CancelRequested, which blocks the form table below
                            ' and every later load and translation.
                            FormatCommand.CancelRequested = True
                        End Try

                        ' A fresh DataSet for each query makes Tables(0) this query's result.
                        AccessDbCmd = New OleDb.OleDbCommand(StringTable.ReadString(22372), AccessDbConn)
                        AccessDataAdapter.SelectCommand = AccessDbCmd
                        Try
                            AccessDBDataSet = New DataSet
                            AccessDBDataSet.Clear()
                            AccessDataAdapter.Fill(AccessDBDataSet, StringTable.ReadString(22431))
                            table = AccessDBDataSet.Tables(0)
                            AddEntriesFromTable(table)
                            AccessDbDSLoaded = True
                        Catch Excp As Exception
                            MsgBox(StringTable.ReadString(22184) & Excp.Message, vbMsgBoxSetForeground + vbCritical)
                            FormatCommand.CancelRequested = True
                        End Try

                        AccessDbCmd = New OleDb.OleDbCommand(StringTable.ReadString(22456), AccessDbConn)
                        AccessDataAdapter.SelectCommand = AccessDbCmd
                        Try
                            AccessDBDataSet = New DataSet
                            AccessDBDataSet.Clear()
                            AccessDataAdapter.Fill(AccessDBDataSet, StringTable.ReadString(22519))
                            table = AccessDBDataSet.Tables(0)
                            AddEntriesFromTable(table)
                            AccessDbDSLoaded = True
                        Catch Excp As Exception
                            MsgBox(StringTable.ReadString(22184) & Excp.Message, vbMsgBoxSetForeground + vbCritical)
                            FormatCommand.CancelRequested = True
                        End Try
                    End If
                    If Not FormatCommand.CancelRequested Then
                        AccessDbCmd = New OleDb.OleDbCommand(
                        StringTable.ReadString(22548) & MasterSourceName & StringTable.ReadString(22579), AccessDbConn)
                        AccessDataAdapter.SelectCommand = AccessDbCmd
                        AccessDBDataSet = New DataSet
                        AccessDBDataSet.Clear()
                        AccessDataAdapter.Fill(AccessDBDataSet, MasterSourceName)
                        table = AccessDBDataSet.Tables(0)
                        AddEntriesFromTable(table)
                        AccessDbConn.Close()
                    End If
                End If
            Else
                Return False
            End If
        Catch Excp As Exception
            FormatCommand.LogError(Excp, CmdText)
            LoadFromDatabase = False
        Finally
            AccessDbConn.Close()
        End Try
        Return LoadFromDatabase
    End Function

    ''' <summary>
    ''' Makes the next LoadFromDatabase run the shared queries again; CancelRequested is left as it
    ''' is.
    ''' </summary>
    Friend Sub Reset()
        Me.Dictionary.Clear()
        AccessDbDSLoaded = False
    End Sub

    ''' <summary>
    ''' Stored as given; Translate shortens only its local copy of the code.
    ''' </summary>
    Friend Property LanguageCode As String
        Get
            Return _languageCode
        End Get
        Set
            _languageCode = Value
        End Set
    End Property
End Class
End Namespace
