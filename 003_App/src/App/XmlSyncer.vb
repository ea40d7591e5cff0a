' Copies attribute values from a target XML file into a master XML document loaded from the
' assembly-relative path, then saves the result to a separate output file. SyncFiles loads both
' documents into the shared fields and selects a starting list from each with the same XPath.
' CompareDocuments then walks the master tree recursively. Ordinary nodes are matched to the
' target by a path of node names and updated by UpdateNodeAttributes, which raises
' AttributeChanged. Leaf reference elements are matched by a key attribute instead, and only a
' fixed set of their attributes is copied. ReadVersion stands apart and reads one attribute.
Imports System.Xml

Namespace App

    Friend Class XmlSyncer
#Region "Constructor"
        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()

        End Sub
#End Region '"Constructor"


#Region "Global Object Declaration"
        ''' <summary>
        ''' Read once when the instance is created and passed as the module label to every
        ''' BeginAction log call in this class.
        ''' </summary>
        Private ModuleName As String = StringTable.ReadString(37310)
        ''' <summary>
        ''' Replaced on each SyncFiles call and set to Nothing when the master fails to load. It is
        ''' edited in memory and written only to the output file.
        ''' </summary>
        Private masterDocument As New XmlDocument
        ''' <summary>
        ''' Shared with UpdateNodeAttributes, which reads this field rather than a parameter, so
        ''' SyncFiles must load it before CompareDocuments runs.
        ''' </summary>
        Private targetDocument As New XmlDocument
#End Region '"Global Object Declaration"

#Region "Event Definition"
        ''' <summary>
        ''' 属性值更新事件
        ''' </summary>
        Friend Event AttributeChanged As AttributeChangedHandler
#End Region

#Region "Private Function"

        ''' <summary>
        ''' Copies into the master node each attribute value that the target node at the same name
        ''' path also has, but with a different value. Attributes present only in the target are not
        ''' added, and those present only in the master are left alone. Any exception is logged here
        ''' and not passed on, so CompareDocuments still counts the node as succeeded.
        ''' </summary>
        Private Sub UpdateNodeAttributes(ByVal node As XmlNode, ByVal nodePath As String)
            Dim errorMessage As String = ""
            Try

                FormatCommand.Logger.BeginAction(ModuleName, StringTable.ReadString(36583), "")

                If node Is Nothing Then
                    Console.WriteLine(String.Format(StringTable.ReadString(36618), StringTable.ReadString(36583), nodePath))
                    Exit Sub
                End If

                ' Text, comment and other non-element nodes have no attribute collection, so leaf
                ' text nodes reached from CompareDocuments stop here.
                If node.Attributes Is Nothing Then
                    Console.WriteLine(String.Format(StringTable.ReadString(36723), StringTable.ReadString(36583), node, nodePath))
                    Exit Sub
                End If

                For Each attribute As Xml.XmlAttribute In node.Attributes
                    If targetDocument Is Nothing Then
                        Console.WriteLine(String.Format(StringTable.ReadString(36820), StringTable.ReadString(36583), node, nodePath))
                        Continue For
                    End If

                    ' The lookup is repeated for every attribute. Because the path holds names
                    ' without positions, SelectSingleNode returns the first match. For example,
                    ' with two master item siblings under one list, both are compared against the
                    ' first target item.
                    Dim targetNode As XmlNode = SelectNode(targetDocument, nodePath)
                    If targetNode Is Nothing Then
                        Console.WriteLine(String.Format(StringTable.ReadString(36937), StringTable.ReadString(36583), targetNode, nodePath))
                        Continue For
                    End If

                    ' The target node must be an element. Any other node type makes this
                    ' conversion throw, and the Catch ends the update for this node.
                    Dim targetElement As XmlElement = targetNode

                    If targetElement.HasAttribute(attribute.Name) Then

                        ' Direction is target to master: newValue comes from the target element,
                        ' oldValue is the master's current value.
                        Dim newValue As String = targetElement.Attributes(attribute.Name).Value.ToString
                        Dim oldValue As String = attribute.Value

                        ' The event fires after the master value is replaced, even if the sync
                        ' later fails and the output is never saved.
                        If oldValue <> newValue Then
                            Console.WriteLine(String.Format(StringTable.ReadString(37004), oldValue, newValue, attribute.Name))
                            'update
                            node.Attributes(attribute.Name).Value = newValue

                            'arise the event
                            RaiseEvent AttributeChanged(nodePath, attribute.Name, oldValue, newValue)
                        End If
                    End If


                Next

            Catch ex As Exception
                FormatCommand.LogError(ex, errorMessage)
            End Try
        End Sub

        ''' <summary>
        ''' 比较两个XmlDocument的Attribute
        ''' </summary>
        ''' <param name="sourceDocument">作为源文件的XmlDocument</param>
        ''' <param name="compareDocument">作为比较的目标文件XmlDocument</param>
        ''' <param name="sourceNodes">源文件中所有的XmlNode</param>
        ''' <param name="compareNodes">目标文件中所有的XmlNode</param>
        ''' <returns>True表示成功比较，False表示失败</returns>
        Private Function CompareDocuments(ByVal sourceDocument As XmlDocument, ByVal compareDocument As XmlDocument, ByVal sourceNodes As XmlNodeList, ByVal compareNodes As XmlNodeList) As Boolean
            Dim nodePath As String
            Dim errorMessage As String = ""
            nodePath = ""
            Dim failed As Boolean = False
            ' referencesSynced is local, so the whole-document reference pass runs once per sibling
            ' list that holds a leaf reference element, not once per document. Later passes find
            ' equal values and write nothing.
            Dim referencesSynced As Boolean = False
            Try

                FormatCommand.Logger.BeginAction(ModuleName, StringTable.ReadString(37053), "")

                ' When either document is Nothing the loop is skipped and the function reports
                ' success.
                If Not sourceDocument Is Nothing And Not compareDocument Is Nothing Then
                    '遍历sourceNodes
                    For Each node As XmlNode In sourceNodes
                        FormatCommand.ProcessMessages()
                        ' Nodes with children, including elements whose only child is text, are
                        ' updated themselves and then recursed into. A child failure marks this
                        ' level failed, but the loop goes on with the next sibling.
                        If node.HasChildNodes Then
                            nodePath = ""
                            GetNodePath(sourceDocument, node, nodePath)
                            UpdateNodeAttributes(node, nodePath)

                            'sub 
                            If CompareDocuments(sourceDocument, compareDocument, node.ChildNodes, compareNodes) = False Then
                                failed = True
                            End If
                        Else

                            nodePath = ""
                            GetNodePath(sourceDocument, node, nodePath)

                            ' Only a leaf reference element starts the keyed pass. A reference
                            ' element with children takes the path branch above.
                            If node.Name = StringTable.ReadString(37068) Then
                                If referencesSynced = False Then
                                    referencesSynced = True
                                    ' The keyed pass covers every reference element at any depth
                                    ' in either document, not just this sibling list.
                                    Dim sourceReferences As XmlNodeList = GetReferenceNodes(sourceDocument)
                                    Dim compareReferences As XmlNodeList = GetReferenceNodes(compareDocument)

                                    If Not compareReferences Is Nothing And Not sourceReferences Is Nothing Then
                                        For Each sourceElement As XmlElement In sourceReferences
                                            FormatCommand.ProcessMessages()
                                            Dim referenceKey As String
                                            ' Every master reference element must carry the key
                                            ' attribute. Without it this line throws, and the
                                            ' Catch fails the sync, so nothing is written.
                                            referenceKey = sourceElement.Attributes(StringTable.ReadString(20386)).Value.ToString

                                            Dim relatedNode As XmlNode
                                            ' When no target element carries the key, the master
                                            ' element is left unchanged.
                                            relatedNode = FindNodeByKey(compareDocument, referenceKey)

                                            If Not relatedNode Is Nothing Then
                                                '遍历该XmlEmelent的所有Attributes
                                                For Each sourceAttribute As XmlAttribute In sourceElement.Attributes
                                                    ' Only the listed attribute names are copied; any
                                                    ' other attributes stay as they are in the master.
                                                    Select Case sourceAttribute.Name
                                                        Case StringTable.ReadString(35010), StringTable.ReadString(33417), StringTable.ReadString(35101), StringTable.ReadString(35110), StringTable.ReadString(35123), StringTable.ReadString(35027), StringTable.ReadString(35059)

                                                            ' The matched target node must be an element;
                                                            ' otherwise the conversion throws and the Catch
                                                            ' fails the whole sync.
                                                            Dim relatedElement As XmlElement = relatedNode
                                                            If relatedElement.HasAttribute(sourceAttribute.Name) Then
                                                                Dim newValue As String = relatedElement.Attributes(sourceAttribute.Name).Value.ToString
                                                                Dim oldValue As String = sourceAttribute.Value

                                                                If oldValue <> newValue Then
                                                                    Console.WriteLine(String.Format(StringTable.ReadString(37077), oldValue, newValue, sourceAttribute.Name, referenceKey))

                                                                    ' No AttributeChanged event is raised here, so
                                                                    ' subscribers hear only of the path-based changes.
                                                                    sourceElement.Attributes(sourceAttribute.Name).Value = newValue


                                                                End If

                                                            End If
                                                    End Select
                                                Next

                                            End If
                                        Next
                                    End If
                                End If

                            Else
                                ' Other leaves, such as empty elements and text nodes, are matched
                                ' by path like the nodes above.
                                UpdateNodeAttributes(node, nodePath)
                            End If
                        End If
                    Next

                End If
            Catch ex As Exception
                ' A failure at any level returns False to its caller, which marks itself failed in
                ' turn. SyncFiles then skips the save.
                FormatCommand.LogError(ex, errorMessage)
                failed = True
            End Try
            Return Not failed
        End Function

        ''' <summary>
        ''' 获取节点相对XML文件根节点的路径
        ''' </summary>
        ''' <param name="document">返回包含当前Node的XmlDocument</param>
        ''' <param name="node">将要比较的Node</param>
        ''' <param name="nodePath">返回相对XML文件根节点的相对路径</param>
        Private Sub GetNodePath(ByVal document As XmlDocument, ByVal node As XmlNode, ByRef nodePath As String)
            ' At the document node everything from the last separator onward is cut off. If the
            ' separator never occurs, LastIndexOf returns -1 and Substring throws.
            If node.NodeType = Xml.XmlNodeType.Document Then
                Dim separatorIndex As Integer = nodePath.LastIndexOf(StringTable.ReadString(23060))
                nodePath = nodePath.Substring(0, separatorIndex)
                Exit Sub
            End If
            nodePath = String.Format(StringTable.ReadString(37188), node.Name, nodePath)
            ' The node must reach the document through ParentNode. A node with no parent makes the
            ' next call read NodeType on Nothing and throw.
            GetNodePath(document, node.ParentNode, nodePath)
        End Sub

        Private Function GetReferenceNodes(ByVal document As XmlDocument) As XmlNodeList
            ' GetElementsByTagName matches at any depth, in document order.
            Return document.GetElementsByTagName(StringTable.ReadString(37068))
        End Function

        Private Function FindNodeByKey(ByVal document As XmlDocument, ByVal key As String) As XmlNode
            ' The key is placed straight into the XPath format, and only the first match is
            ' returned, so duplicate keys in the target all resolve to the first.
            Return document.SelectSingleNode(String.Format(StringTable.ReadString(37203), key))
        End Function
        Private Function SelectNode(ByVal document As XmlDocument, ByVal xpath As String) As XmlNode
            ' Returns Nothing when the path matches nothing, which callers treat as a missing
            ' node.
            Return document.SelectSingleNode(xpath)
        End Function

#End Region
#Region "Public Function"


        ''' <summary>
        ''' 比较其主XML与目标XML，如果发现属性不同，用目标文件的属性更新主XML并输出
        ''' </summary>
        ''' <param name="targetFile">作为目标的XML文件</param>
        ''' <param name="outputFile">输出的XML文件</param>
        Friend Function SyncFiles(ByVal targetFile As String, ByVal outputFile As String) As Boolean

            Dim errorMessage As String = ""
            Dim result As Boolean = False
            Try
                FormatCommand.Logger.BeginAction(ModuleName, StringTable.ReadString(37242), "")

                Try
                    ' A load failure is turned into Nothing so the message below can name the file
                    ' that failed.
                    masterDocument = New XmlDocument
                    masterDocument.Load(FormatCommand.GetAssemblyRelativePath())
                Catch ex As Exception
                    masterDocument = Nothing
                End Try
                If masterDocument Is Nothing Then
                    FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(37271)), FormatCommand.GetAssemblyRelativePath()), "", MsgBoxStyle.Critical)
                Else

                    Try
                        targetDocument = New XmlDocument
                        targetDocument.Load(targetFile)
                    Catch ex As Exception
                        targetDocument = Nothing
                    End Try

                    If targetDocument Is Nothing Then
                        FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(37271)), targetFile), "", MsgBoxStyle.Critical)
                    Else
                        ' Both lists come from the same XPath, but only the master list drives the
                        ' walk.
                        Dim sourceNodes As XmlNodeList = masterDocument.SelectNodes(StringTable.ReadString(37280))
                        Dim compareNodes As XmlNodeList = targetDocument.SelectNodes(StringTable.ReadString(37280))
                        'We now retrieve the collection's each item and then check its attributes with those of the source node of the other Xml.
                        If CompareDocuments(masterDocument, targetDocument, sourceNodes, compareNodes) = True Then
                            ' Saving happens only after the whole walk succeeds. The in-memory
                            ' master may already be changed, and events raised, even when it does
                            ' not.
                            masterDocument.Save(outputFile)
                            result = True
                        End If
                    End If
                End If
            Catch ex As Exception
                FormatCommand.LogError(ex, errorMessage)
            End Try
            ' True only when the output file was written.
            Return result
        End Function

        ''' <summary>
        ''' 从XML文件读取指定属性值
        ''' </summary>
        ''' <param name="fileName">XML文件</param>
        Friend Function ReadVersion(ByVal fileName As String) As String
            ' Returns the trimmed attribute value, or the string-table fallback when the attribute
            ' is absent or anything fails.
            Dim document As New XmlDocument
            Try
                document.Load(fileName)
                ' If the XPath matches nothing, element is Nothing and HasAttribute throws, so the
                ' error message is shown and the fallback returned.
                Dim element As XmlElement = SelectNode(document, StringTable.ReadString(25551))
                If element.HasAttribute(StringTable.ReadString(29108)) Then
                    Return element.Attributes(StringTable.ReadString(29108)).Value.ToString.Trim
                End If
            Catch ex As Exception
                FormatCommand.ShowMessage(String.Format(FormatCommand.Messages.ResolveText(StringTable.ReadString(37271)), fileName, ex.ToString), "", MsgBoxStyle.Critical)
            End Try
            Return StringTable.ReadString(37299)
        End Function


#End Region

        ''' <summary>
        ''' NodePath is the master node's path of names, not the element name.
        ''' </summary>
        Friend Delegate Sub AttributeChangedHandler(ByVal NodePath As String, ByVal AttributeName As String, ByVal OldValue As String, ByVal NewValue As String)

    End Class

End Namespace
