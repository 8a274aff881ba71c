' User control showing a message and, unless Init asks for text only, the current page, the
' expected end page and a close button. Adapt formats both numbers into resource strings. Center
' keeps Panel2 in the middle of Panel1 on every resize: widths 300 and 100 give x = 100. Clicking
' close disposes the control.
Imports My.Resources
Namespace Quick_Devis.NET
Public Class ucPaginating


    Sub Adapt(CurrentValue As Integer, EndValue As Integer)
        lblCurrent.Text = String.Format(Resources.CurrentPage, CurrentValue)
        lblExpected.Text = String.Format(Resources.ExpectedEndPage, EndValue)
    End Sub

    Sub Center()
        Panel2.Location = New Point((Panel1.Width - Panel2.Width) / 2, (Panel1.Height - Panel2.Height) / 2)
    End Sub

    Private Sub Panel1_SizeChanged(sender As Object, e As EventArgs) Handles Panel1.SizeChanged
        Center()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click

        Me.Dispose()

    End Sub

    Sub Init(displaytext As String, TextOnly As Boolean)
        lblText.Text = displaytext
        If TextOnly Then
            lblCurrent.Visible = False
            lblExpected.Visible = False
            btnClose.Visible = False
        Else
            lblCurrent.Visible = True
            lblExpected.Visible = True
            btnClose.Visible = True

            lblCurrent.Text = ""
            lblExpected.Text = ""

        End If

    End Sub
End Class
End Namespace
