Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSettings
    Inherits System.Windows.Forms.Form

    'Form redéfinit la méthode Dispose pour nettoyer la liste des composants.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintSettings))
        Me.cmbPrinter = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCopies = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbAllPages = New System.Windows.Forms.RadioButton()
        Me.rbCurrentPage = New System.Windows.Forms.RadioButton()
        Me.rbPages = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtCurrent = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lnkPageSettings = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'cmbPrinter
        '
        Me.cmbPrinter.FormattingEnabled = True
        resources.ApplyResources(Me.cmbPrinter, "cmbPrinter")
        Me.cmbPrinter.Name = "cmbPrinter"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'txtCopies
        '
        resources.ApplyResources(Me.txtCopies, "txtCopies")
        Me.txtCopies.Name = "txtCopies"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'rbAllPages
        '
        resources.ApplyResources(Me.rbAllPages, "rbAllPages")
        Me.rbAllPages.Name = "rbAllPages"
        Me.rbAllPages.TabStop = True
        Me.rbAllPages.UseVisualStyleBackColor = True
        '
        'rbCurrentPage
        '
        resources.ApplyResources(Me.rbCurrentPage, "rbCurrentPage")
        Me.rbCurrentPage.Name = "rbCurrentPage"
        Me.rbCurrentPage.TabStop = True
        Me.rbCurrentPage.UseVisualStyleBackColor = True
        '
        'rbPages
        '
        resources.ApplyResources(Me.rbPages, "rbPages")
        Me.rbPages.Name = "rbPages"
        Me.rbPages.TabStop = True
        Me.rbPages.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtFrom
        '
        resources.ApplyResources(Me.txtFrom, "txtFrom")
        Me.txtFrom.Name = "txtFrom"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtTo
        '
        resources.ApplyResources(Me.txtTo, "txtTo")
        Me.txtTo.Name = "txtTo"
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtCurrent
        '
        resources.ApplyResources(Me.txtCurrent, "txtCurrent")
        Me.txtCurrent.Name = "txtCurrent"
        '
        'Timer1
        '
        '
        'lnkPageSettings
        '
        resources.ApplyResources(Me.lnkPageSettings, "lnkPageSettings")
        Me.lnkPageSettings.Name = "lnkPageSettings"
        Me.lnkPageSettings.TabStop = True
        '
        'frmPrintSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lnkPageSettings)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.rbPages)
        Me.Controls.Add(Me.rbCurrentPage)
        Me.Controls.Add(Me.rbAllPages)
        Me.Controls.Add(Me.txtTo)
        Me.Controls.Add(Me.txtCurrent)
        Me.Controls.Add(Me.txtFrom)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtCopies)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbPrinter)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmbPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCopies As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbAllPages As System.Windows.Forms.RadioButton
    Friend WithEvents rbCurrentPage As System.Windows.Forms.RadioButton
    Friend WithEvents rbPages As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtCurrent As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lnkPageSettings As LinkLabel
End Class
End Namespace
