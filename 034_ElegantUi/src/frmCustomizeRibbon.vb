' Lets the user choose which ribbon menus and controls to hide, shown as a tree with a checkbox
' column, and saves that choice as an XML file for the current module. The constructor receives
' the menu structure. Load builds one node per control through RecurseInControls, then re-checks
' the names already listed in MainForm.OwnerCustomizedMenus.FullyHiddenMenus. Ticking a node
' cascades down through SetCheckBox and marks its ancestors mixed through ResetParentNodes.
' SaveSettings walks the tree to collect the topmost checked names, refuses to save if a locked
' control is among them, and then writes or deletes the per-user or all-users file.
Imports QDAPI
Public Class frmCustomizeRibbon
    Private _ListOfMenusImage As List(Of QDVMenus_APIControl) = Nothing
    Private _CurrentQDVModule As CommonFunctions.EQDVModule = CommonFunctions.EQDVModule.QDV_Main
    ''' <summary>
    ''' Set to True only after a save or delete succeeds, so the caller can tell after the form
    ''' closes whether the settings changed.
    ''' </summary>
    Friend Changed As Boolean = False
    ''' <summary>
    ''' Cleared at the start of each SaveSettings run and raised by either tree walk when a checked
    ''' node's name is in LockedControls.
    ''' </summary>
    Private ProhibitedChecked As Boolean = False
    Private LockedControls As New List(Of String)
    Private MyAPI As QDAPI.Common

    Public Sub New(ByVal MyAPI As Common, ByRef ListOfMenusImage As List(Of QDVMenus_APIControl), ByVal CurrentQDVModule As QDAPI.CommonFunctions.EQDVModule)
        InitializeComponent()
        Me.MyAPI = MyAPI
        _ListOfMenusImage = ListOfMenusImage
        _CurrentQDVModule = CurrentQDVModule
        ' These three names may never be hidden, because SaveSettings aborts if any of them is
        ' among the checked nodes.
        LockedControls.Add("BackstageViewPageTools")
        LockedControls.Add("DropDownTools")
        LockedControls.Add("ButtonCustomizeRibbon")
    End Sub

    Private Sub frmCustomizeRibbon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts at 2 because slots 0 and 1 of ImageList1 hold the two PictureBox images added
        ' next: 0 for a node with children and 1 for a leaf with no image of its own.
        Dim ImageIndex As Integer = 2

        ImageList1.Images.Add(PictureBox1.Image)
        ImageList1.Images.Add(PictureBox2.Image)

        TreeListSettings.Nodes.Clear()

        For Each QDVMenus_APIControl As QDVMenus_APIControl In _ListOfMenusImage

            ' Column 0 holds the display text, column 1 holds the control name that is stored in
            ' the settings, and column 2 holds the check state, where Nothing means mixed.
            Dim MyNode As DevExpress.XtraTreeList.Nodes.TreeListNode = TreeListSettings.Nodes.Add(New String() {QDVMenus_APIControl.Text, QDVMenus_APIControl.Name, Nothing})
            MyNode.Item(2) = False
            MyNode.ImageIndex = 0
            ' ImageIndex is passed ByRef so the counter keeps rising across all roots and depths
            ' and always equals the next free slot in ImageList1.
            RecurseInControls(MyNode, QDVMenus_APIControl, ImageIndex, 0)
            MyNode.ExpandAll()
        Next

        ' Checking a hidden root also ticks its whole subtree, and RecurseInNodesToCheck then
        ' ticks any hidden names found deeper down.
        If MainForm.OwnerCustomizedMenus IsNot Nothing AndAlso MainForm.OwnerCustomizedMenus.FullyHiddenMenus IsNot Nothing Then
            For Each NodeAtRoot As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeListSettings.Nodes

                Dim ControlName As String = NodeAtRoot.Item(1)
                If MainForm.OwnerCustomizedMenus.FullyHiddenMenus.Contains(ControlName) Then
                    NodeAtRoot.Item(2) = True
                    SetCheckBox(NodeAtRoot, True)
                End If
                RecurseInNodesToCheck(NodeAtRoot)
            Next
        End If

        If Not CommonFunctions.CurrentUserIsAdmin Then
            Password.Visible = False
            ConfirmPassword.Visible = False
            TextBox1.Visible = False
            TextBox2.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Depth-first walk that reads FullyHiddenMenus without a null check, so it relies on the
    ''' caller having tested it, as Load does.
    ''' </summary>
    Public Sub RecurseInNodesToCheck(ByRef ParentNode As DevExpress.XtraTreeList.Nodes.TreeListNode)
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In ParentNode.Nodes
            Dim ControlName As String = Node.Item(1)
            If MainForm.OwnerCustomizedMenus.FullyHiddenMenus.Contains(ControlName) Then
                Node.Item(2) = True
                SetCheckBox(Node, True)
            End If
            RecurseInNodesToCheck(Node)
        Next
    End Sub

    Private Sub RecurseInControls(ByRef MyParentNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByRef MyParentControl As QDVMenus_APIControl, ByRef ImageIndex As Integer, ByVal Level As Integer)
        If MyParentControl.Controls IsNot Nothing Then
            Level += 1
            For Each QDVMenus_APIControl As QDVMenus_APIControl In MyParentControl.Controls
                Dim MyNode As DevExpress.XtraTreeList.Nodes.TreeListNode = MyParentNode.Nodes.Add(New String() {QDVMenus_APIControl.Text, QDVMenus_APIControl.Name})
                MyNode.Item(2) = False
                ' Example: if the first child of a root has an image, that image is appended at
                ' index 2, the node gets index 2, and the counter becomes 3. Without an image, a
                ' node with at least one child gets 0 and any other node gets 1.
                If QDVMenus_APIControl.BestImage IsNot Nothing Then
                    ImageList1.Images.Add(QDVMenus_APIControl.BestImage)
                    MyNode.ImageIndex = ImageIndex
                    ImageIndex += 1
                Else
                    If QDVMenus_APIControl.Controls IsNot Nothing Then
                        If QDVMenus_APIControl.Controls.Count > 0 Then
                            MyNode.ImageIndex = 0
                        Else
                            MyNode.ImageIndex = 1
                        End If
                    ElseIf QDVMenus_APIControl.Controls Is Nothing Then
                        MyNode.ImageIndex = 1
                    End If
                End If
                RecurseInControls(MyNode, QDVMenus_APIControl, ImageIndex, Level)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets every descendant but not ParentNode itself, so callers assign the node's own column 2
    ''' separately.
    ''' </summary>
    Private Sub SetCheckBox(ByVal ParentNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal Value As Boolean)
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In ParentNode.Nodes
            Node.Item(2) = Value
            SetCheckBox(Node, Value)
        Next
    End Sub

    Private Sub TreeListSettings_CustomDrawNodeCheckBox(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.CustomDrawNodeCheckBoxEventArgs) Handles TreeListSettings.CustomDrawNodeCheckBox
        If e.Node.ParentNode Is Nothing Then
            ' draw the checkbox highlighted
            e.Graphics.FillRectangle(System.Drawing.Brushes.Yellow, e.Bounds)
            ' Marking the event handled skips the default checkbox painting, so root rows show
            ' only the yellow fill.
            e.Handled = True
        End If
    End Sub

    Private Sub TreeListSettings_NodeCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.GetCustomNodeCellStyleEventArgs) Handles TreeListSettings.NodeCellStyle
        If e.Node.ParentNode Is Nothing Then
            e.Appearance.Font = New Font(e.Appearance.Font, FontStyle.Bold)
            e.Appearance.BackColor = Color.Black
            e.Appearance.ForeColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Toggles against the value stored in the focused node rather than the editor's state. A mixed
    ''' value (Nothing) counts as unchecked, so a mixed node becomes checked.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RepositoryItemCheckEdit1.CheckedChanged
        Dim checkbox As DevExpress.XtraEditors.CheckEdit = DirectCast(sender, DevExpress.XtraEditors.CheckEdit)

        If Not TreeListSettings.FocusedNode.GetValue(2) Then
            SetCheckBox(TreeListSettings.FocusedNode, True)
            TreeListSettings.FocusedNode.Item(2) = True
            ResetParentNodes(TreeListSettings.FocusedNode, True)
        Else
            SetCheckBox(TreeListSettings.FocusedNode, False)
            TreeListSettings.FocusedNode.Item(2) = False
            ResetParentNodes(TreeListSettings.FocusedNode, False)
        End If
    End Sub

    ''' <summary>
    ''' Walks upward and sets each ancestor whose stored value differs from Value to Nothing
    ''' (mixed), stopping at the first ancestor that already matches or is already mixed. Example:
    ''' unchecking one child under a checked parent and a checked root turns both of them mixed. It
    ''' never turns an ancestor back to checked.
    ''' </summary>
    Private Sub ResetParentNodes(ByVal ChildNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal Value As Boolean)
        If ChildNode.ParentNode IsNot Nothing Then
            If ChildNode.ParentNode.GetValue(2) IsNot Nothing Then
                If CType(ChildNode.ParentNode.GetValue(2), Boolean) <> Value Then
                    ChildNode.ParentNode.Item(2) = Nothing
                    ResetParentNodes(ChildNode.ParentNode, Value)
                End If
            End If
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSaveSettingsAllUsers.Click
        ' Only admins may write the shared file.
        If Not CommonFunctions.CurrentUserIsAdmin() Then
            Common.MsgBox(My.Resources.MustBeAdminToSaveSettings, MsgBoxStyle.Exclamation, My.Resources.NotAnAdmin)
            Exit Sub
        End If
        SaveSettings(True)
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Close()
    End Sub

    Private Sub SaveSettings(ForAllUsers As Boolean)
        ProhibitedChecked = False
        Dim NewCustomizedMenus As New MainForm.CustomizedMenus

        ' A password mismatch aborts before anything is written. For non-admins the Password field
        ' stays unset.
        If CommonFunctions.CurrentUserIsAdmin Then
            If TextBox1.Text <> TextBox2.Text Then
                Common.MsgBox(My.Resources.PasswordsMismatch, MsgBoxStyle.Exclamation, "")
                Exit Sub
            Else
                NewCustomizedMenus.Password = LorsaTro.Common.Crypto.EncryptData(TextBox1.Text)
            End If
        End If

        Dim HiddenMenus As Integer = 0

        ' A checked node is recorded by name and its subtree is skipped, so only the topmost
        ' checked node of each branch is stored. Unchecked and mixed nodes are searched further.
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeListSettings.Nodes
            If Node.Item(2) Then
                If LockedControls.Contains(Node.Item(1).ToString) Then
                    ProhibitedChecked = True
                End If
                NewCustomizedMenus.FullyHiddenMenus.Add(Node.Item(1).ToString)
                HiddenMenus += 1
            Else
                RecurseInNodesForSettings(Node, NewCustomizedMenus, HiddenMenus)
            End If
        Next

        If ProhibitedChecked Then
            Dim controlsStr As String = ""
            ' The message lists every locked name, not only the checked ones. The trailing
            ' separator is trimmed, so "A, B, " becomes "A, B".
            For Each CTRL As String In LockedControls
                controlsStr += CTRL & ", "
            Next
            If controlsStr.Length > 1 Then
                controlsStr = Strings.Left(controlsStr, controlsStr.Length - 2)
            End If
            Common.MsgBox(String.Format(My.Resources.IllegalControlsChecked, controlsStr), MsgBoxStyle.Exclamation, My.Resources.IllegalControlsCheckedTitle)
            Exit Sub
        End If

        Dim MyPathAllUsers As String = ""
        Dim MyPathCurrentUser As String = ""

        If ForAllUsers Then
            MyPathAllUsers = LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\DerogationMenus"
        Else
            MyPathCurrentUser = MyAPI.GetUserProfilePath & "DerogationMenus"
        End If

        Dim Suffix As String = ""
        ' Example: a current-user save in QDV_Converter targets the profile path followed by
        ' "DerogationMenus_Converter.xml". Unknown modules share the "_Main" file.
        Select Case _CurrentQDVModule
            Case CommonFunctions.EQDVModule.QDV_Main
                Suffix = "_Main"
            Case CommonFunctions.EQDVModule.QDV_Converter
                Suffix = "_Converter"
            Case CommonFunctions.EQDVModule.QDV_Management
                Suffix = "_Management"
            Case Else
                Suffix = "_Main"
        End Select

        MyPathAllUsers &= Suffix & ".xml"
        MyPathCurrentUser &= Suffix & ".xml"

        Dim Forget As Boolean = False

        Try
            ' When nothing is hidden, the file is deleted rather than written empty.
            If HiddenMenus = 0 Then
                If ForAllUsers Then
                    If IO.File.Exists(MyPathAllUsers) Then IO.File.Delete(MyPathAllUsers)
                End If
                If IO.File.Exists(MyPathCurrentUser) Then IO.File.Delete(MyPathCurrentUser)
            ElseIf ForAllUsers Then
                Forget = SerializeSettings(NewCustomizedMenus, MyPathAllUsers)
                If IO.File.Exists(MyPathCurrentUser) Then IO.File.Delete(MyPathCurrentUser)
                If IO.File.Exists(MyPathAllUsers) Then IO.File.Delete(MyPathAllUsers)
                Forget = SerializeSettings(NewCustomizedMenus, MyPathAllUsers)
            Else
                ' A per-user save leaves the all-users file untouched.
                Forget = SerializeSettings(NewCustomizedMenus, MyPathCurrentUser)
            End If
        Catch ex As Exception
            Forget = True
            Common.MsgBox(My.Resources.CannotSaveSettings & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "")
        End Try

        ' Forget set to True means a failure was already reported, so the form stays open and the
        ' user can retry.
        If Not Forget Then
            Changed = True
            Close()
            If ForAllUsers Then
                Common.MsgBox(String.Format(My.Resources.SettingsSavedForAllUsers, vbNewLine), MsgBoxStyle.Information, My.Resources.Successful)
            Else
                Common.MsgBox(String.Format(My.Resources.SettingsSavedForCurrentUser, vbNewLine), MsgBoxStyle.Information, My.Resources.Successful)
            End If
            Common.MsgBox(My.Resources.RestartForChanges, MsgBoxStyle.Information, "")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rule as the root loop in SaveSettings. The count accumulates through the ByRef
    ''' HiddenMenus, and ProhibitedChecked is raised on the form's field.
    ''' </summary>
    Public Sub RecurseInNodesForSettings(ByRef ParentNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByRef MyCustomizedMenus As MainForm.CustomizedMenus, ByRef HiddenMenus As Integer)
        For Each Node As DevExpress.XtraTreeList.Nodes.TreeListNode In ParentNode.Nodes
            If Node.Item(2) Then
                If LockedControls.Contains(Node.Item(1).ToString) Then
                    ProhibitedChecked = True
                End If
                MyCustomizedMenus.FullyHiddenMenus.Add(Node.Item(1).ToString)
                HiddenMenus += 1
            Else
                RecurseInNodesForSettings(Node, MyCustomizedMenus, HiddenMenus)
            End If
        Next
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSaveSettingsUserOnly.Click
        ' A per-user save never stores a password, so an admin who typed one is told it is ignored
        ' before the save proceeds.
        If CommonFunctions.CurrentUserIsAdmin AndAlso TextBox1.Text <> "" Then
            Common.MsgBox(My.Resources.PasswordIsIgnored, MsgBoxStyle.Information, "")
        End If
        SaveSettings(False)
    End Sub

    ''' <summary>
    ''' Returns True on failure, after showing the error, and False on success, which matches the
    ''' meaning of Forget in SaveSettings. The serializer is built from the runtime type of the
    ''' object passed in.
    ''' </summary>
    Public Function SerializeSettings(ByVal ImageOfSettings As MainForm.CustomizedMenus, ByVal FileSettings As String) As Boolean
        Try
            Dim writer As New System.IO.StreamWriter(FileSettings)
            Dim MySerializer As New System.Xml.Serialization.XmlSerializer(ImageOfSettings.GetType())
            MySerializer.Serialize(writer, ImageOfSettings)
            writer.Close()
            Return False
        Catch ex As Exception
            Common.MsgBox(My.Resources.CannotSaveTo & " " & FileSettings & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, "")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Clears every check in the tree only. Nothing is saved until one of the save buttons is used.
    ''' </summary>
    Private Sub ButtonReset_Click(sender As Object, e As EventArgs) Handles ButtonReset.Click
        For Each NodeAtRoot As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeListSettings.Nodes
            SetCheckBox(NodeAtRoot, False)
            NodeAtRoot.Item(2) = False
        Next
    End Sub

End Class
