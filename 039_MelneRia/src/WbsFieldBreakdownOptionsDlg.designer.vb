<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WbsFieldBreakdownOptionsDlg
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WbsFieldBreakdownOptionsDlg))
        Me.FrameMain = New System.Windows.Forms.Panel()
        Me.chkUseWBSQuantity = New System.Windows.Forms.CheckBox()
        Me.chkUnitOrTotal = New System.Windows.Forms.CheckBox()
        Me.cmbField = New Elegant.Ui.ComboBox()
        Me.cmbBreakdownField = New Elegant.Ui.ComboBox()
        Me.lbFieldItems = New System.Windows.Forms.CheckedListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.rbMultipleColumns = New System.Windows.Forms.RadioButton()
        Me.rbSingleColumn = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.FrameMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameMain
        '
        resources.ApplyResources(Me.FrameMain, "FrameMain")
        Me.FrameMain.BackColor = System.Drawing.SystemColors.Window
        Me.FrameMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.FrameMain.Controls.Add(Me.chkUseWBSQuantity)
        Me.FrameMain.Controls.Add(Me.chkUnitOrTotal)
        Me.FrameMain.Controls.Add(Me.cmbField)
        Me.FrameMain.Controls.Add(Me.cmbBreakdownField)
        Me.FrameMain.Controls.Add(Me.lbFieldItems)
        Me.FrameMain.Controls.Add(Me.Label3)
        Me.FrameMain.Controls.Add(Me.Label4)
        Me.FrameMain.Controls.Add(Me.rbMultipleColumns)
        Me.FrameMain.Controls.Add(Me.rbSingleColumn)
        Me.FrameMain.Controls.Add(Me.Label2)
        Me.FrameMain.Controls.Add(Me.Label1)
        Me.FrameMain.Controls.Add(Me.ShapeContainer1)
        Me.FrameMain.Name = "FrameMain"
        '
        'chkUseWBSQuantity
        '
        resources.ApplyResources(Me.chkUseWBSQuantity, "chkUseWBSQuantity")
        Me.chkUseWBSQuantity.Name = "chkUseWBSQuantity"
        Me.chkUseWBSQuantity.UseVisualStyleBackColor = True
        '
        'chkUnitOrTotal
        '
        resources.ApplyResources(Me.chkUnitOrTotal, "chkUnitOrTotal")
        Me.chkUnitOrTotal.Name = "chkUnitOrTotal"
        Me.chkUnitOrTotal.UseVisualStyleBackColor = True
        '
        'cmbField
        '
        Me.cmbField.Editable = False
        Me.cmbField.FormattingEnabled = False
        Me.cmbField.Id = "6b227d99-8959-407e-8847-c15ea4e64e14"
        resources.ApplyResources(Me.cmbField, "cmbField")
        Me.cmbField.Name = "cmbField"
        Me.cmbField.TextEditorWidth = 356
        Me.cmbField.UseVisualThemeForBackground = False
        Me.cmbField.UseVisualThemeForForeground = False
        '
        'cmbBreakdownField
        '
        Me.cmbBreakdownField.Editable = False
        Me.cmbBreakdownField.FormattingEnabled = False
        Me.cmbBreakdownField.Id = "ccc0ce51-d55c-40c9-9454-48adc6b3d7fe"
        resources.ApplyResources(Me.cmbBreakdownField, "cmbBreakdownField")
        Me.cmbBreakdownField.Name = "cmbBreakdownField"
        Me.cmbBreakdownField.TextEditorWidth = 356
        Me.cmbBreakdownField.UseVisualThemeForBackground = False
        Me.cmbBreakdownField.UseVisualThemeForForeground = False
        '
        'lbFieldItems
        '
        Me.lbFieldItems.CheckOnClick = True
        Me.lbFieldItems.FormattingEnabled = True
        resources.ApplyResources(Me.lbFieldItems, "lbFieldItems")
        Me.lbFieldItems.Name = "lbFieldItems"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'rbMultipleColumns
        '
        resources.ApplyResources(Me.rbMultipleColumns, "rbMultipleColumns")
        Me.rbMultipleColumns.Name = "rbMultipleColumns"
        Me.rbMultipleColumns.UseVisualStyleBackColor = True
        '
        'rbSingleColumn
        '
        resources.ApplyResources(Me.rbSingleColumn, "rbSingleColumn")
        Me.rbSingleColumn.Checked = True
        Me.rbSingleColumn.Name = "rbSingleColumn"
        Me.rbSingleColumn.TabStop = True
        Me.rbSingleColumn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape6, Me.LineShape5, Me.LineShape4, Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Cursor = System.Windows.Forms.Cursors.Default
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
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'WbsFieldBreakdownOptionsDlg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.FrameMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WbsFieldBreakdownOptionsDlg"
        Me.FrameMain.ResumeLayout(False)
        Me.FrameMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrameMain As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbMultipleColumns As System.Windows.Forms.RadioButton
    Friend WithEvents rbSingleColumn As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lbFieldItems As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents cmbBreakdownField As Elegant.Ui.ComboBox
    Friend WithEvents cmbField As Elegant.Ui.ComboBox
    Friend WithEvents chkUnitOrTotal As CheckBox
    Friend WithEvents chkUseWBSQuantity As CheckBox
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
