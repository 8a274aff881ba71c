<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InsertConditionalRuleDialog
    Inherits System.Windows.Forms.Form

    'Form réécrit la méthode Dispose pour nettoyer la liste des composants.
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InsertConditionalRuleDialog))
		Me.Label1 = New System.Windows.Forms.Label()
		Me.rbAtEnd = New System.Windows.Forms.RadioButton()
		Me.rbBeforeRule = New System.Windows.Forms.RadioButton()
		Me.ListBox1 = New System.Windows.Forms.ListBox()
		Me.btnOK = New System.Windows.Forms.Button()
		Me.btnCancel = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'Label1
		'
		resources.ApplyResources(Me.Label1, "Label1")
		Me.Label1.Name = "Label1"
		'
		'rbAtEnd
		'
		resources.ApplyResources(Me.rbAtEnd, "rbAtEnd")
		Me.rbAtEnd.Name = "rbAtEnd"
		Me.rbAtEnd.TabStop = True
		Me.rbAtEnd.UseVisualStyleBackColor = True
		'
		'rbBeforeRule
		'
		resources.ApplyResources(Me.rbBeforeRule, "rbBeforeRule")
		Me.rbBeforeRule.Name = "rbBeforeRule"
		Me.rbBeforeRule.TabStop = True
		Me.rbBeforeRule.UseVisualStyleBackColor = True
		'
		'ListBox1
		'
		Me.ListBox1.FormattingEnabled = True
		resources.ApplyResources(Me.ListBox1, "ListBox1")
		Me.ListBox1.Name = "ListBox1"
		'
		'btnOK
		'
		resources.ApplyResources(Me.btnOK, "btnOK")
		Me.btnOK.Name = "btnOK"
		Me.btnOK.UseVisualStyleBackColor = True
		'
		'btnCancel
		'
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.btnCancel, "btnCancel")
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.UseVisualStyleBackColor = True
		'
		'InsertConditionalRuleDialog
		'
		Me.AcceptButton = Me.btnOK
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.btnCancel
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOK)
		Me.Controls.Add(Me.ListBox1)
		Me.Controls.Add(Me.rbBeforeRule)
		Me.Controls.Add(Me.rbAtEnd)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Name = "InsertConditionalRuleDialog"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents Label1 As Label
	Friend WithEvents rbAtEnd As RadioButton
	Friend WithEvents rbBeforeRule As RadioButton
	Friend WithEvents ListBox1 As ListBox
	Friend WithEvents btnOK As Button
	Friend WithEvents btnCancel As Button
End Class
