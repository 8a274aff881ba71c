<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeleteDatabaseDialog
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeleteDatabaseDialog))
        Me.rbDeleteSelDb = New System.Windows.Forms.RadioButton()
        Me.rbDeleteObsoleteDbs = New System.Windows.Forms.RadioButton()
        Me.clbObsoleteDatabases = New System.Windows.Forms.CheckedListBox()
        Me.rbDeleteAllObsoleteDbs = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ChkAll = New System.Windows.Forms.CheckBox()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.lblSelDb = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbDeleteSelDb
        '
        resources.ApplyResources(Me.rbDeleteSelDb, "rbDeleteSelDb")
        Me.rbDeleteSelDb.Checked = True
        Me.rbDeleteSelDb.Name = "rbDeleteSelDb"
        Me.rbDeleteSelDb.TabStop = True
        Me.rbDeleteSelDb.UseVisualStyleBackColor = True
        '
        'rbDeleteObsoleteDbs
        '
        resources.ApplyResources(Me.rbDeleteObsoleteDbs, "rbDeleteObsoleteDbs")
        Me.rbDeleteObsoleteDbs.Name = "rbDeleteObsoleteDbs"
        Me.rbDeleteObsoleteDbs.UseVisualStyleBackColor = True
        '
        'clbObsoleteDatabases
        '
        Me.clbObsoleteDatabases.FormattingEnabled = True
        resources.ApplyResources(Me.clbObsoleteDatabases, "clbObsoleteDatabases")
        Me.clbObsoleteDatabases.Name = "clbObsoleteDatabases"
        '
        'rbDeleteAllObsoleteDbs
        '
        resources.ApplyResources(Me.rbDeleteAllObsoleteDbs, "rbDeleteAllObsoleteDbs")
        Me.rbDeleteAllObsoleteDbs.Name = "rbDeleteAllObsoleteDbs"
        Me.rbDeleteAllObsoleteDbs.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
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
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.ChkAll)
        Me.Panel1.Controls.Add(Me.lblPath)
        Me.Panel1.Controls.Add(Me.lblSelDb)
        Me.Panel1.Controls.Add(Me.clbObsoleteDatabases)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.rbDeleteSelDb)
        Me.Panel1.Controls.Add(Me.rbDeleteObsoleteDbs)
        Me.Panel1.Controls.Add(Me.rbDeleteAllObsoleteDbs)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ChkAll
        '
        resources.ApplyResources(Me.ChkAll, "ChkAll")
        Me.ChkAll.Name = "ChkAll"
        Me.ChkAll.UseVisualStyleBackColor = True
        '
        'lblPath
        '
        resources.ApplyResources(Me.lblPath, "lblPath")
        Me.lblPath.Name = "lblPath"
        '
        'lblSelDb
        '
        resources.ApplyResources(Me.lblSelDb, "lblSelDb")
        Me.lblSelDb.Name = "lblSelDb"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Name = "Label6"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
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
        'DeleteDatabaseDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeleteDatabaseDialog"
        Me.ShowInTaskbar = False
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rbDeleteSelDb As System.Windows.Forms.RadioButton
    Friend WithEvents rbDeleteObsoleteDbs As System.Windows.Forms.RadioButton
    Friend WithEvents clbObsoleteDatabases As System.Windows.Forms.CheckedListBox
    Friend WithEvents rbDeleteAllObsoleteDbs As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents lblSelDb As System.Windows.Forms.Label
    Friend WithEvents ChkAll As System.Windows.Forms.CheckBox
End Class
