<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmExportMsProject
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExportMsProject))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ChkExportContstraints = New System.Windows.Forms.CheckBox()
        Me.ChkOpenUnderMsProject = New System.Windows.Forms.CheckBox()
        Me.ChkAutoSchedule = New System.Windows.Forms.CheckBox()
        Me.ChkExportCalendars = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ChkExportContstraints)
        Me.Panel1.Controls.Add(Me.ChkOpenUnderMsProject)
        Me.Panel1.Controls.Add(Me.ChkAutoSchedule)
        Me.Panel1.Controls.Add(Me.ChkExportCalendars)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.CheckedListBox1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ChkExportContstraints
        '
        resources.ApplyResources(Me.ChkExportContstraints, "ChkExportContstraints")
        Me.ChkExportContstraints.Checked = True
        Me.ChkExportContstraints.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkExportContstraints.Name = "ChkExportContstraints"
        Me.ChkExportContstraints.UseVisualStyleBackColor = True
        '
        'ChkOpenUnderMsProject
        '
        resources.ApplyResources(Me.ChkOpenUnderMsProject, "ChkOpenUnderMsProject")
        Me.ChkOpenUnderMsProject.Name = "ChkOpenUnderMsProject"
        Me.ChkOpenUnderMsProject.UseVisualStyleBackColor = True
        '
        'ChkAutoSchedule
        '
        resources.ApplyResources(Me.ChkAutoSchedule, "ChkAutoSchedule")
        Me.ChkAutoSchedule.Name = "ChkAutoSchedule"
        Me.ChkAutoSchedule.UseVisualStyleBackColor = True
        '
        'ChkExportCalendars
        '
        resources.ApplyResources(Me.ChkExportCalendars, "ChkExportCalendars")
        Me.ChkExportCalendars.Checked = True
        Me.ChkExportCalendars.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkExportCalendars.Name = "ChkExportCalendars"
        Me.ChkExportCalendars.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.FormattingEnabled = True
        resources.ApplyResources(Me.CheckedListBox1, "CheckedListBox1")
        Me.CheckedListBox1.Name = "CheckedListBox1"
        '
        'ProgressBar1
        '
        resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
        Me.ProgressBar1.Name = "ProgressBar1"
        '
        'frmExportMsProject
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmExportMsProject"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ChkExportContstraints As CheckBox
    Friend WithEvents ChkOpenUnderMsProject As CheckBox
    Friend WithEvents ChkAutoSchedule As CheckBox
    Friend WithEvents ChkExportCalendars As CheckBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckedListBox1 As CheckedListBox
    Friend WithEvents ProgressBar1 As ProgressBar
End Class
