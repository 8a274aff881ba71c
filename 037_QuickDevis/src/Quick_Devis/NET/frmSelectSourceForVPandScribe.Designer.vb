Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectSourceForVPandScribe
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectSourceForVPandScribe))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PanelWBS = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ListBoxSellingPriceWBS = New System.Windows.Forms.ListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListBoxQtyWBS = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelMinutes = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ListBoxSellingPricesMinutes = New System.Windows.Forms.ListBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ListBoxQtyMinutes = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.PanelWBS.SuspendLayout()
        Me.PanelMinutes.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Button1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PanelWBS
        '
        Me.PanelWBS.Controls.Add(Me.Label4)
        Me.PanelWBS.Controls.Add(Me.ListBoxSellingPriceWBS)
        Me.PanelWBS.Controls.Add(Me.Label3)
        Me.PanelWBS.Controls.Add(Me.ListBoxQtyWBS)
        Me.PanelWBS.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.PanelWBS, "PanelWBS")
        Me.PanelWBS.Name = "PanelWBS"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Name = "Label4"
        '
        'ListBoxSellingPriceWBS
        '
        Me.ListBoxSellingPriceWBS.FormattingEnabled = True
        resources.ApplyResources(Me.ListBoxSellingPriceWBS, "ListBoxSellingPriceWBS")
        Me.ListBoxSellingPriceWBS.Name = "ListBoxSellingPriceWBS"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Name = "Label3"
        '
        'ListBoxQtyWBS
        '
        Me.ListBoxQtyWBS.FormattingEnabled = True
        resources.ApplyResources(Me.ListBoxQtyWBS, "ListBoxQtyWBS")
        Me.ListBoxQtyWBS.Name = "ListBoxQtyWBS"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'PanelMinutes
        '
        Me.PanelMinutes.Controls.Add(Me.Label5)
        Me.PanelMinutes.Controls.Add(Me.ListBoxSellingPricesMinutes)
        Me.PanelMinutes.Controls.Add(Me.Label6)
        Me.PanelMinutes.Controls.Add(Me.ListBoxQtyMinutes)
        Me.PanelMinutes.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.PanelMinutes, "PanelMinutes")
        Me.PanelMinutes.Name = "PanelMinutes"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Name = "Label5"
        '
        'ListBoxSellingPricesMinutes
        '
        Me.ListBoxSellingPricesMinutes.FormattingEnabled = True
        resources.ApplyResources(Me.ListBoxSellingPricesMinutes, "ListBoxSellingPricesMinutes")
        Me.ListBoxSellingPricesMinutes.Name = "ListBoxSellingPricesMinutes"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Name = "Label6"
        '
        'ListBoxQtyMinutes
        '
        Me.ListBoxQtyMinutes.FormattingEnabled = True
        resources.ApplyResources(Me.ListBoxQtyMinutes, "ListBoxQtyMinutes")
        Me.ListBoxQtyMinutes.Name = "ListBoxQtyMinutes"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'frmSelectSourceForVPandScribe
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.PanelMinutes)
        Me.Controls.Add(Me.PanelWBS)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSelectSourceForVPandScribe"
        Me.Panel1.ResumeLayout(False)
        Me.PanelWBS.ResumeLayout(False)
        Me.PanelMinutes.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents PanelWBS As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents ListBoxSellingPriceWBS As ListBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ListBoxQtyWBS As ListBox
    Friend WithEvents Label1 As Label
    Friend WithEvents PanelMinutes As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents ListBoxSellingPricesMinutes As ListBox
    Friend WithEvents Label6 As Label
    Friend WithEvents ListBoxQtyMinutes As ListBox
End Class
End Namespace
