' Loads XML message documents, looks up localized texts and per-module settings in them, and
' applies those texts to Windows Forms control trees. The class holds three XmlDocument fields:
' the primary one is filled by LoadDocument, the secondary one is written and encrypted by
' SaveDocument, and the local one is read by LoadListItems to fill a ListView. Almost every lookup
' first selects a module element by an XPath made of a StringTable prefix, the module name and a
' suffix, then selects a child inside it. When a step finds nothing or throws, the lookup returns
' an empty string, Nothing or a placeholder text. LoadDocument has to run before the
' primary-document lookups can return anything but those defaults.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms
Imports App

Namespace VScodePrint
''' <summary>
''' Owns the three documents for its lifetime; Dispose releases them, and later lookups then fall
''' back to their default results.
''' </summary>
Public Class clsMessages
    Implements IDisposable

    ''' <summary>
    ''' Class identifier passed to Logger.BeginAction by the control-tree walkers.
    ''' </summary>
    Private strClassName As String = StringTable.ReadString(29076)
    Private Preloading As Boolean
    ''' <summary>
    ''' Only read and written through the FileName property in this class.
    ''' </summary>
    Private RepPrScriptName As String = StringTable.ReadString(18011)   'the project-specific script
    ''' <summary>
    ''' With XmlResolver set to Nothing, Load does not fetch external resources that the XML refers
    ''' to. This primary document is the target of LoadDocument and of the non-secondary lookups.
    ''' </summary>
    Private xmlDoc_RepPr As New Xml.XmlDocument With {.XmlResolver = Nothing}
    ''' <summary>
    ''' Filled and read only inside LoadListItems.
    ''' </summary>
    Private xmlDoc_RepPr_Local As New Xml.XmlDocument With {.XmlResolver = Nothing}
    ''' <summary>
    ''' Secondary document, chosen when a caller passes blUseSecondaryDoc = True, and the one
    ''' SaveDocument writes out.
    ''' </summary>
    Private xmlDoc_AppMsg As New Xml.XmlDocument With {.XmlResolver = Nothing}

    ''' <summary>
    ''' 32-byte key passed with the 16-byte IV below to StreamState.FileEncrypt in SaveDocument.
    ''' </summary>
    Private arRepPrKey() As Byte = New Byte(31) {}
    Private arRepPrIV() As Byte = New Byte(15) {}

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Returns the live document object, not a copy, so changes a caller makes show up in this
    ''' class's later lookups.
    ''' </summary>
    Friend ReadOnly Property PrimaryDocument() As Xml.XmlDocument
        Get
            Return Me.xmlDoc_RepPr
        End Get
    End Property

    Friend ReadOnly Property SecondaryDocument() As Xml.XmlDocument
        Get
            Return Me.xmlDoc_AppMsg
        End Get
    End Property

    ''' <summary>
    ''' Text lookup in one fixed module named by StringTable, with the same placeholder fallback as
    ''' GetTextByPath.
    ''' </summary>
    Friend Function GetText(ByVal strTextIndex As String) As String
        Return Me.GetTextByPath(StringTable.ReadString(22171), strTextIndex)
    End Function

    ''' <summary>
    ''' Returns the module element of the primary document, or Nothing when it is absent. If the
    ''' node found is not an XmlElement, the cast fails inside the Try and Nothing is also returned.
    ''' </summary>
    Friend Function FindElement(ByVal strModuleName As String, ByVal strElementName As String) As Xml.XmlElement
        Dim xmlElement As Xml.XmlElement = Nothing
        Try
            xmlElement = xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
        Catch ex As Exception
        End Try
        Return xmlElement
    End Function

    ''' <summary>
    ''' Runs one fixed XPath over the whole primary document; Nothing only if the query throws.
    ''' </summary>
    Friend Function ListEntries() As Xml.XmlNodeList
        Dim xmlNodeList As Xml.XmlNodeList = Nothing
        Try
            xmlNodeList = xmlDoc_RepPr.SelectNodes(StringTable.ReadString(26865))
        Catch ex As Exception

        End Try
        Return xmlNodeList
    End Function

    ''' <summary>
    ''' Walks three levels (module, then the element named strElementName, then the entry named
    ''' strAttrib) and reads one attribute from that entry. If module "M" exists but has no element
    ''' "E", the second step returns Nothing and the result stays "".
    ''' </summary>
    Friend Function GetAttributeValue(ByVal strModuleName As String,
                                      ByVal strElementName As String,
                                      ByVal strAttrib As String,
                                      ByVal blUseSecondaryDoc As Boolean) As String
        Dim strResult As String = ""
        Dim xmlElement, xmlElementNode, xmlEntry As Xml.XmlElement
        Try
            If blUseSecondaryDoc Then
                xmlElement = xmlDoc_AppMsg.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            Else

                xmlElement = xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            End If
            If xmlElement Is Nothing Then
                ' Exit Try skips the remaining steps and goes to the Return, so a missing level
                ' gives "" rather than an exception.
                Exit Try
            End If

            xmlElementNode = xmlElement.SelectSingleNode(StringTable.ReadString(26924) & strElementName & StringTable.ReadString(26860))
            If xmlElementNode Is Nothing Then
                Exit Try
            End If

            xmlEntry = xmlElementNode.SelectSingleNode(StringTable.ReadString(26955) & strAttrib & StringTable.ReadString(26860))
            If xmlEntry Is Nothing Then
                Exit Try
            End If
            strResult = xmlEntry.GetAttribute(StringTable.ReadString(26984))
        Catch ex As Exception

        End Try
        Return strResult

    End Function

    ''' <summary>
    ''' Lists the children of a module element that match a fixed StringTable XPath. The result is
    ''' Nothing when the module is missing or the query throws, and an empty list when the module
    ''' has no matching children.
    ''' </summary>
    Friend Function ListChildNodes(ByVal strModuleName As String,
                                   ByVal blUseSecondaryDoc As Boolean) As Xml.XmlNodeList
        Dim xmlElement As Xml.XmlElement
        Dim xmlNodeList As Xml.XmlNodeList = Nothing
        Try
            If blUseSecondaryDoc Then
                xmlElement = xmlDoc_AppMsg.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            Else
                xmlElement = xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            End If
            If xmlElement Is Nothing Then
                Exit Try
            End If

            xmlNodeList = xmlElement.SelectNodes(StringTable.ReadString(26993))

        Catch ex As Exception

        End Try
        Return xmlNodeList
    End Function

    ''' <summary>
    ''' Uses the same element prefix as GetAttributeValue but a different closing suffix, so it
    ''' returns every matching node under the element rather than a single one.
    ''' </summary>
    Friend Function ListNestedNodes(ByVal strModuleName As String,
                                    ByVal strElementName As String,
                                    ByVal blUseSecondaryDoc As Boolean) As Xml.XmlNodeList
        Dim xmlElement As Xml.XmlElement
        Dim xmlNodeList As Xml.XmlNodeList = Nothing
        Try
            If blUseSecondaryDoc Then
                xmlElement = xmlDoc_AppMsg.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            Else
                xmlElement = xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            End If
            If xmlElement Is Nothing Then
                Exit Try
            End If

            xmlNodeList = xmlElement.SelectNodes(StringTable.ReadString(26924) & strElementName & StringTable.ReadString(27012))

        Catch ex As Exception

        End Try
        Return xmlNodeList
    End Function

    ''' <summary>
    ''' Collects names depth-first into arrNames, which is a reference type, so every recursive call
    ''' fills the same list. A duplicate name makes SortedList.Add throw. The Catch of that call
    ''' level logs the error and ends the loop of that level only, and the caller's loop goes on
    ''' with the next sibling.
    ''' </summary>
    Private Sub CollectControlNames(ByVal ctrlParent As Control, ByRef arrNames As SortedList)
        Dim blSkip As Boolean
        Dim objControl As Control
        Dim strName As String = ""
        blSkip = False
        Dim strError As String = ""
        Try
            FormatCommand.Logger.BeginAction(strClassName, StringTable.ReadString(27035), "")
            For Each objControl In ctrlParent.Controls
                strName = objControl.Name
                blSkip = False
                If strName <> "" Then
                    ' TypeName gives the runtime class name without its namespace. Under Option
                    ' Compare Text, Select Case matches it without regard to case. A type in
                    ' either Case list is excluded from the names.
                    Select Case TypeName(objControl)
                        Case StringTable.ReadString(27058), StringTable.ReadString(27058),
                             StringTable.ReadString(27099), StringTable.ReadString(27099),
                             StringTable.ReadString(27126), StringTable.ReadString(27126),
                             StringTable.ReadString(27175), StringTable.ReadString(27220),
                             StringTable.ReadString(21396), StringTable.ReadString(21425),
                             StringTable.ReadString(21448), StringTable.ReadString(21465),
                             StringTable.ReadString(21488), StringTable.ReadString(27263),
                             StringTable.ReadString(27274), StringTable.ReadString(27297),
                             StringTable.ReadString(27297), StringTable.ReadString(27340),
                             StringTable.ReadString(27340), StringTable.ReadString(27357),
                             StringTable.ReadString(27357), StringTable.ReadString(27380),
                             StringTable.ReadString(21503), StringTable.ReadString(27413),
                             StringTable.ReadString(27432), StringTable.ReadString(27449)
                            blSkip = True
                        Case StringTable.ReadString(21518), StringTable.ReadString(27432),
                             StringTable.ReadString(21545), StringTable.ReadString(21566),
                             StringTable.ReadString(21593), StringTable.ReadString(21610),
                             StringTable.ReadString(21631), StringTable.ReadString(21660)
                            blSkip = True
                    End Select
                    ' Controls with an empty name are never added, but the check on the next line
                    ' still descends into their children.
                    If Not blSkip Then arrNames.Add(strName, strName)
                End If
                If objControl.Controls.Count > 0 Then CollectControlNames(objControl, arrNames)
            Next
        Catch ex As Exception
            FormatCommand.LogError(ex, strError)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the entries of a module against the controls on a form. Any entry whose name
    ''' matches no named control gets a line in AppendLog, except entries whose type attribute
    ''' equals the StringTable value tested.
    ''' </summary>
    Private Sub CheckMissingControls(ByVal strModuleName As String, ByVal ctrlParent As Control)
        Dim arrControlNames As SortedList
        Dim strType As String
        Dim strValue As String = ""
        strType = ""
        arrControlNames = New SortedList
        Dim xmlElement As Xml.XmlElement
        Dim xmlNodeList As Xml.XmlNodeList
        Dim strName As String
        Dim xmlEntry As Xml.XmlElement
        Try
            xmlElement = xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            If xmlElement Is Nothing Then
                Exit Try
            End If

            xmlNodeList = xmlElement.SelectNodes(StringTable.ReadString(27470))
            ' The control tree is walked only after the module element is found, so a missing
            ' module skips the walk entirely.
            CollectControlNames(ctrlParent, arrControlNames)
            If xmlNodeList Is Nothing Then
                Exit Try
            End If

            For Each xmlEntry In xmlNodeList
                strName = xmlEntry.GetAttribute(StringTable.ReadString(21727))
                strValue = xmlEntry.GetAttribute(StringTable.ReadString(26984))
                strType = xmlEntry.GetAttribute(StringTable.ReadString(27507))
                ' Or evaluates both operands. The type test uses = under Option Compare Text and
                ' ignores case, while Contains uses the SortedList's own comparer.
                If Not (arrControlNames.Contains(strName) Or strType = StringTable.ReadString(26984)) Then
                    Me.AppendLog(String.Format(StringTable.ReadString(27516), strModuleName, strName))
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a map from entry name to value attribute for one element of a module. A missing
    ''' module or element returns an empty map. A duplicate name makes Add throw, and the partial
    ''' map is returned: entries A, B, A give {A, B}.
    ''' </summary>
    Friend Function GetEntryMap(ByVal strModuleName As String,
                                ByVal strElementName As String) As SortedList
        Dim arrEntries As SortedList
        Dim strValue As String = ""
        arrEntries = New SortedList
        Dim xmlElement As Xml.XmlElement
        Dim xmlNodeList As Xml.XmlNodeList
        Dim xmlElementNode As Xml.XmlElement
        Dim strName As String
        Dim xmlEntry As Xml.XmlElement
        Try
            xmlElement = xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            If xmlElement Is Nothing Then
                Exit Try
            End If

            xmlElementNode = xmlElement.SelectSingleNode(StringTable.ReadString(26924) & strElementName & StringTable.ReadString(26860))
            If xmlElementNode Is Nothing Then
                Exit Try
            End If

            xmlNodeList = xmlElementNode.SelectNodes(StringTable.ReadString(27589))
            If xmlNodeList Is Nothing Then
                Exit Try
            End If

            For Each xmlEntry In xmlNodeList
                strName = xmlEntry.GetAttribute(StringTable.ReadString(21727))
                strValue = xmlEntry.GetAttribute(StringTable.ReadString(26984))
                arrEntries.Add(strName, strValue)
            Next
        Catch ex As Exception

        End Try
        Return arrEntries
    End Function

    ''' <summary>
    ''' Kinds that GetSymbolName does not map give an empty module name, so the lookup finds no
    ''' module and returns the placeholder.
    ''' </summary>
    Friend Function GetTextByEnum(ByVal enumKind As FormatCommand.SymbolKind,
                                  ByVal strTextIndex As String) As String
        Return Me.GetTextByPath(GetSymbolName(enumKind), strTextIndex)
    End Function

    ''' <summary>
    ''' Before the lookup, strTextValue is set to a placeholder made of module name, separator,
    ''' index and suffix. When the module or entry is missing, callers get that marker text rather
    ''' than "". If the entry exists but lacks the attribute, GetAttribute returns "" and that empty
    ''' text is the result.
    ''' </summary>
    Friend Function GetTextByPath(ByVal strModuleName As String,
                                  ByVal strTextIndex As String) As String
        Dim strTextValue As String = ""
        Dim xmlElement, xmlElementElement As Xml.XmlElement
        Try
            strTextValue = strModuleName & StringTable.ReadString(1239) & strTextIndex & StringTable.ReadString(27606)

            xmlElement =
                xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            If IsNothing(xmlElement) Then
                Exit Try
            End If

            xmlElementElement =
                xmlElement.SelectSingleNode(StringTable.ReadString(27627) & strTextIndex & StringTable.ReadString(26860))
            If IsNothing(xmlElementElement) Then
                Exit Try
            End If
            ' Replaces every occurrence of one StringTable sequence in the stored value with
            ' another before returning it.
            strTextValue = xmlElementElement.GetAttribute(StringTable.ReadString(26984)).Replace(StringTable.ReadString(27676), StringTable.ReadString(3822))
        Catch ex As Exception

        End Try
        Return strTextValue

    End Function

    ''' <summary>
    ''' Same path and placeholder as GetTextByPath, but reads the attribute that
    ''' SetAlternateAttributeValue writes.
    ''' </summary>
    Friend Function GetAlternateText(ByVal strModuleName As String,
                                     ByVal strTextIndex As String) As String
        Dim strTextValue As String = ""
        Dim xmlElement, xmlElementElement As Xml.XmlElement
        Try
            strTextValue = strModuleName & StringTable.ReadString(1239) & strTextIndex & StringTable.ReadString(27606)

            xmlElement =
                xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            If IsNothing(xmlElement) Then
                Exit Try
            End If

            xmlElementElement =
                xmlElement.SelectSingleNode(StringTable.ReadString(27627) & strTextIndex & StringTable.ReadString(26860))
            If IsNothing(xmlElementElement) Then
                Exit Try
            End If
            strTextValue = xmlElementElement.GetAttribute(StringTable.ReadString(27681)).Replace(StringTable.ReadString(27676), StringTable.ReadString(3822))
        Catch ex As Exception

        End Try
        Return strTextValue

    End Function

    ''' <summary>
    ''' Trimming the index lets padded keys match the stored index exactly.
    ''' </summary>
    Friend Function GetTextTrimmed(ByVal strTextIndex As String) As String
        Return Me.GetTextByPath(StringTable.ReadString(22171), strTextIndex.Trim)
    End Function

    Friend Function GetAlternateTextTrimmed(ByVal strModuleName As String,
                                            ByVal strTextIndex As String) As String
        Return Me.GetAlternateText(strModuleName, strTextIndex.Trim)
    End Function

    Friend Function GetTextForPathTrimmed(ByVal strModuleName As String,
                                          ByVal strTextIndex As String) As String
        Return GetTextByPath(strModuleName, strTextIndex.Trim)
    End Function

    ''' <summary>
    ''' Returns the entry element for strAddressIndex under a module in either document, or Nothing
    ''' when the module or entry is missing.
    ''' </summary>
    Friend Function FindChildElement(ByVal strModuleName As String,
                                     ByVal strAddressIndex As String,
                                     ByVal blUseSecondaryDoc As Boolean) As Xml.XmlElement
        Dim xmlElement As Xml.XmlElement
        Dim xmlElementElement As Xml.XmlElement = Nothing

        Try
            If blUseSecondaryDoc Then
                xmlElement =
                    xmlDoc_AppMsg.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            Else
                xmlElement =
                    Me.xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            End If

            If xmlElement Is Nothing Then
                Exit Try
            End If

            xmlElementElement =
                xmlElement.SelectSingleNode(StringTable.ReadString(27627) & strAddressIndex & StringTable.ReadString(26860))
        Catch ex As Exception

        End Try
        Return xmlElementElement

    End Function

    ''' <summary>
    ''' Writes the value attribute in memory only; the secondary document reaches disk through
    ''' SaveDocument. When the entry is absent, the call on Nothing throws and the empty Catch
    ''' absorbs it, so nothing changes and the caller sees no error.
    ''' </summary>
    Friend Sub SetAttributeValue(ByVal strModuleName As String, _
                                 ByVal strAddressIndex As String, _
                                 ByVal valAddress As String, _
                                 ByVal blUseSecondaryDoc As Boolean)
        Dim xmlElement As Xml.XmlElement
        Dim xmlElementElement As Xml.XmlElement = Nothing

        Try
            If blUseSecondaryDoc Then
                xmlElement = Me.xmlDoc_AppMsg.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            Else
                xmlElement = Me.xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            End If
            If xmlElement Is Nothing Then
                Exit Try
            End If

            xmlElementElement = xmlElement.SelectSingleNode(StringTable.ReadString(27627) & strAddressIndex & StringTable.ReadString(26860))
            xmlElementElement.SetAttribute(StringTable.ReadString(26984), valAddress)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of SetAttributeValue for the attribute that GetAlternateText reads, with the
    ''' same silent no-op when the entry is absent.
    ''' </summary>
    Friend Sub SetAlternateAttributeValue(ByVal strModuleName As String, _
                                          ByVal strAddressIndex As String, _
                                          ByVal valAddress As String, _
                                          ByVal blUseSecondaryDoc As Boolean)
        Dim xmlElement As Xml.XmlElement
        Dim xmlElementElement As Xml.XmlElement = Nothing

        Try
            If blUseSecondaryDoc Then
                xmlElement = Me.xmlDoc_AppMsg.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            Else
                xmlElement = Me.xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            End If
            If xmlElement Is Nothing Then
                Exit Try
            End If

            xmlElementElement = xmlElement.SelectSingleNode(StringTable.ReadString(27627) & strAddressIndex & StringTable.ReadString(26860))
            xmlElementElement.SetAttribute(StringTable.ReadString(27681), valAddress)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same XPath as CheckMissingControls, so it returns the entries that method checks
    ''' against a form.
    ''' </summary>
    Friend Function ListElementNodes(ByVal strModuleName As String, _
                                     ByVal blUseSecondaryDoc As Boolean) As Xml.XmlNodeList

        Dim xmlElemntParent As Xml.XmlElement
        Dim xmlNodeList As Xml.XmlNodeList = Nothing
        Try
            If blUseSecondaryDoc Then
                xmlElemntParent = xmlDoc_AppMsg.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            Else
                xmlElemntParent = xmlDoc_RepPr.SelectSingleNode(StringTable.ReadString(26789) & strModuleName & StringTable.ReadString(26860))
            End If
            If xmlElemntParent Is Nothing Then
                Exit Try
            End If
            xmlNodeList = xmlElemntParent.SelectNodes(StringTable.ReadString(27470))
        Catch ex As Exception

        End Try

        Return xmlNodeList
    End Function

    ''' <summary>
    ''' Resolves the enum to a module name and applies that module's texts to the control tree.
    ''' </summary>
    Friend Function ApplyTranslation(ByVal enumKind As FormatCommand.SymbolKind,
                                     ByVal ctrlParent As Control,
                                     Optional ByVal blIsChildCall As Boolean = False) As Boolean
        Return ApplyTranslationByName(GetSymbolName(enumKind), ctrlParent, blIsChildCall)
    End Function

    ''' <summary>
    ''' Each listed kind maps to one StringTable name. Any other value leaves strName empty, and no
    ''' module will match it.
    ''' </summary>
    Private Function GetSymbolName(ByVal enumKind As FormatCommand.SymbolKind) As String
        Dim strName As String = ""
        Select Case enumKind
            Case FormatCommand.SymbolKind.Kind0
                strName = StringTable.ReadString(27696)
            Case FormatCommand.SymbolKind.Kind1
                strName = StringTable.ReadString(27709)
            Case FormatCommand.SymbolKind.Kind2
                strName = StringTable.ReadString(27744)
            Case FormatCommand.SymbolKind.Kind21
                strName = StringTable.ReadString(27787)
            Case FormatCommand.SymbolKind.Kind22
                strName = StringTable.ReadString(27802)
            Case FormatCommand.SymbolKind.Kind3
                strName = StringTable.ReadString(27831)
            Case FormatCommand.SymbolKind.Kind4
                strName = StringTable.ReadString(27848)
            Case FormatCommand.SymbolKind.Kind5
                strName = StringTable.ReadString(27885)
            Case FormatCommand.SymbolKind.Kind6
                strName = StringTable.ReadString(27902)
            Case FormatCommand.SymbolKind.Kind7
                strName = StringTable.ReadString(27917)
            Case FormatCommand.SymbolKind.Kind8
                strName = StringTable.ReadString(27930)
            Case FormatCommand.SymbolKind.Kind9
                strName = StringTable.ReadString(27951)
            Case FormatCommand.SymbolKind.Kind10
                strName = StringTable.ReadString(27972)
            Case FormatCommand.SymbolKind.Kind11
                strName = StringTable.ReadString(27995)
            Case FormatCommand.SymbolKind.Kind12
                strName = StringTable.ReadString(28018)
            Case FormatCommand.SymbolKind.Kind15
                strName = StringTable.ReadString(28069)
            Case FormatCommand.SymbolKind.Kind16
                strName = StringTable.ReadString(28084)
            Case FormatCommand.SymbolKind.Kind18
                strName = StringTable.ReadString(28103)
            Case FormatCommand.SymbolKind.Kind17
                strName = StringTable.ReadString(28138)
            Case FormatCommand.SymbolKind.Kind13
                strName = StringTable.ReadString(28177)
            Case FormatCommand.SymbolKind.Kind19
                strName = StringTable.ReadString(28218)
            Case FormatCommand.SymbolKind.Kind20
                strName = StringTable.ReadString(28257)
            Case FormatCommand.SymbolKind.Kind14
                strName = StringTable.ReadString(28300)
        End Select
        Return strName
    End Function

    ''' <summary>
    ''' Sets the Text of every named control whose type is not in the skip lists, recursing into
    ''' child containers. It returns False only when a cancel is already requested on entry, and
    ''' True in all other cases. Nested results are ignored, so a cancel during the walk stops
    ''' further descent while the current loop still finishes its siblings.
    ''' </summary>
    Friend Function ApplyTranslationByName(ByVal strModuleName As String,
                                           ByVal ctrlParent As Control,
                                           Optional ByVal blIsChildCall As Boolean = False) As Boolean
        Dim blSkip As Boolean
        Dim objControl As Control
        Dim strName As String = ""
        Dim blResult As Boolean
        Dim strError As String
        Dim strText As String = ""
        blSkip = False
        blResult = True
        strError = ""
        Try
            FormatCommand.Logger.BeginAction(strClassName, StringTable.ReadString(21340), "")
            ' Checked at the start of each recursive call, so nested levels stop as soon as a
            ' cancel is set.
            If FormatCommand.CancelRequested Then Return False
            For Each objControl In ctrlParent.Controls
                strName = objControl.Name
                blSkip = False
                If strName <> "" Then
                    strText = ""
                    Select Case TypeName(objControl)
                        ' Same two skip lists as CollectControlNames; a type matched here keeps
                        ' its Text and gets no lookup.
                        Case StringTable.ReadString(27058), StringTable.ReadString(27058),
                             StringTable.ReadString(27099), StringTable.ReadString(27099),
                             StringTable.ReadString(27126), StringTable.ReadString(27126),
                             StringTable.ReadString(27175), StringTable.ReadString(27220),
                             StringTable.ReadString(21396), StringTable.ReadString(21425),
                             StringTable.ReadString(21448), StringTable.ReadString(21465),
                             StringTable.ReadString(21488), StringTable.ReadString(27263),
                             StringTable.ReadString(27274), StringTable.ReadString(27297),
                             StringTable.ReadString(27297), StringTable.ReadString(27340),
                             StringTable.ReadString(27340), StringTable.ReadString(27357),
                             StringTable.ReadString(27357), StringTable.ReadString(27380),
                             StringTable.ReadString(21503), StringTable.ReadString(27413),
                             StringTable.ReadString(27432), StringTable.ReadString(27449)
                            blSkip = True
                        Case StringTable.ReadString(21518), StringTable.ReadString(27432),
                             StringTable.ReadString(21545), StringTable.ReadString(21566),
                             StringTable.ReadString(21593), StringTable.ReadString(21610),
                             StringTable.ReadString(21631), StringTable.ReadString(21660)
                            blSkip = True
                    End Select
                    ' Skipped controls keep strText = "" and never reach a lookup.
                    If Not blSkip Then strText = GetTextForPathTrimmed(strModuleName, strName)
                    ' Inner Try keeps a Text setter that throws on one control from ending the
                    ' loop for the remaining siblings.
                    Try
                        If blSkip Then
                        ElseIf strText.EndsWith(StringTable.ReadString(28345)) Then
                            ' The diagnostic line with a timestamp, module, control name, type and
                            ' old text is written only while a debugger is attached.
                            If Debugger.IsAttached Then
                                If Not blSkip Then
                                    Me.AppendLog(String.Format(StringTable.ReadString(28364), Now, strModuleName, strName, TypeName(objControl), objControl.Text))
                                End If
                            End If
                            objControl.Text = ""
                        Else
                            objControl.Text = strText
                        End If
                    Catch ex As Exception
                    End Try
                End If
                ' Recursion runs for every control with children, including skipped and nameless
                ' ones, so texts inside containers are still applied.
                If objControl.Controls.Count > 0 Then
                    ApplyTranslationByName(strModuleName, objControl, True)
                End If
            Next
        Catch ex As Exception
            FormatCommand.LogError(ex, strError)
        End Try
        Return blResult
    End Function

    ''' <summary>
    ''' File.AppendText creates the file in the temp folder when it is absent and appends otherwise.
    ''' The file is opened and closed on each call. Finally closes the writer even when WriteLine
    ''' throws, and any failure is swallowed so logging never interrupts the caller.
    ''' </summary>
    Friend Sub AppendLog(ByVal strText As String)
        Dim objFile As StreamWriter = Nothing
        Try
            objFile = File.AppendText(IO.Path.Combine(IO.Path.GetTempPath(), My.Application.Info.AssemblyName & StringTable.ReadString(28528)))
            objFile.WriteLine(strText)
            objFile.Flush()
        Catch ex As Exception
        Finally
            If objFile IsNot Nothing Then
                objFile.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The file name comes from formatting strShortName_WithoutExt into a StringTable pattern
    ''' inside the assembly directory. A missing file and a failed Load, such as malformed XML, each
    ''' show a critical message box and return False. Only a successful Load returns True.
    ''' </summary>
    Friend Function LoadDocument(ByVal strShortName_WithoutExt As String,
                                 ByVal blLocalizationDiffFiles As Boolean) As Boolean
        Dim strFilePath As String = ""

        Try
            strFilePath = IO.Path.Combine(
                              FormatCommand.GetAssemblyDirectory(),
                              String.Format(StringTable.ReadString(28537), strShortName_WithoutExt))

            ' Checking existence first lets a missing file get its own message rather than the
            ' generic load error.
            If IO.File.Exists(strFilePath) Then
                xmlDoc_RepPr.Load(strFilePath)
            Else
                MsgBox(StringTable.ReadString(28566) & strFilePath & StringTable.ReadString(28605), _
                       MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground)
                Return False
            End If
        Catch ex As Exception
            MsgBox(StringTable.ReadString(28640) & strFilePath &
                   StringTable.ReadString(28711) & Err.Description, _
                   MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' A string with the opening marker at its start and the closing marker at its end is looked up
    ''' via GetText, and any other string comes back unchanged. With opening marker O and closing
    ''' marker C, O + "Title" + C resolves to GetText("Title"). There is no Try, so a Nothing
    ''' argument throws at StartsWith.
    ''' </summary>
    Friend Function ResolveText(ByVal strToResolve As String) As String
        Dim strKey As String

        Dim strResult As String = strToResolve
        If strToResolve.StartsWith(StringTable.ReadString(21863)) And strToResolve.EndsWith(StringTable.ReadString(21866)) Then
            ' Replace removes every occurrence of both markers, including any inside the key, not
            ' only the outer pair.
            strKey = strToResolve.Replace(StringTable.ReadString(21863), "").Replace(StringTable.ReadString(21866), "")
            strResult = GetText(strKey)
        End If
        Return strResult

    End Function

    ''' <summary>
    ''' Saves the secondary document to one path under the application directory, then encrypts that
    ''' file into a second path with the class key and IV. Save has to run first because FileEncrypt
    ''' reads the file it writes. An error in either step shows a message box naming the output path
    ''' and does not propagate.
    ''' </summary>
    Friend Sub SaveDocument(ByVal strProgname As String)
        Dim strFileIn As String
        Dim strFileOut As String = ""
        strFileIn = ""
        Try
            strFileOut = IO.Path.Combine(My.Application.Info.DirectoryPath & StringTable.ReadString(28732), strProgname & StringTable.ReadString(28765))
            strFileIn = IO.Path.Combine(My.Application.Info.DirectoryPath & StringTable.ReadString(28776), strProgname & StringTable.ReadString(19629))
            xmlDoc_AppMsg.Save(strFileIn)
            StreamState.FileEncrypt(strFileIn, strFileOut, arRepPrKey, arRepPrIV, StreamState.Mode.First)

        Catch ex As Exception
            MsgBox(StringTable.ReadString(28807) & strFileOut & StringTable.ReadString(28711) & Err.Description, _
                   MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a local index document and the list of matching files from one folder, and fills objLV
    ''' with items keyed, captioned and given an image key from attributes of the index entries.
    ''' With blSublist False, it lists the index entries that have a file, sorted by key. With
    ''' blSublist True, it lists the index entries that have no file.
    ''' </summary>
    Friend Sub LoadListItems(ByVal objLV As ListView, _
                             ByVal blSublist As Boolean)
        Dim strPathOfFiles As String = IO.Path.Combine(
            My.Application.Info.DirectoryPath & StringTable.ReadString(28878), StringTable.ReadString(28893))
        Dim objItem As ListViewItem
        Dim objFI As FileInfo
        Dim objDIRNFO As New DirectoryInfo(strPathOfFiles)
        Dim arrListData As New SortedList

        Dim xmlEl_prog As Xml.XmlElement
        Dim strShortName As String
        Dim strFullProgname As String
        Try
            ' A load failure here jumps to the outer Catch, and the ListView is left unchanged.
            xmlDoc_RepPr_Local.Load(IO.Path.Combine(
                                        strPathOfFiles, StringTable.ReadString(28910)))


            For Each objFI In objDIRNFO.GetFiles(StringTable.ReadString(28937))
                ' Re-applies the GetFiles pattern with VB Like, which ignores case under Option
                ' Compare Text.
                If objFI.Name Like StringTable.ReadString(28937) Then
                    strShortName = objFI.Name
                    ' Replace removes the extension text wherever it appears in the name, not only
                    ' at the end, before the trimmed name is looked up in the index.
                    strShortName = strShortName.Replace(objFI.Extension, "").Trim
                    xmlEl_prog = xmlDoc_RepPr_Local.SelectSingleNode(StringTable.ReadString(28950) & strShortName & StringTable.ReadString(26860))
                    If Not xmlEl_prog Is Nothing Then
                        ' Keyed by an attribute of the index entry, not by the file name. Two
                        ' files mapping to the same key make Add throw, and the outer Catch then
                        ' ends the method before any item is added.
                        arrListData.Add(xmlEl_prog.GetAttribute(StringTable.ReadString(29009)), xmlEl_prog)
                    End If
                End If
            Next

            If blSublist Then
                Dim intLevel As Integer = 1

                ' Walks every index entry and keeps those whose key did not come from a file found
                ' above.
                For Each xmlEl_prog In xmlDoc_RepPr_Local.SelectNodes(StringTable.ReadString(29024))

                    strShortName = xmlEl_prog.GetAttribute(StringTable.ReadString(29009))
                    If Not arrListData.ContainsKey(strShortName) Then
                        strFullProgname = xmlEl_prog.GetAttribute(StringTable.ReadString(29061))
                        ' A failing Add here is reported on the console and the loop goes on with
                        ' the next entry.
                        Try
                            objItem = objLV.Items.Add(xmlEl_prog.GetAttribute(StringTable.ReadString(29009)),
                                                      xmlEl_prog.GetAttribute(StringTable.ReadString(20386)), strFullProgname)
                        Catch ex As Exception
                            Console.WriteLine(strFullProgname & StringTable.ReadString(27606))
                        End Try
                    End If
                    intLevel = intLevel + 1
                Next
            Else
                ' SortedList enumerates its keys in sorted order, so the items appear sorted by
                ' key.
                For Each strShortName In arrListData.Keys
                    xmlEl_prog = arrListData(strShortName)
                    strFullProgname = xmlEl_prog.GetAttribute(StringTable.ReadString(29061))
                    objItem = objLV.Items.Add(strShortName, xmlEl_prog.GetAttribute(StringTable.ReadString(20386)), strFullProgname)
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub


#Region "properties"
    ''' <summary>
    ''' Gets or sets the name kept in RepPrScriptName; the initial value comes from StringTable.
    ''' </summary>
    Friend Property FileName() As String
        Get
            Return Me.RepPrScriptName
        End Get

        Set(ByVal Value As String)
            Me.RepPrScriptName = Value
        End Set
    End Property
#End Region


#Region "Dispose"
    ''' <summary>
    ''' Set by Dispose(Boolean) so repeated Dispose calls do no further work.
    ''' </summary>
    Private disposedValue As Boolean        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Dropping the references lets the documents be collected. Later lookups then throw
        ' NullReferenceException inside their Try blocks and return their empty or placeholder
        ' defaults.
        If Not Me.disposedValue Then
            If disposing Then
                Me.xmlDoc_RepPr = Nothing
                Me.xmlDoc_RepPr_Local = Nothing
                Me.xmlDoc_AppMsg = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Public entry point of IDisposable; it runs the managed cleanup path once and tells the GC no
    ''' finalization is needed.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
