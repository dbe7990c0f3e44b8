Imports SourceSafeTypeLib

''' <summary>
''' Browses the SourceSafe database named by frmArchWin.sShare, sUserName and sPassword for the root
''' project. OK leaves the chosen project's spec in sSelectedProject; Cancel leaves the root project
''' as it was.
''' </summary>
Public Class frmGetVSSRoot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load sets this from the owner's tbxVSSRoot text, and only btnOK_Click replaces it with a
    ''' node's Tag. After Cancel, or OK with nothing selected, it still holds that text.
    ''' </summary>
    Friend sSelectedProject As String
    Friend WithEvents tvwProjects As System.Windows.Forms.TreeView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.tvwProjects = New System.Windows.Forms.TreeView()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tvwProjects.Location = New System.Drawing.Point(12, 12)
        Me.tvwProjects.Size = New System.Drawing.Size(268, 220)
        Me.tvwProjects.HideSelection = False
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(124, 240)
        Me.btnOK.Text = "OK"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(205, 240)
        Me.btnCancel.Text = "Cancel"
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(292, 275)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.tvwProjects, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select SourceSafe Root Project"
    End Sub

    Private Sub frmGetVSSRoot_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim vssDatabase As New VSSDatabase
        ' The form must be shown with a frmArchWin as Owner. With no owner the cast gives Nothing,
        ' and reading tbxVSSRoot throws NullReferenceException.
        sSelectedProject = CType(Owner, frmArchWin).tbxVSSRoot.Text
        ' The path is built by plain concatenation, so sShare must end in a path separator.
        vssDatabase.Open(frmArchWin.sShare + "SRCSAFE.INI", frmArchWin.sUserName, frmArchWin.sPassword)
        Dim oRoot As VSSItem = vssDatabase.VSSItem("$/", False)
        tvwProjects.Nodes.Add(AddProjects(New System.Windows.Forms.TreeNode("$/"), oRoot))
        tvwProjects.ExpandAll()
    End Sub

    ''' <summary>
    ''' This recurses depth-first and stores each project's Spec in its node's Tag. It follows only
    ''' items of Type 0, so files never appear, and Items(False) leaves deleted items out.
    ''' </summary>
    Private Function AddProjects(ByVal oNode As System.Windows.Forms.TreeNode, ByVal oProject As VSSItem) As System.Windows.Forms.TreeNode
        oNode.Tag = oProject.Spec
        For Each oItem As VSSItem In oProject.Items(False)
            If oItem.Type = 0 Then oNode.Nodes.Add(AddProjects(New System.Windows.Forms.TreeNode(oItem.Name), oItem))
        Next
        Return oNode
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The Tag holds the full spec, such as $/A/B, rather than the node text B.
        If tvwProjects.SelectedNode IsNot Nothing Then sSelectedProject = CStr(tvwProjects.SelectedNode.Tag)
    End Sub

End Class
