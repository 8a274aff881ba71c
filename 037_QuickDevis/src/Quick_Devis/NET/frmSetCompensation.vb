' Dialog asking whether to compensate in the WBS and/or in minutes. After it closes, the caller
' reads OKSelected, CompensateWBS and CompensateMinutes.
Namespace Quick_Devis.NET
Public Class frmSetCompensation

    Friend CompensateWBS As Boolean = False
    Friend CompensateMinutes As Boolean = False
    Friend OKSelected As Boolean = False

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        OKSelected = False
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        OKSelected = True
        ' The flags start False and are only raised here, so an unchecked box leaves them False; a
        ' hidden box still reports its initial checked state.
        If CheckBox1.Checked Then
            CompensateWBS = True
        End If
        If CheckBox2.Checked Then
            CompensateMinutes = True
        End If
        Me.Close()
    End Sub

    Sub New(AllowCompensateWBS As Boolean, AllowCompensateMinutes As Boolean, CompensateInWBS As Boolean, CompensateInMinutes As Boolean)
        InitializeComponent()
        If CompensateInWBS Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If
        If CompensateInMinutes Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If

        ' Hiding one option shifts the other box by 12 pixels toward where the hidden one was, so
        ' the visible box doesn't leave a gap.
        If AllowCompensateWBS Then
            CheckBox1.Visible = True
        Else
            CheckBox1.Visible = False
            CheckBox2.Top = CheckBox2.Top - 12
        End If

        If AllowCompensateMinutes Then
            CheckBox2.Visible = True
        Else
            CheckBox2.Visible = False
            CheckBox1.Top = CheckBox1.Top + 12
        End If

    End Sub
End Class
End Namespace
