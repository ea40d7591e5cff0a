' Builds and keeps a cache of one source file's code-model elements (namespaces, classes, modules,
' structures, interfaces, delegates, functions, properties and events) with their line positions,
' in a SortedList keyed by start line. RebuildCache is the entry point: when the file differs from
' the one last cached, it clears the list, opens the document and hands each top-level element to
' ResolveMemberData. ResolveMemberData recurses into container elements and adds one
' CodeElementInfo per element. When a start line is already taken, GetCodeElement4RowObjFindBorder
' searches the active document's text for another line to key the entry by. Entries exposes the
' finished list, FindElementLineRange works out a line range in a type's header area, and
' EnumerateProjectItem4CodeElements totals line counts over a tree of nodes.
Imports EnvDTE
Imports EnvDTE80
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports App

Namespace VScodePrint
''' <summary>
''' Holds the member cache for one project item at a time. The cache stays as it is until
''' RebuildCache is called for a file whose name differs from m_ProjectItemName.
''' </summary>
Public Class clsProjectItemMembers
    Const strModuleName As String = "clsProjectItemMembers"
    ''' <summary>
    ''' Maps an element's start line (Integer) to its FormatCommand.CodeElementInfo. SortedList
    ''' keeps entries in line order and throws on a second Add for the same line, so
    ''' ResolveMemberData checks ContainsKey before each Add.
    ''' </summary>
    Private m_htMembers As New SortedList
    ''' <summary>
    ''' Replaced on every RebuildCache call and used there to show status text during a rebuild.
    ''' </summary>
    Private m_ProgressForm As ProgressForm
    ''' <summary>
    ''' File name of the item the cache was last built for. RebuildCache compares against it to
    ''' decide whether the list must be rebuilt.
    ''' </summary>
    Private m_ProjectItemName As String

    ''' <summary>
    ''' Given a code type, returns a line range through the ByRef pair. intStartPos starts at the
    ''' type's StartPoint line and intEndPos at the lowest StartPoint line among its function and
    ''' property members. The range is then narrowed by three steps in order: a scan for a directive
    ''' line, a brace scan for C#, and a one-line trim at each end. Errors are logged, and the ByRef
    ''' values keep whatever they held when the failure happened.
    ''' </summary>
    Friend Sub FindElementLineRange(ByVal objCodeElement As CodeElement, ByRef intStartPos As Integer, ByRef intEndPos As Integer)
        Dim strWork As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27744), StringTable.ReadString(36124), "")
            Dim objCodeType As EnvDTE.CodeType
            Dim objCodeFunc As EnvDTE.CodeFunction = Nothing
            Dim objCodeProp As EnvDTE.CodeProperty = Nothing
            Dim objRealPt As EditPoint
            Dim objCodeElem As CodeElement = Nothing
            ' Only code types get a range. For any other element both ByRef values come back
            ' exactly as passed in.
            If objCodeElement.IsCodeType = True Then
                objCodeType = CType(objCodeElement, CodeType)
                intStartPos = objCodeElement.StartPoint.Line
                ' find top of functions support attributes and xml doc
                intEndPos = 999999
                ' Only functions and properties lower intEndPos; fields, nested types and other
                ' members are passed over. The loop variable still ends on the last member of any
                ' kind. If there is no function or property member, intEndPos stays 999999.
                For Each objCodeElem In objCodeType.Members
                    If objCodeElem.Kind = vsCMElement.vsCMElementFunction Then
                        objCodeFunc = CType(objCodeElem, CodeFunction)
                        If intEndPos > objCodeElem.StartPoint.Line Then
                            intEndPos = objCodeElem.StartPoint.Line
                        End If
                    ElseIf objCodeElem.Kind = vsCMElement.vsCMElementProperty Then
                        objCodeProp = CType(objCodeElem, CodeProperty)
                        If objCodeElem.StartPoint.Line < intEndPos Then
                            intEndPos = objCodeElem.StartPoint.Line
                        End If
                    End If
                Next
                ' GetLines takes absolute document line numbers, so an edit point made from any
                ' member of the type can read the type's own lines. The loop variable here holds
                ' the last member visited.
                objRealPt = objCodeElem.StartPoint.CreateEditPoint()
                Dim strAllText As String = ""
                For intStartPos = intStartPos To intEndPos
                    ' GetLines(n, n + 1) returns the text of line n alone, so each pass tests
                    ' exactly one line.
                    strAllText = objRealPt.GetLines(intStartPos, intStartPos + 1)
                    ' Only lines whose first non-blank character is "<" or "#" can match.
                    ' The last group is the word that follows it, which the Select below compares.
                    Dim myMatches As MatchCollection = Regex.Matches(strAllText, "^\s*(<|#)(\w+)", RegexOptions.IgnoreCase)
                    ' Exit For inside the For Each only leaves the match loop, so this flag
                    ' carries the stop out to the line loop.
                    Dim blnNeedExit As Boolean = False
                    For Each m As Match In myMatches
                        If m.Groups.Count > 1 Then
                            Dim strLastGroupValue As String = ""
                            Dim objg As Group = m.Groups(m.Groups.Count - 1)
                            strLastGroupValue = objg.Value
                            ' ToLower makes the word test case-insensitive, so both '#If' and
                            ' '#if' stop the scan. A matched line whose word is not one of these
                            ' three lets the scan go on to the next line.
                            Select Case strLastGroupValue.ToLower
                                Case "if", "ifdef", "compilersymbol"
                                    blnNeedExit = True
                                    Exit For
                            End Select
                        End If
                    Next
                    If blnNeedExit = True Then
                        Exit For
                    End If
                Next
                ' For C#, the start moves down from the line found above until it reaches a line
                ' containing '{'. When the loop begins, strAllText already holds the line at
                ' intStartPos. Example: a directive on 14 and '{' on 16 give intStartPos 16 before
                ' the trim. After a full directive scan, intStartPos is already past intEndPos, so
                ' this loop does not run.
                If objCodeElem.Language = FormatCommand.LanguageCSharp Then
                    Do While intStartPos <= intEndPos
                        If strAllText.IndexOf("{") >= 0 Then
                            Exit Do
                        End If
                        intStartPos = intStartPos + 1
                        strAllText = objRealPt.GetLines(intStartPos, intStartPos + 1)
                    Loop
                End If
                ' Drops one line at each end: the directive or brace line at the top and the first
                ' member's own line at the bottom. Continuing the example (not C#): 14 and 20
                ' become 15 and 19. When the scan found no directive, the start becomes intEndPos
                ' + 2, so the returned start is greater than the returned end.
                intStartPos = intStartPos + 1
                intEndPos = intEndPos - 1
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, strWork)
        End Try
    End Sub

    ''' <summary>
    ''' Records objCodeElement as a CodeElementInfo entry in m_htMembers keyed by start line. It
    ''' then recurses into the members of namespaces, classes, modules and structures. An element is
    ''' stored only if its ProjectItem name equals objProjectItem's name; otherwise it is skipped
    ''' with its whole subtree. A parent is added before its members, so a member that shares its
    ''' parent's start line is the one that takes the collision path. Each recursive call has its
    ''' own Try, so a failing element is logged without stopping its siblings.
    ''' </summary>
    Private Sub ResolveMemberData(ByVal objCodeElement As CodeElement, ByVal objProjectItem As ProjectItem)
        Dim strWork As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27744), StringTable.ReadString(36306), "")
            Dim objMembers As CodeElements = Nothing
            Dim objCodeElem As CodeElement
            ' create row object
            Dim clsMem As FormatCommand.CodeElementInfo
            Dim strWorkProjItmName As String
            Dim strCodeElementType As String = "__"
            Dim objProject As Project
            Dim objRowProjectItem As EnvDTE.ProjectItem = Nothing
            Dim objCodeNamespace As CodeNamespace
            Dim objCodeFunc As EnvDTE.CodeFunction
            Dim objCodeProp As EnvDTE.CodeProperty
            Dim varDelegate As EnvDTE.CodeDelegate
            If objCodeElement Is Nothing Then Exit Sub
            ' Reading ProjectItem can throw. The error is swallowed and objRowProjectItem stays
            ' Nothing, which makes the check below skip the element.
            Try
                objRowProjectItem = objCodeElement.ProjectItem
            Catch ex As Exception
            End Try
            ' check project
            If Not objProjectItem Is Nothing And Not objRowProjectItem Is Nothing Then
                ' Items are compared by Name only, so two items with the same file name in
                ' different folders or projects both pass.
                If objProjectItem.Name = objRowProjectItem.Name Then
                    ' This Try covers one element's case. If an exception happens part way
                    ' through, the entry may not be added or the element's members may not be
                    ' visited; the error is logged here.
                    Try
                        ' Kinds without a Case here, such as variables or enums, produce no entry
                        ' and are not descended into.
                        Select Case objCodeElement.Kind
                            Case EnvDTE.vsCMElement.vsCMElementNamespace
                                objCodeNamespace = CType(objCodeElement, CodeNamespace)
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = objCodeNamespace.Name
                                clsMem.intStartLine = objCodeNamespace.StartPoint.Line
                                clsMem.intEndLine = objCodeNamespace.EndPoint.Line
                                clsMem.intCodeElementKind = objCodeNamespace.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeNamespace.ProjectItem)
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = objCodeNamespace
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeNamespace.ProjectItem).Name
                                clsMem.strDocumentName = objCodeNamespace.ProjectItem.Name
                                ' The list is keyed by start line and SortedList.Add throws on a
                                ' duplicate key, so a second element on a line already taken is
                                ' not stored. Instead, a fresh entry with start line -1 goes to
                                ' GetCodeElement4RowObjFindBorder and is added under the line it
                                ' returns, if that key is still free.
                                ' The fresh entry starts as a copy of clsMem, so the search and the
                                ' stored entry keep the element's name, kind and other data.
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    ' Two colliding elements that both find no matching line both
                                    ' come back with -1, so only the first of them is stored.
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                                ' Members are visited only after this entry is stored, so their
                                ' keys are checked against a list that already holds the
                                ' namespace's start line.
                                objMembers = objCodeNamespace.Members
                                For Each objCodeElem In objMembers
                                    ResolveMemberData(objCodeElem, objProjectItem)
                                Next objCodeElem
                            ' Classes record two start lines: the StartPoint line, used as the
                            ' key, and the header line including attributes. This lets callers
                            ' include attributes and XML doc blocks. Unlike the other kinds,
                            ' FullName is not set here.
                            Case EnvDTE.vsCMElement.vsCMElementClass
                                Dim objCodeClass As EnvDTE.CodeClass = CType(objCodeElement, CodeClass)
                                clsMem = New FormatCommand.CodeElementInfo
                                Dim intNameStartPos As Integer
                                Dim intRealStartPos As Integer
                                Dim objPT As EnvDTE.EditPoint = objCodeElement.StartPoint.CreateEditPoint
                                intNameStartPos = objPT.Line
                                intRealStartPos = objPT.Line
                                Try
                                    ' If GetStartPoint with vsCMPartHeaderWithAttributes throws,
                                    ' intRealStartPos keeps the StartPoint line.
                                    objPT.MoveToPoint(objCodeClass.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes))
                                    intRealStartPos = objPT.Line
                                Catch ex As Exception
                                End Try
                                clsMem.strItemName = objCodeClass.Name
                                clsMem.intStartLine = intNameStartPos ' без атрибутов и xml - блоков
                                clsMem.intEndLine = objCodeClass.EndPoint.Line
                                clsMem.intRealStartLine = intRealStartPos ' с атрибутами и xml - блоками
                                clsMem.intCodeElementKind = objCodeClass.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeClass.ProjectItem)
                                clsMem.objCodeElement = objCodeClass
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeClass.ProjectItem).Name
                                clsMem.strDocumentName = objCodeClass.ProjectItem.Name
                                ' Same line-key collision handling as in the namespace case.
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                                objMembers = objCodeClass.Members
                                For Each objCodeElem In objMembers
                                    ResolveMemberData(objCodeElem, objProjectItem)
                                Next objCodeElem
                            ' Modules are read through the CodeClass interface. They are keyed and
                            ' recursed like classes, but get FullName and no separate
                            ' header-with-attributes line.
                            Case EnvDTE.vsCMElement.vsCMElementModule
                                Dim objCodeClass As EnvDTE.CodeClass = CType(objCodeElement, CodeClass)
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = objCodeClass.Name
                                clsMem.intStartLine = objCodeClass.StartPoint.Line
                                clsMem.intEndLine = objCodeClass.EndPoint.Line
                                clsMem.intCodeElementKind = objCodeClass.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeClass.ProjectItem)
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = objCodeClass
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeClass.ProjectItem).Name
                                clsMem.strDocumentName = objCodeClass.ProjectItem.Name
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                                objMembers = objCodeClass.Members
                                For Each objCodeElem In objMembers
                                    ResolveMemberData(objCodeElem, objProjectItem)
                                Next objCodeElem
                            ' Structures are handled like modules: a single start line as key,
                            ' then recursion into their members.
                            Case EnvDTE.vsCMElement.vsCMElementStruct
                                Dim objCodeStruct As EnvDTE.CodeStruct = CType(objCodeElement, CodeStruct)
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = objCodeStruct.Name
                                clsMem.intStartLine = objCodeStruct.StartPoint.Line
                                clsMem.intEndLine = objCodeStruct.EndPoint.Line
                                clsMem.intCodeElementKind = objCodeStruct.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeStruct.ProjectItem)
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = objCodeStruct
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeStruct.ProjectItem).Name
                                clsMem.strDocumentName = objCodeStruct.ProjectItem.Name
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                                objMembers = objCodeStruct.Members
                                For Each objCodeElem In objMembers
                                    ResolveMemberData(objCodeElem, objProjectItem)
                                Next objCodeElem
                            ' Interfaces are stored, but their members are not visited, so
                            ' interface methods and properties get no entries of their own.
                            Case EnvDTE.vsCMElement.vsCMElementInterface
                                Dim objCodeInterface As CodeInterface = CType(objCodeElement, CodeInterface)
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = objCodeInterface.Name
                                clsMem.intStartLine = objCodeInterface.StartPoint.Line
                                clsMem.intEndLine = objCodeInterface.EndPoint.Line
                                clsMem.intCodeElementKind = objCodeInterface.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeInterface.ProjectItem)
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = objCodeInterface
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeInterface.ProjectItem).Name
                                clsMem.strDocumentName = objCodeInterface.ProjectItem.Name
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                            ' Delegates are stored as a single entry with no recursion.
                            Case EnvDTE.vsCMElement.vsCMElementDelegate
                                varDelegate = CType(objCodeElement, CodeDelegate)
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = varDelegate.Name
                                clsMem.intStartLine = varDelegate.StartPoint.Line
                                clsMem.intEndLine = varDelegate.EndPoint.Line
                                clsMem.intCodeElementKind = varDelegate.Kind
                                objProject = FormatCommand.GetContainingProject(varDelegate.ProjectItem)
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = varDelegate
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(varDelegate.ProjectItem).Name
                                clsMem.strDocumentName = varDelegate.ProjectItem.Name
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                            ' Functions record three lines: the StartPoint line as key, the header
                            ' including attributes in intRealStartLine, and the start of the body
                            ' in intStartTextBodyPos. When a GetStartPoint call throws, that
                            ' position falls back to the one before it.
                            Case EnvDTE.vsCMElement.vsCMElementFunction
                                Dim strAttrTextBody As String = ""
                                Dim intPtTextBody As Integer = -1
                                Dim varPT As EnvDTE.EditPoint = objCodeElement.StartPoint.CreateEditPoint()
                                Dim intRealStartPos As Integer = varPT.Line
                                Dim intNameStartPos As Integer = varPT.Line
                                objCodeFunc = CType(objCodeElement, CodeFunction)
                                Dim objPT4function As EnvDTE.TextPoint
                                Try
                                    objPT4function = objCodeFunc.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes)
                                    varPT.MoveToPoint(objPT4function)
                                    intRealStartPos = varPT.Line
                                Catch ex As Exception
                                End Try
                                ' If the body point below cannot be read, intPtTextBody keeps the
                                ' line varPT last moved to. That is the header-with-attributes
                                ' line, or the StartPoint line if the header lookup also failed.
                                intPtTextBody = varPT.Line
                                Try
                                    varPT.MoveToPoint(objCodeFunc.GetStartPoint(vsCMPart.vsCMPartBody))
                                    intPtTextBody = varPT.Line
                                Catch ex As Exception
                                End Try
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = objCodeFunc.Name
                                ' intStartLine gets the StartPoint line and intRealStartLine the
                                ' header line with attributes, the same meaning the class case
                                ' uses. The StartPoint line is also the list key.
                                clsMem.intStartLine = intNameStartPos
                                clsMem.intRealStartLine = intRealStartPos
                                clsMem.intEndLine = objCodeFunc.EndPoint.Line
                                clsMem.intStartTextBodyPos = intPtTextBody
                                clsMem.intCodeElementKind = objCodeFunc.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeFunc.ProjectItem)
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = objCodeFunc
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeFunc.ProjectItem).Name
                                clsMem.strDocumentName = objCodeFunc.ProjectItem.Name
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                            ' Properties use the same three-line scheme as functions, with the
                            ' same fallbacks from body to header to StartPoint.
                            Case EnvDTE.vsCMElement.vsCMElementProperty
                                Dim intNameStartPos As Integer
                                Dim intRealStartPos As Integer
                                Dim intTextBodyPos As Integer
                                intTextBodyPos = -1
                                objCodeProp = CType(objCodeElement, EnvDTE.CodeProperty)
                                Dim objPT As EnvDTE.EditPoint = objCodeElement.StartPoint.CreateEditPoint
                                intRealStartPos = objPT.Line
                                intNameStartPos = objPT.Line
                                Try
                                    objPT.MoveToPoint(objCodeProp.GetStartPoint(vsCMPart.vsCMPartHeaderWithAttributes))
                                    intRealStartPos = objPT.Line
                                Catch ex As Exception
                                End Try
                                ' The body position starts from where objPT now stands, so a
                                ' failed body lookup leaves it on the header line, or on the
                                ' StartPoint line if both lookups failed.
                                intTextBodyPos = objPT.Line
                                Try
                                    objPT.MoveToPoint(objCodeProp.GetStartPoint(vsCMPart.vsCMPartBody))
                                    intTextBodyPos = objPT.Line
                                Catch ex As Exception
                                End Try
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = objCodeProp.Name
                                clsMem.intRealStartLine = intRealStartPos
                                clsMem.intStartLine = intNameStartPos
                                clsMem.intEndLine = objCodeProp.EndPoint.Line
                                clsMem.intStartTextBodyPos = intTextBodyPos
                                clsMem.intCodeElementKind = objCodeProp.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeProp.ProjectItem)
                                Try
                                    strWorkProjItmName = objProject.Properties.Item("PufferExt").Value.ToString
                                Catch ex As Exception
                                    strWorkProjItmName = ""
                                End Try
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = objCodeProp
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeProp.ProjectItem).Name
                                clsMem.strDocumentName = objCodeProp.ProjectItem.Name
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                            ' Events try only the body point. If it succeeds, the key and
                            ' intStartTextBodyPos both become the body line; if it throws, both
                            ' stay on the StartPoint line. intRealStartLine is not set for events.
                            Case EnvDTE.vsCMElement.vsCMElementEvent
                                Dim intNameStartPos As Integer
                                Dim intRealStartPos As Integer
                                intRealStartPos = -1
                                Dim objPT As EnvDTE.EditPoint = objCodeElement.StartPoint.CreateEditPoint
                                intNameStartPos = objPT.Line
                                intRealStartPos = objPT.Line
                                Try
                                    objPT.MoveToPoint(objCodeElement.GetStartPoint(vsCMPart.vsCMPartBody))
                                    intRealStartPos = objPT.Line
                                    intNameStartPos = objPT.Line
                                Catch ex As Exception
                                End Try
                                clsMem = New FormatCommand.CodeElementInfo
                                clsMem.strItemName = objCodeElement.Name
                                clsMem.intStartLine = intNameStartPos
                                clsMem.intEndLine = objCodeElement.EndPoint.Line
                                clsMem.intStartTextBodyPos = intRealStartPos
                                clsMem.intCodeElementKind = objCodeElement.Kind
                                objProject = FormatCommand.GetContainingProject(objCodeElement.ProjectItem)
                                Try
                                    strWorkProjItmName = objProject.Properties.Item("PufferExt").Value.ToString
                                Catch ex As Exception
                                    strWorkProjItmName = ""
                                End Try
                                clsMem.FullName = FormatCommand.BuildMethodSignature(objProject, objCodeElement)
                                clsMem.objCodeElement = objCodeElement
                                clsMem.strProjectItemName = FormatCommand.GetContainingProject(objCodeElement.ProjectItem).Name
                                clsMem.strDocumentName = objCodeElement.ProjectItem.Name
                                If m_htMembers.ContainsKey(clsMem.intStartLine) Then
                                    Dim cf As New FormatCommand.CodeElementInfo
                                    cf = clsMem
                                    cf.intStartLine = -1
                                    GetCodeElement4RowObjFindBorder(cf)
                                    If Not m_htMembers.ContainsKey(cf.intStartLine) Then
                                        m_htMembers.Add(cf.intStartLine, cf)
                                    End If
                                Else
                                    m_htMembers.Add(clsMem.intStartLine, clsMem)
                                End If
                        End Select
                    Catch ex As Exception
                        FormatCommand.LogError(ex, strWork)
                    End Try
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, strWork)
        End Try
    End Sub

    ''' <summary>
    ''' Searches the active document's text for a line that names cf's item and kind, then writes
    ''' that line to cf.intStartLine and a closing line to cf.intEndLine. The kind word is the part
    ''' of the vsCMElement member name that follows a string-table marker. A line matches when it
    ''' contains the item name and also the kind word with a space on each side. If no line matches,
    ''' intStartLine stays at the -1 the caller set, and the caller stores the entry under key -1.
    ''' </summary>
    Private Sub GetCodeElement4RowObjFindBorder(ByRef cf As FormatCommand.CodeElementInfo)
        Dim strWork As String = ""
        FormatCommand.Logger.BeginAction(StringTable.ReadString(27744), StringTable.ReadString(36376), "")
        Dim objCodeElements As CodeElements
        Dim objCodeElem As CodeElement
        Dim objRealPt As EditPoint
        Dim strProbeText As String = ""
        Dim strCodeElementType As String
        Dim objStartPt As EditPoint
        Dim intProbeLineNo As Integer
        Dim strCodeLine As String
        Dim iCodLnNo As Integer
        Try
            ' The lines searched come from FormatCommand.ActiveProjectItem, not from the item
            ' ResolveMemberData is walking.
            If Not FormatCommand.ActiveProjectItem.FileCodeModel Is Nothing Then
                objCodeElements = FormatCommand.ActiveProjectItem.FileCodeModel.CodeElements
                If objCodeElements Is Nothing Then
                ElseIf objCodeElements.Count > 0 Then
                    Try
                        For Each objCodeElem In objCodeElements
                            objRealPt = objCodeElem.StartPoint.CreateEditPoint
                            For iCodLnNo = 1 To objCodeElem.EndPoint.Line
                                ' The kind word depends only on cf.intCodeElementKind, so it gives
                                ' the same value on every pass.
                                strCodeElementType = FormatCommand.GetTextAfter(System.Enum.GetName(GetType(vsCMElement), cf.intCodeElementKind), StringTable.ReadString(36427))
                                strProbeText = FormatCommand.GetLineWithoutIndent(objRealPt, iCodLnNo, -1)
                                ' Both tests are plain substring checks. A line with a longer name
                                ' that contains cf.strItemName, or a comment naming it, also
                                ' matches if it holds the kind word.
                                If InStr(strProbeText, cf.strItemName) > 0 And InStr(strProbeText, " " & strCodeElementType & " ") > 0 Then
                                    ' get start position from type or name
                                    objStartPt = objRealPt
                                    ' objStartPt refers to the same edit point as objRealPt.
                                    ' GetLines below uses absolute line numbers, so moving it does
                                    ' not change which lines are read.
                                    cf.intStartLine = iCodLnNo
                                    objStartPt.MoveToLineAndOffset(iCodLnNo, 1)
                                    ' Looks forward from the matched line for the first line that,
                                    ' once trimmed, starts with a string-table prefix followed by
                                    ' the kind word; that line becomes cf.intEndLine. If no such
                                    ' line appears before the element's end line, cf.intEndLine
                                    ' keeps its earlier value.
                                    For intProbeLineNo = iCodLnNo To objCodeElem.EndPoint.Line
                                        strCodeLine = objStartPt.GetLines(intProbeLineNo, intProbeLineNo + 1)
                                        If strCodeLine.Trim.StartsWith(StringTable.ReadString(36450) & strCodeElementType) Then
                                            cf.intEndLine = intProbeLineNo
                                            Exit For
                                        End If
                                    Next intProbeLineNo
                                End If
                            Next iCodLnNo
                        Next objCodeElem
                    Catch ex As Exception
                        ' Errors during the scan are shown in a message box rather than logged.
                        ' Errors outside the scan are caught by the outer Try and dropped without
                        ' any message.
                        MsgBox(ex.Message, MsgBoxStyle.MsgBoxSetForeground)
                    End Try
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_htMembers for objProjectItem, unless that file is the one last cached; then the
    ''' existing entries are kept and nothing is read. A Nothing item, or one without a file code
    ''' model, returns at once and leaves the old cache and m_ProjectItemName in place. A rebuild
    ''' writes StatusMessage on objProgressForm, before and after the walk.
    ''' </summary>
    Friend Sub RebuildCache(ByVal objProjectItem As EnvDTE.ProjectItem, _
                            ByVal objTreeLoader As SolutionTreeLoader, _
                            ByVal objProgressForm As ProgressForm)
        Dim strWork As String = ""
        ' Stored before any check, so the form is replaced even when the call returns early.
        m_ProgressForm = objProgressForm
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(27744), StringTable.ReadString(36459), "")
            Dim blnWasAlreadyOpen As Boolean = False
            If objProjectItem Is Nothing Then
                Exit Sub
            ElseIf objProjectItem.FileCodeModel Is Nothing Then
                Exit Sub
            End If
            ' The cache key is the item's file name. m_ProjectItemName is updated only near the
            ' end, so an exception that reaches the outer Catch leaves the old name, and the next
            ' call rebuilds again.
            If m_ProjectItemName <> FormatCommand.GetProjectItemFileName(objProjectItem) Then
                ' Clearing first means entries from the previous file never mix with the new one,
                ' even if the walk below fails part way.
                m_htMembers.Clear()
                m_ProgressForm.StatusMessage = "Resolve member element"
                Dim objCodeElement As CodeElement
                ' The document is opened for the walk. blnWasAlreadyOpen records whether it was
                ' open before, so only a window opened here is closed afterwards.
                Dim objDocumentWindow As Window = FormatCommand.OpenDocumentWindow(objProjectItem, blnWasAlreadyOpen)
                ' enumarete code elements
                Try
                    ' Only top-level elements are passed in; ResolveMemberData reaches nested ones
                    ' by recursion. An error inside one element's call is logged within that call.
                    ' An error in the enumeration itself ends the walk and is logged here, keeping
                    ' the entries added so far.
                    Dim objElements As CodeElements = objProjectItem.FileCodeModel.CodeElements
                    If objElements Is Nothing Then
                    ElseIf objElements.Count > 0 Then
                        Try
                            For Each objCodeElement In objElements
                                ResolveMemberData(objCodeElement, objProjectItem)
                            Next objCodeElement
                        Catch ex As Exception
                            FormatCommand.LogError(ex, strWork)
                        End Try
                    End If
                Catch ex As Exception
                End Try

                ' Set even when the walk hit an error, because those exceptions were already
                ' caught above. A partial cache for this file is then kept until a different file
                ' is requested.
                m_ProjectItemName = FormatCommand.GetProjectItemFileName(objProjectItem)
                m_ProgressForm.StatusMessage = ""

                ' A window this method opened is closed with vsSaveChangesNo, so closing it never
                ' prompts or writes the file.
                If blnWasAlreadyOpen = False Then
                    If Not objDocumentWindow Is Nothing Then
                        objDocumentWindow.Close(vsSaveChanges.vsSaveChangesNo)
                    End If
                End If
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, strWork)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and adds LineNumber from each node's properties to rowCounter,
    ''' skipping values of -1. Children whose Tag is Nothing are passed objCode2 in place of their
    ''' own properties. Example: a node with LineNumber 3 whose Tag-bearing children carry 5 and -1
    ''' adds 8.
    ''' </summary>
    Private Sub EnumerateProjectItem4CodeElements(ByVal objTreeNode As TreeNode, _
                                                    ByVal objCode As FormatCommand.ControlProperties, _
                                                    ByRef rowCounter As Integer)
        Dim objCode2 As FormatCommand.ControlProperties
        If Not objCode.LineNumber = -1 Then
            rowCounter += objCode.LineNumber
        End If
        Dim objTreeNode2 As TreeNode
        ' rowCounter is ByRef through every level, so all nodes add into the caller's one total.
        For Each objTreeNode2 In objTreeNode.Nodes
            EnumerateProjectItem4CodeElements(objTreeNode2, _
                                            CType(If(objTreeNode2.Tag Is Nothing, objCode2, objTreeNode2.Tag), FormatCommand.ControlProperties), rowCounter)
        Next
    End Sub

    ''' <summary>
    ''' Returns the live list, not a copy, so changes made through it alter the cache itself.
    ''' Entries come out ordered by start line, with any -1 key first.
    ''' </summary>
    Friend ReadOnly Property Entries() As SortedList
        Get
            Return m_htMembers
        End Get
    End Property
End Class
End Namespace
