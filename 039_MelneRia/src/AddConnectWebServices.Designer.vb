<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddConnectWebServices
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddConnectWebServices))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.chkPassword = New System.Windows.Forms.CheckBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.btnTestConnection = New System.Windows.Forms.Button()
        Me.txtDbName = New System.Windows.Forms.TextBox()
        Me.lblQDVDb = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTroughProxy = New System.Windows.Forms.Label()
        Me.txtProxy = New System.Windows.Forms.TextBox()
        Me.lblProxy = New System.Windows.Forms.Label()
        Me.chkUseProxy = New System.Windows.Forms.CheckBox()
        Me.lblLogonserver = New System.Windows.Forms.Label()
        Me.lblColumnWidth = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'txtServerName
        '
        resources.ApplyResources(Me.txtServerName, "txtServerName")
        Me.txtServerName.Name = "txtServerName"
        '
        'chkPassword
        '
        resources.ApplyResources(Me.chkPassword, "chkPassword")
        Me.chkPassword.Name = "chkPassword"
        Me.chkPassword.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'txtUserName
        '
        resources.ApplyResources(Me.txtUserName, "txtUserName")
        Me.txtUserName.Name = "txtUserName"
        '
        'lblUserName
        '
        resources.ApplyResources(Me.lblUserName, "lblUserName")
        Me.lblUserName.Name = "lblUserName"
        '
        'btnTestConnection
        '
        resources.ApplyResources(Me.btnTestConnection, "btnTestConnection")
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.UseVisualStyleBackColor = True
        '
        'txtDbName
        '
        resources.ApplyResources(Me.txtDbName, "txtDbName")
        Me.txtDbName.Name = "txtDbName"
        '
        'lblQDVDb
        '
        resources.ApplyResources(Me.lblQDVDb, "lblQDVDb")
        Me.lblQDVDb.Name = "lblQDVDb"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblTroughProxy)
        Me.Panel1.Controls.Add(Me.txtProxy)
        Me.Panel1.Controls.Add(Me.lblProxy)
        Me.Panel1.Controls.Add(Me.chkUseProxy)
        Me.Panel1.Controls.Add(Me.btnTestConnection)
        Me.Panel1.Controls.Add(Me.chkPassword)
        Me.Panel1.Controls.Add(Me.txtPassword)
        Me.Panel1.Controls.Add(Me.lblPassword)
        Me.Panel1.Controls.Add(Me.txtUserName)
        Me.Panel1.Controls.Add(Me.lblUserName)
        Me.Panel1.Controls.Add(Me.lblLogonserver)
        Me.Panel1.Controls.Add(Me.lblColumnWidth)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtServerName)
        Me.Panel1.Controls.Add(Me.lblQDVDb)
        Me.Panel1.Controls.Add(Me.txtDbName)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'lblTroughProxy
        '
        resources.ApplyResources(Me.lblTroughProxy, "lblTroughProxy")
        Me.lblTroughProxy.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblTroughProxy.Name = "lblTroughProxy"
        '
        'txtProxy
        '
        resources.ApplyResources(Me.txtProxy, "txtProxy")
        Me.txtProxy.Name = "txtProxy"
        '
        'lblProxy
        '
        resources.ApplyResources(Me.lblProxy, "lblProxy")
        Me.lblProxy.Name = "lblProxy"
        '
        'chkUseProxy
        '
        resources.ApplyResources(Me.chkUseProxy, "chkUseProxy")
        Me.chkUseProxy.Name = "chkUseProxy"
        Me.chkUseProxy.UseVisualStyleBackColor = True
        '
        'lblLogonserver
        '
        resources.ApplyResources(Me.lblLogonserver, "lblLogonserver")
        Me.lblLogonserver.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblLogonserver.Name = "lblLogonserver"
        '
        'lblColumnWidth
        '
        resources.ApplyResources(Me.lblColumnWidth, "lblColumnWidth")
        Me.lblColumnWidth.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblColumnWidth.Name = "lblColumnWidth"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape6, Me.LineShape5, Me.LineShape4, Me.LineShape7, Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Name = "LineShape6"
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'LineShape7
        '
        resources.ApplyResources(Me.LineShape7, "LineShape7")
        Me.LineShape7.Name = "LineShape7"
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'AddConnectWebServices
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddConnectWebServices"
        Me.ShowInTaskbar = False
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents chkPassword As System.Windows.Forms.CheckBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button
    Friend WithEvents txtDbName As System.Windows.Forms.TextBox
    Friend WithEvents lblQDVDb As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblColumnWidth As System.Windows.Forms.Label
    Friend WithEvents lblLogonserver As System.Windows.Forms.Label
    Friend WithEvents chkUseProxy As System.Windows.Forms.CheckBox
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents txtProxy As System.Windows.Forms.TextBox
    Friend WithEvents lblProxy As System.Windows.Forms.Label
    Friend WithEvents lblTroughProxy As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
