' Extends the Windows Forms tree so each node can carry a check icon (none, unchecked, checked or
' mixed), stored as the native item's state image and read and written through raw tree-view
' messages. A click on the icon, or Space on the selected node, toggles that node and pushes the
' new state down to every descendant. It then recomputes each ancestor from its children, so a
' parent shows checked, unchecked or mixed. Nodes should be added through AddCheckableNode so
' their state is set once they exist in the tree.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing


Namespace App
Friend Class CheckableTreeView
    Inherits TreeView

    ''' <summary>
    ''' Sequential layout keeps the fields in the order the native tree item record expects, because
    ''' the whole structure is passed by reference to SendMessage.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> Private Structure NativeItem
        Public Mask As Integer
        Public ItemHandle As IntPtr
        Public State As Integer
        Public StateMask As Integer
        Public TextBuffer As Integer
        Public TextMaxLength As Integer
        Public ImageIndex As Integer
        Public SelectedImageIndex As Integer
        Public ChildCount As Integer
        Public LParam As Integer
    End Structure

    Private Structure HitPoint
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Filled with a client point before the hit-test message; the control writes back Flags
    ''' describing which part of the item was hit.
    ''' </summary>
    Private Structure NativeHitTestInfo
        Public Point As HitPoint
        Public Flags As Integer
        Public ItemHandle As IntPtr
    End Structure

    ''' <summary>
    ''' Each message number below is this base plus an offset, e.g. 4361 = 4352 + 9 and 4369 = 4352
    ''' + 17.
    ''' </summary>
    Private Const TreeViewFirst As Integer = 4352
    Private Const SetImageListMessage As Integer = 4361
    Private Const GetItemMessage As Integer = 4364
    Private Const SetItemMessage As Integer = 4365
    Private Const HitTestMessage As Integer = 4369

    Private Const ImageFlag As Integer = &H2
    Private Const StateFlag As Integer = &H8
    Private Const HandleFlag As Integer = &H10

    ''' <summary>
    ''' The state image index sits in bits 12 to 15 of the item state, which is why an index is
    ''' multiplied by 4096 when written.
    ''' </summary>
    Public Const StateImageMask As Integer = &HF000
    Public Const OnStateIconFlag As Integer = &H40

    Private Const StateImageNone As Integer = 0
    Private Const StateImageUnchecked As Integer = 1
    Private Const StateImageChecked As Integer = 2
    Private Const StateImageMixed As Integer = 3

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As NativeItem) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As NativeHitTestInfo) As Integer

    ''' <summary>
    ''' Reading Handle forces the native window to exist, so the image list is attached before any
    ''' node is added.
    ''' </summary>
    Friend Sub New(stateImages As ImageList)
        MyBase.New()
        Dim intRet As Integer = SendMessage(Handle, SetImageListMessage, 2, stateImages.Handle)
    End Sub

    ''' <summary>
    ''' Sets the node before its children, so a whole subtree ends up with the same state.
    ''' </summary>
    Private Sub SetNodeCheckStateRecursive(ByVal node As TreeNode, ByVal state As Tier)
        If Not node Is Nothing Then
            SetNodeCheckState(node, state)
            For Each childNode As TreeNode In node.Nodes
                SetNodeCheckStateRecursive(childNode, state)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recomputes a parent from its direct children, then repeats for each ancestor. A parent
    ''' without a check icon stops the walk, and a parent with no children keeps both flags true and
    ''' becomes checked.
    ''' </summary>
    Private Sub UpdateParentState(ByVal parentNode As TreeNode)
        If Not parentNode Is Nothing Then
            Dim allChecked As Boolean = True
            Dim allUnchecked As Boolean = True
            If GetNodeCheckState(parentNode) <> Tier.Primary Then
                For Each childNode As TreeNode In parentNode.Nodes
                    Select Case GetNodeCheckState(childNode)
                        Case Tier.Tertiary
                            allUnchecked = False
                        Case Tier.Quaternary
                            allUnchecked = False
                            allChecked = False
                        Case Tier.Secondary
                            allChecked = False
                    End Select
                    ' Once the children disagree, the result is mixed and the rest need not be
                    ' read. For example, a checked child then an unchecked one leaves both flags
                    ' False.
                    If Not (allChecked Or allUnchecked) Then Exit For
                Next
                If allChecked Then
                    SetNodeCheckState(parentNode, Tier.Tertiary)
                ElseIf allUnchecked Then
                    SetNodeCheckState(parentNode, Tier.Secondary)
                Else
                    SetNodeCheckState(parentNode, Tier.Quaternary)
                End If
                If Not parentNode.Parent Is Nothing Then UpdateParentState(parentNode.Parent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the get-item message fails, the node is reported as having no check icon.
    ''' </summary>
    Friend Function GetNodeCheckState(ByVal node As TreeNode) As Tier
        Dim resultCheck As Tier = Tier.Primary
        Dim intRet As Integer
        Dim tvi As NativeItem
        ' Only ItemHandle, State and StateMask are used.
        tvi.Mask = StateFlag Or HandleFlag
        tvi.ItemHandle = node.Handle
        tvi.StateMask = StateImageMask
        tvi.State = StateImageNone
        intRet = SendMessage(Handle, GetItemMessage, 0, tvi)
        If intRet <> 0 Then
            ' Recovers the index from the masked state. For example, checked is stored as 2 * 4096
            ' = 8192, and 8192 \ 4095 gives 2.
            Select Case tvi.State \ 4095
                Case StateImageNone : resultCheck = Tier.Primary
                Case StateImageUnchecked : resultCheck = Tier.Secondary
                Case StateImageChecked : resultCheck = Tier.Tertiary
                Case StateImageMixed : resultCheck = Tier.Quaternary
            End Select
        End If
        Return resultCheck
    End Function

    Friend Sub SetNodeCheckState(ByVal node As TreeNode, ByVal state As Tier)
        If Not node Is Nothing Then
            Dim intImageIndex As Integer
            ' Any other value leaves the index at 0, which clears the icon.
            Select Case (state)
                Case Tier.Primary : intImageIndex = StateImageNone
                Case Tier.Secondary : intImageIndex = StateImageUnchecked
                Case Tier.Tertiary : intImageIndex = StateImageChecked
                Case Tier.Quaternary : intImageIndex = StateImageMixed
            End Select
            Dim tvi As NativeItem
            tvi.Mask = StateFlag Or HandleFlag
            tvi.ItemHandle = node.Handle
            tvi.StateMask = StateImageMask
            tvi.State = intImageIndex * 4096
            Dim intRet As Integer = SendMessage(Handle, SetItemMessage, 0, tvi)
        End If
    End Sub

    ''' <summary>
    ''' Unchecked becomes checked, and checked or mixed becomes unchecked; a node without an icon is
    ''' ignored. BeginUpdate and EndUpdate wrap the recursive changes so the tree redraws once.
    ''' </summary>
    Private Sub ToggleNode(ByVal node As TreeNode)
        Dim currentState As Tier = GetNodeCheckState(node)
        BeginUpdate()
        Select Case (currentState)
            Case Tier.Secondary
                SetNodeCheckStateRecursive(node, Tier.Tertiary)
                UpdateParentState(node.Parent)
            Case Tier.Tertiary, Tier.Quaternary
                SetNodeCheckStateRecursive(node, Tier.Secondary)
                UpdateParentState(node.Parent)
        End Select
        EndUpdate()
    End Sub

    Private Function HitTestStateIconAtScreen(ByVal screenX As Integer, ByVal screenY As Integer) As TreeNode
        Dim clientPoint As Point = PointToClient(New Point(screenX, screenY))
        Return HitTestStateIcon(clientPoint.X, clientPoint.Y)
    End Function

    Private Function HitTestStateIcon(ByVal clientX As Integer, ByVal clientY As Integer) As TreeNode
        Dim resultNode As TreeNode = Nothing
        Dim hitInfo As NativeHitTestInfo
        hitInfo.Point.X = clientX
        hitInfo.Point.Y = clientY
        Dim intRet As Integer = SendMessage(Handle, HitTestMessage, 0, hitInfo)
        If intRet <> 0 Then
            If (hitInfo.Flags And OnStateIconFlag) <> 0 Then
                ' The hit-test reply is the native item handle, which is mapped back to its
                ' managed TreeNode.
                resultNode = TreeNode.FromHandle(Me, New IntPtr(intRet))
            End If
        End If
        Return resultNode
    End Function

    ''' <summary>
    ''' Base handling runs first, so MouseUp subscribers see the event before the toggle.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)

        Dim node As TreeNode = HitTestStateIcon(e.X, e.Y)
        If Not node Is Nothing Then
            ToggleNode(node)
        End If
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        Select Case e.KeyCode
            Case Keys.Space
                If Not SelectedNode Is Nothing Then ToggleNode(SelectedNode)
        End Select
    End Sub

    ''' <summary>
    ''' Cancels the collapse when the cursor is over a state icon, so clicking the check icon does
    ''' not fold the node.
    ''' </summary>
    Protected Overrides Sub OnBeforeCollapse(ByVal e As TreeViewCancelEventArgs)
        If HitTestStateIconAtScreen(MousePosition.X, MousePosition.Y) IsNot Nothing Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' The node is added before its state is set, so that the native item addressed through
    ''' node.Handle exists.
    ''' </summary>
    Friend Function AddCheckableNode(ByVal nodes As TreeNodeCollection, ByVal text As String, ByVal imageIndex As Integer, ByVal state As Tier) As TreeNode
        Dim newNode As New TreeNode(text)
        newNode.ImageIndex = imageIndex
        newNode.SelectedImageIndex = imageIndex
        Dim intIndex As Integer = nodes.Add(newNode)
        SetNodeCheckState(newNode, state)
        Return newNode
    End Function

End Class
End Namespace
