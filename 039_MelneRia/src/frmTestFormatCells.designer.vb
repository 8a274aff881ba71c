<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestFormatCells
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTestFormatCells))
        Me.ww = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.chkExport = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.MoreColorsButton1 = New Elegant.Ui.MoreColorsButton()
        Me.MoreColorsButton2 = New Elegant.Ui.MoreColorsButton()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.SuspendLayout()
        '
        'ww
        '
        Me.ww.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ww.BackgroundCalculation = False
        Me.ww.Location = New System.Drawing.Point(12, 12)
        Me.ww.Name = "ww"
        Me.ww.Size = New System.Drawing.Size(660, 449)
        Me.ww.TabIndex = 0
        Me.ww.WorkbookSetState = resources.GetString("ww.WorkbookSetState")
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(12, 467)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(129, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "&Format cells"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'chkExport
        '
        Me.chkExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkExport.AutoSize = True
        Me.chkExport.Location = New System.Drawing.Point(146, 471)
        Me.chkExport.Name = "chkExport"
        Me.chkExport.Size = New System.Drawing.Size(192, 17)
        Me.chkExport.TabIndex = 4
        Me.chkExport.Text = "Export to Excel after format change"
        Me.chkExport.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(555, 470)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(95, 23)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Export to Excel"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(460, 470)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(93, 23)
        Me.Button3.TabIndex = 6
        Me.Button3.Text = "Open Excel file"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button4.Location = New System.Drawing.Point(355, 470)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(103, 23)
        Me.Button4.TabIndex = 7
        Me.Button4.Text = "Display formats"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'MoreColorsButton1
        '
        Me.MoreColorsButton1.Id = "da1ac55b-0537-44ac-82a5-75d26f8a277e"
        Me.MoreColorsButton1.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton1.Name = "MoreColorsButton1"
        Me.MoreColorsButton1.Size = New System.Drawing.Size(144, 21)
        Me.MoreColorsButton1.TabIndex = 2
        '
        'MoreColorsButton2
        '
        Me.MoreColorsButton2.Id = "55861e2f-cfa0-4561-95d6-7371848bcb99"
        Me.MoreColorsButton2.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton2.Name = "MoreColorsButton2"
        Me.MoreColorsButton2.Size = New System.Drawing.Size(144, 21)
        Me.MoreColorsButton2.TabIndex = 2
        '
        'frmTestFormatCells
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(678, 502)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.chkExport)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.ww)
        Me.Name = "frmTestFormatCells"
        Me.Text = "Test Format Cells"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ww As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents Button2 As Button
    Friend WithEvents chkExport As CheckBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents MoreColorsButton1 As Elegant.Ui.MoreColorsButton
    Friend WithEvents MoreColorsButton2 As Elegant.Ui.MoreColorsButton
    Friend WithEvents ColorDialog1 As ColorDialog
End Class
