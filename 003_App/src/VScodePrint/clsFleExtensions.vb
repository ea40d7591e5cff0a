' Builds a case-insensitive map from file extensions to language kinds, keyed by the upper-cased
' extension, with each value a NameStylePair of the extension as given and its language.
' LoadExtensionsFromRegistry fills the map from the Visual Studio language and file-extension
' registry keys for the running version, then adds a few entries of its own. If reading the
' registry fails at any step, it replaces everything with a built-in list instead. Both paths go
' through the string overload of Add, which turns a language key name into a
' FormatCommand.LanguageKind. Callers then query the map through ContainsExtension, GetLanguage
' and Item.
Imports App

Namespace VScodePrint
Public Class clsFleExtensions
    Inherits DictionaryBase
    ''' <summary>
    ''' Read from the string table each time an instance is created.
    ''' </summary>
    Dim LogCategoryName As String = StringTable.ReadString(19840)
#Region "Methods"
    ''' <summary>
    ''' Load File Extensions Dictionary
    ''' </summary>
    Friend Sub LoadExtensionsFromRegistry()
        Dim SKeys() As String
        Dim Ext() As String
        Dim sList As New SortedList
        Dim strHive As String = ""
        ' Picks the registry version folder by matching the start of the running DTE version
        ' against string-table prefixes, newest first. If no prefix matches, strHive stays empty
        ' and is formatted into both registry paths as it is.
        If FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2750)) Then
            strHive = "12.0"
        ElseIf FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2745)) Then
            strHive = "11.0"
        ElseIf FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2740)) Then
            strHive = "10.0"
        ElseIf FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(2737)) Then
            strHive = "9.0"
        ElseIf FormatCommand.Dte.Version.StartsWith(StringTable.ReadString(14347)) Then
            strHive = "8.0"
        End If
        Dim hk As Microsoft.Win32.RegistryKey = Nothing
        Dim hk2 As Microsoft.Win32.RegistryKey = Nothing
        Dim hk3 As Microsoft.Win32.RegistryKey = Nothing

        ' Any exception in this block sends control to the built-in list below. Entries added
        ' before the failure are cleared first, so the built-in list loads in full.
        Try

            ' Get list of keys from language description keys
            hk = Microsoft.Win32.Registry.Users.OpenSubKey(String.Format(StringTable.ReadString(18319), strHive), False)
            SKeys = hk.GetSubKeyNames
            For I As Integer = 0 To hk.SubKeyCount - 1
                hk2 = Microsoft.Win32.Registry.Users.OpenSubKey(String.Format(StringTable.ReadString(18319), strHive) & "\" & SKeys(I), False)
                ' Subkeys without a default value are skipped, because GetValue returns the
                ' supplied "" literal for them.
                If hk2.GetValue("", "") IsNot "" Then
                    ' Maps each language's default-value text to its subkey name. SortedList.Add
                    ' throws on a duplicate key, so two language subkeys with the same default
                    ' text send control to the built-in list.
                    sList.Add(CStr(hk2.GetValue("", "")), SKeys(I))
                End If
                hk2.Close()
            Next

            hk.Close()
            ' Get file extensions - omit file types not mapped to known languages
            hk = Microsoft.Win32.Registry.Users.OpenSubKey(String.Format("S-1-5-19\SOFTWARE\Microsoft\VisualStudio\{0}\FileExtensions", strHive), False)
            Ext = hk.GetSubKeyNames
            For I As Integer = 0 To hk.SubKeyCount - 1
                hk3 = Microsoft.Win32.Registry.Users.OpenSubKey(String.Format("S-1-5-19\SOFTWARE\Microsoft\VisualStudio\{0}\FileExtensions", strHive) & "\" & Ext(I), False)
                Dim sDefLanguage As String = CStr(hk3.GetValue("", ""))
                hk3.Close()

                If sDefLanguage IsNot "" Then
                    ' An extension is kept only when its language text matched a language subkey.
                    ' The stored value is that subkey's name, which the string overload of Add
                    ' then translates into a LanguageKind.
                    If sList.ContainsKey(sDefLanguage) Then
                        Add(Ext(I), CStr(sList(sDefLanguage)))
                    End If
                End If
            Next


            ' Add our own (if not already present)
            If Not Me.ContainsExtension(".txt") Then Me.Add(".txt", "TEXTSTDLANGUAGE")
            If Not Me.ContainsExtension(".xml") Then Me.Add(".xml", "XMLSTDLANGUAGE")
            If Not Me.ContainsExtension(StringTable.ReadString(18666)) Then Me.Add(StringTable.ReadString(18666), StringTable.ReadString(15710))
            If Not ContainsExtension(StringTable.ReadString(18675)) Then Me.Add(StringTable.ReadString(18686), "ASPSTDLANGUAGE")
            If Not ContainsExtension(StringTable.ReadString(18697)) Then Me.Add(StringTable.ReadString(18708), "ASPSTDLANGUAGE")
            If Not Me.ContainsExtension(StringTable.ReadString(18719)) Then Me.Add(StringTable.ReadString(18719), "XMLSTDLANGUAGE")

        Catch ex As Exception
            RemoveAll()
            ' Every built-in entry goes through the same string overload as the registry entries,
            ' so a language name that the Select Case does not recognise is still stored, as
            ' UNKNOWN.
            Me.Add(StringTable.ReadString(18736), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18749), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18758), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18767), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18778), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18787), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18798), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18807), StringTable.ReadString(15596))
            Me.Add(StringTable.ReadString(18816), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18833), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18838), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18845), StringTable.ReadString(15596))
            Me.Add(StringTable.ReadString(18854), StringTable.ReadString(18869))
            Me.Add(StringTable.ReadString(18894), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18909), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18918), StringTable.ReadString(15710))
            Me.Add(StringTable.ReadString(18925), "ASPSTDLANGUAGE")
            Me.Add(".css", "CSSSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18956), StringTable.ReadString(15596))
            Me.Add(StringTable.ReadString(18965), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18974), StringTable.ReadString(15596))
            Add(StringTable.ReadString(18983), StringTable.ReadString(15596))
            Me.Add(StringTable.ReadString(18992), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19001), StringTable.ReadString(15596))
            Me.Add(StringTable.ReadString(19010), StringTable.ReadString(19017))
            Me.Add(StringTable.ReadString(19022), StringTable.ReadString(19017))
            Me.Add(StringTable.ReadString(19031), StringTable.ReadString(19017))
            Me.Add(StringTable.ReadString(19050), StringTable.ReadString(19017))
            Me.Add(StringTable.ReadString(19059), "CPPSTDLANGUAGE")
            Add(StringTable.ReadString(19066), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19071), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19078), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19089), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19102), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19111), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19120), "ASPSTDLANGUAGE")
            Add(StringTable.ReadString(19129), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19138), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19149), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19158), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19167), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19176), StringTable.ReadString(19183))
            Me.Add(StringTable.ReadString(19204), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19219), StringTable.ReadString(19230))
            Me.Add(StringTable.ReadString(19239), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19254), StringTable.ReadString(19017))
            Me.Add(StringTable.ReadString(19261), StringTable.ReadString(19017))
            Add(".xml", "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19270), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19279), "CPPSTDLANGUAGE")
            Add(StringTable.ReadString(19288), StringTable.ReadString(15596))
            Me.Add(StringTable.ReadString(19297), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19304), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19313), StringTable.ReadString(19330))
            Me.Add(StringTable.ReadString(19345), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19356), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19369), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19380), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19393), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19410), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19421), StringTable.ReadString(19430))
            Me.Add(StringTable.ReadString(19463), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19472), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(18666), StringTable.ReadString(15710))
            Me.Add(StringTable.ReadString(19481), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19490), "CPPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19499), StringTable.ReadString(15596))
            Me.Add(StringTable.ReadString(19506), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19521), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19530), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19553), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19576), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19587), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19596), "XAML")
            Add(StringTable.ReadString(19607), "XAML")
            Me.Add(StringTable.ReadString(19620), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19629), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19638), "ASPSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19649), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19658), "XMLSTDLANGUAGE")
            Me.Add(StringTable.ReadString(19667), "XMLSTDLANGUAGE")
            Me.Add(".txt", "TEXTSTDLANGUAGE")
        Finally
            ' Closes whichever keys are still open. This covers the case where an exception inside
            ' a loop skipped the Close call for hk2 or hk3.
            If hk IsNot Nothing Then hk.Close()
            If hk2 IsNot Nothing Then hk2.Close()
            If hk3 IsNot Nothing Then hk3.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Stores the language directly without any name lookup or logging. The extension is
    ''' upper-cased for the key, but the NameStylePair keeps its original casing.
    ''' </summary>
    Friend Sub Add(ByVal strExtension As String, ByVal Language As FormatCommand.LanguageKind)
        ' The underlying Hashtable throws ArgumentException if the upper-cased key is already
        ' present, so the same extension cannot be added twice in different casing.
        Dictionary.Add(strExtension.ToUpper, New NameStylePair(strExtension, Language))
    End Sub
    Friend Sub Add(ByVal strExtension As String, ByVal strLanguage As String)
        Dim L As FormatCommand.LanguageKind
        ' Matching is case-insensitive because the name is upper-cased first. For example,
        ' Add(".Css", "CssStdLanguage") matches "CSSSTDLANGUAGE" and stores key ".CSS" with
        ' NameStylePair(".Css", CSS). CPROJECT and CPPSTDLANGUAGE both map to CPP, and
        ' ASPSTDLANGUAGE and HTMLSTDLANGUAGE both map to HTML.
        Select Case strLanguage.ToUpper
            Case "VBSTDLANGUAGE"
                L = FormatCommand.LanguageKind.BASIC
            Case "CPROJECT"
                L = FormatCommand.LanguageKind.CPP
            Case "CPPSTDLANGUAGE"
                L = FormatCommand.LanguageKind.CPP
            Case "CSPROJECT"
                L = FormatCommand.LanguageKind.CSHARP
            Case "CSSSTDLANGUAGE"
                L = FormatCommand.LanguageKind.CSS
            Case "FSHARPSTDLANGUAGE"
                L = FormatCommand.LanguageKind.FSHARP
            Case "ASPSTDLANGUAGE", "HTMLSTDLANGUAGE"
                L = FormatCommand.LanguageKind.HTML
            Case "JAVASCRIPT"
                L = FormatCommand.LanguageKind.JAVASCRIPT
            Case "SQL"
                L = FormatCommand.LanguageKind.SQL
            Case "XAML"
                L = FormatCommand.LanguageKind.XAML
            Case "XMLSTDLANGUAGE"
                L = FormatCommand.LanguageKind.XML
            Case "TEXTSTDLANGUAGE"
                L = FormatCommand.LanguageKind.TEXT
            ' Unrecognised names are not rejected. The extension is still added, with the UNKNOWN
            ' language.
            Case Else
                L = FormatCommand.LanguageKind.UNKNOWN
        End Select
        ' Each successful lookup is logged before the insert, so the log line appears even if the
        ' Dictionary.Add that follows throws on a duplicate.
        FormatCommand.Logger.AppendLog(String.Format("Extension {0} added for {1}", strExtension.ToUpper, strLanguage))
        Dictionary.Add(strExtension.ToUpper, New NameStylePair(strExtension, L))
    End Sub
    Friend Function ContainsExtension(ByVal strExtension As String) As Boolean
        ' Upper-cases the argument the same way Add does, so ".xml", ".XML" and ".Xml" all find
        ' the same entry.
        Return Dictionary.Contains(strExtension.ToUpper)
    End Function
    Friend Sub RemoveAll()
        ' Used by the registry fallback to discard partial results before the built-in list is
        ' loaded.
        Dictionary.Clear()
    End Sub
#Region "Properties"
    Public Function Keys() As System.Collections.ICollection
        ' The returned keys are the upper-cased extensions, not the casing originally passed to
        ' Add.
        Return Dictionary.Keys
    End Function
    ''' <summary>
    ''' Returns UNKNOWN for extensions that are not in the map instead of throwing. For example,
    ''' ".xml" becomes ".XML", which after a load resolves to XML.
    ''' </summary>
    Friend Function GetLanguage(ByVal strExtension As String) As FormatCommand.LanguageKind
        If ContainsExtension(strExtension) Then
            Return Me.Item(strExtension).Style
        End If
        Return FormatCommand.LanguageKind.UNKNOWN
    End Function
    Default Friend ReadOnly Property Item(ByVal strExtension As String) As NameStylePair
        Get
            ' A missing extension returns Nothing rather than raising a Hashtable lookup error, so
            ' callers must check the result before using its Style.
            If ContainsExtension(strExtension) Then
                Return Dictionary(strExtension.ToUpper)
            End If
            Return Nothing
        End Get
    End Property
#End Region
#End Region
End Class
End Namespace
