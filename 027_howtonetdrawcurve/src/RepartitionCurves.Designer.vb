Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RepartitionCurves
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label1 As Elegant.Ui.Label
    Friend WithEvents Label3 As Elegant.Ui.Label
    Friend WithEvents ClearPoints As System.Windows.Forms.Button
    Friend WithEvents Label4 As Elegant.Ui.Label
    Friend WithEvents Label2 As Elegant.Ui.Label
    Friend WithEvents Label5 As Elegant.Ui.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents SaveCurve As System.Windows.Forms.Button
    Friend WithEvents RemoveCurve As System.Windows.Forms.Button
    Friend WithEvents SelectCurve As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents EditCurve As System.Windows.Forms.Button
    Friend WithEvents NewCurve As System.Windows.Forms.Button
    Friend WithEvents SaveCurveAs As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents ListView1 As ListView
    Friend WithEvents ButtonImportCurve As Button
    Friend WithEvents ButtonExportCurve As Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RepartitionCurves))
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Label1 = New Elegant.Ui.Label
        Me.Label3 = New Elegant.Ui.Label
        Me.ClearPoints = New System.Windows.Forms.Button
        Me.Label4 = New Elegant.Ui.Label
        Me.Label2 = New Elegant.Ui.Label
        Me.Label5 = New Elegant.Ui.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SaveCurve = New System.Windows.Forms.Button
        Me.RemoveCurve = New System.Windows.Forms.Button
        Me.SelectCurve = New System.Windows.Forms.Button
        Me.Cancel = New System.Windows.Forms.Button
        Me.EditCurve = New System.Windows.Forms.Button
        Me.NewCurve = New System.Windows.Forms.Button
        Me.SaveCurveAs = New System.Windows.Forms.Button
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.ButtonImportCurve = New System.Windows.Forms.Button
        Me.ButtonExportCurve = New System.Windows.Forms.Button
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.LineShape2.Name = "LineShape2"
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        '
        'LineShape1
        '
        Me.LineShape1.Name = "LineShape1"
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.Label1.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.Label3.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ClearPoints
        '
        resources.ApplyResources(Me.ClearPoints, "ClearPoints")
        Me.ClearPoints.Name = "ClearPoints"
        Me.ClearPoints.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'SaveCurve
        '
        resources.ApplyResources(Me.SaveCurve, "SaveCurve")
        Me.SaveCurve.Name = "SaveCurve"
        Me.SaveCurve.UseVisualStyleBackColor = True
        '
        'RemoveCurve
        '
        Me.RemoveCurve.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.RemoveCurve, "RemoveCurve")
        Me.RemoveCurve.Name = "RemoveCurve"
        Me.RemoveCurve.UseVisualStyleBackColor = False
        '
        'SelectCurve
        '
        resources.ApplyResources(Me.SelectCurve, "SelectCurve")
        Me.SelectCurve.Name = "SelectCurve"
        Me.SelectCurve.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        resources.ApplyResources(Me.Cancel, "Cancel")
        Me.Cancel.Name = "Cancel"
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'EditCurve
        '
        resources.ApplyResources(Me.EditCurve, "EditCurve")
        Me.EditCurve.Name = "EditCurve"
        Me.EditCurve.UseVisualStyleBackColor = True
        '
        'NewCurve
        '
        resources.ApplyResources(Me.NewCurve, "NewCurve")
        Me.NewCurve.Name = "NewCurve"
        Me.NewCurve.UseVisualStyleBackColor = True
        '
        'SaveCurveAs
        '
        resources.ApplyResources(Me.SaveCurveAs, "SaveCurveAs")
        Me.SaveCurveAs.Name = "SaveCurveAs"
        Me.SaveCurveAs.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBox1, "ComboBox1")
        Me.ComboBox1.Name = "ComboBox1"
        '
        'PictureBox2
        '
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'PictureBox3
        '
        resources.ApplyResources(Me.PictureBox3, "PictureBox3")
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.TabStop = False
        '
        'ListView1
        '
        resources.ApplyResources(Me.ListView1, "ListView1")
        Me.ListView1.Name = "ListView1"
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'ButtonImportCurve
        '
        resources.ApplyResources(Me.ButtonImportCurve, "ButtonImportCurve")
        Me.ButtonImportCurve.Name = "ButtonImportCurve"
        Me.ButtonImportCurve.UseVisualStyleBackColor = True
        '
        'ButtonExportCurve
        '
        resources.ApplyResources(Me.ButtonExportCurve, "ButtonExportCurve")
        Me.ButtonExportCurve.Name = "ButtonExportCurve"
        Me.ButtonExportCurve.UseVisualStyleBackColor = True
        '
        'RepartitionCurves
        '
        Me.AcceptButton = Me.SelectCurve
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.ButtonExportCurve)
        Me.Controls.Add(Me.ButtonImportCurve)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.SaveCurveAs)
        Me.Controls.Add(Me.NewCurve)
        Me.Controls.Add(Me.EditCurve)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.SelectCurve)
        Me.Controls.Add(Me.RemoveCurve)
        Me.Controls.Add(Me.SaveCurve)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ClearPoints)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "RepartitionCurves"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
