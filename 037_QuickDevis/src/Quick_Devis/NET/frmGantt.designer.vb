Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGantt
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

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGantt))
        Me.btnNewTask = New System.Windows.Forms.Button()
        Me.btnRemoveTask = New System.Windows.Forms.Button()
        Me.cmbTask = New System.Windows.Forms.ComboBox()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LblGanttTask = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDuration = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblWBSTask = New System.Windows.Forms.Label()
        Me.lblSelectedTask = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.txtStartDate = New System.Windows.Forms.TextBox()
        Me.txtEnddate = New System.Windows.Forms.TextBox()
        Me.btnNewGroup = New System.Windows.Forms.Button()
        Me.btnRemoveGroup = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnNewTask
        '
        resources.ApplyResources(Me.btnNewTask, "btnNewTask")
        Me.btnNewTask.Name = "btnNewTask"
        Me.btnNewTask.UseVisualStyleBackColor = True
        '
        'btnRemoveTask
        '
        resources.ApplyResources(Me.btnRemoveTask, "btnRemoveTask")
        Me.btnRemoveTask.Name = "btnRemoveTask"
        Me.btnRemoveTask.UseVisualStyleBackColor = True
        '
        'cmbTask
        '
        Me.cmbTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTask.FormattingEnabled = True
        resources.ApplyResources(Me.cmbTask, "cmbTask")
        Me.cmbTask.Name = "cmbTask"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LineShape2})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape1.Name = "LineShape2"
        '
        'LblGanttTask
        '
        resources.ApplyResources(Me.LblGanttTask, "LblGanttTask")
        Me.LblGanttTask.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblGanttTask.Name = "LblGanttTask"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtDuration
        '
        resources.ApplyResources(Me.txtDuration, "txtDuration")
        Me.txtDuration.Name = "txtDuration"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblWBSTask
        '
        resources.ApplyResources(Me.lblWBSTask, "lblWBSTask")
        Me.lblWBSTask.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblWBSTask.Name = "lblWBSTask"
        '
        'lblSelectedTask
        '
        resources.ApplyResources(Me.lblSelectedTask, "lblSelectedTask")
        Me.lblSelectedTask.Name = "lblSelectedTask"
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        resources.ApplyResources(Me.btnEdit, "btnEdit")
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'txtStartDate
        '
        resources.ApplyResources(Me.txtStartDate, "txtStartDate")
        Me.txtStartDate.Name = "txtStartDate"
        '
        'txtEnddate
        '
        resources.ApplyResources(Me.txtEnddate, "txtEnddate")
        Me.txtEnddate.Name = "txtEnddate"
        '
        'btnNewGroup
        '
        resources.ApplyResources(Me.btnNewGroup, "btnNewGroup")
        Me.btnNewGroup.Name = "btnNewGroup"
        Me.btnNewGroup.UseVisualStyleBackColor = True
        '
        'btnRemoveGroup
        '
        resources.ApplyResources(Me.btnRemoveGroup, "btnRemoveGroup")
        Me.btnRemoveGroup.Name = "btnRemoveGroup"
        Me.btnRemoveGroup.UseVisualStyleBackColor = True
        '
        'frmGantt
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btnNewGroup)
        Me.Controls.Add(Me.btnRemoveGroup)
        Me.Controls.Add(Me.txtEnddate)
        Me.Controls.Add(Me.txtStartDate)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.lblSelectedTask)
        Me.Controls.Add(Me.lblWBSTask)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.txtDuration)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblGanttTask)
        Me.Controls.Add(Me.cmbTask)
        Me.Controls.Add(Me.btnRemoveTask)
        Me.Controls.Add(Me.btnNewTask)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGantt"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnNewTask As System.Windows.Forms.Button
    Friend WithEvents btnRemoveTask As System.Windows.Forms.Button
    Friend WithEvents cmbTask As System.Windows.Forms.ComboBox
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LblGanttTask As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDuration As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lblWBSTask As System.Windows.Forms.Label
    Friend WithEvents lblSelectedTask As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents txtStartDate As System.Windows.Forms.TextBox
    Friend WithEvents txtEnddate As System.Windows.Forms.TextBox
    Friend WithEvents btnNewGroup As System.Windows.Forms.Button
    Friend WithEvents btnRemoveGroup As System.Windows.Forms.Button
End Class
End Namespace
