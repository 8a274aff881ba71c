<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSumEstimates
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSumEstimates))
        Me.lstEstimates = New System.Windows.Forms.ListBox()
        Me.btnAddEstimates = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnRemoveEstimate = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnPivot = New System.Windows.Forms.Button()
        Me.btnRawdata = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnEditTemplate = New System.Windows.Forms.Button()
        Me.btnRecent = New System.Windows.Forms.Button()
        Me.cmbTemplate = New System.Windows.Forms.ComboBox()
        Me.btnNewTemplate = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstEstimates
        '
        Me.lstEstimates.FormattingEnabled = True
        resources.ApplyResources(Me.lstEstimates, "lstEstimates")
        Me.lstEstimates.Name = "lstEstimates"
        Me.lstEstimates.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'btnAddEstimates
        '
        resources.ApplyResources(Me.btnAddEstimates, "btnAddEstimates")
        Me.btnAddEstimates.Name = "btnAddEstimates"
        Me.btnAddEstimates.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape3.Name = "LineShape1"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape2.Name = "LineShape1"
        '
        'btnRemoveEstimate
        '
        resources.ApplyResources(Me.btnRemoveEstimate, "btnRemoveEstimate")
        Me.btnRemoveEstimate.Name = "btnRemoveEstimate"
        Me.btnRemoveEstimate.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'btnBrowse
        '
        resources.ApplyResources(Me.btnBrowse, "btnBrowse")
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnPivot
        '
        resources.ApplyResources(Me.btnPivot, "btnPivot")
        Me.btnPivot.Name = "btnPivot"
        Me.btnPivot.UseVisualStyleBackColor = True
        '
        'btnRawdata
        '
        resources.ApplyResources(Me.btnRawdata, "btnRawdata")
        Me.btnRawdata.Name = "btnRawdata"
        Me.btnRawdata.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnEditTemplate
        '
        resources.ApplyResources(Me.btnEditTemplate, "btnEditTemplate")
        Me.btnEditTemplate.Name = "btnEditTemplate"
        Me.btnEditTemplate.UseVisualStyleBackColor = True
        '
        'btnRecent
        '
        resources.ApplyResources(Me.btnRecent, "btnRecent")
        Me.btnRecent.Name = "btnRecent"
        Me.btnRecent.UseVisualStyleBackColor = True
        '
        'cmbTemplate
        '
        Me.cmbTemplate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemplate.FormattingEnabled = True
        resources.ApplyResources(Me.cmbTemplate, "cmbTemplate")
        Me.cmbTemplate.Name = "cmbTemplate"
        '
        'btnNewTemplate
        '
        resources.ApplyResources(Me.btnNewTemplate, "btnNewTemplate")
        Me.btnNewTemplate.Name = "btnNewTemplate"
        Me.btnNewTemplate.UseVisualStyleBackColor = True
        '
        'frmSumEstimates
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btnNewTemplate)
        Me.Controls.Add(Me.cmbTemplate)
        Me.Controls.Add(Me.btnRecent)
        Me.Controls.Add(Me.btnEditTemplate)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRawdata)
        Me.Controls.Add(Me.btnPivot)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnRemoveEstimate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnAddEstimates)
        Me.Controls.Add(Me.lstEstimates)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSumEstimates"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstEstimates As System.Windows.Forms.ListBox
    Friend WithEvents btnAddEstimates As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents btnRemoveEstimate As System.Windows.Forms.Button
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnPivot As System.Windows.Forms.Button
    Friend WithEvents btnRawdata As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnEditTemplate As System.Windows.Forms.Button
    Friend WithEvents btnRecent As System.Windows.Forms.Button
    Friend WithEvents cmbTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents btnNewTemplate As System.Windows.Forms.Button
End Class
