''' <summary>
''' Shows a help window that explains the filter wildcards (*, ?, #, ranges and negated ranges),
''' with localized text applied in the constructor after InitializeComponent. The caller must assign
''' Call_ClearFiltersList before the clear button is used. That button invokes the delegate and then
''' closes. Any exception, including one from an unassigned delegate, goes to Utility.MyError and
''' the window stays open.
''' </summary>
Public Class frmHelpOnFilter

    Public Delegate Sub ClearFiltersList()
    Public Call_ClearFiltersList As ClearFiltersList

    Public Sub New()
        InitializeComponent()
        LocalizeForm()
    End Sub

    Private Sub LocalizeForm()
        Me.Text = My.Resources.HELPONFILTER_FORM_TEXT
        lblFun1.Text = "*"
        lblFun2.Text = "?"
        lblFun3.Text = "#"
        lblFun4.Text = "[5-8]"
        lblFun5.Text = "[K-S]"
        lblFun6.Text = "[!K-S]"
        lblFun7.Text = My.Resources.FilterSampleValue
        lblFunDesc1.Text = My.Resources.HELPONFILTER_FunDesc1
        btnClearFiltersList.Text = My.Resources.HELPONFILTER_ClearFiltersList
        btnClose.Text = My.Resources.HELPONFILTER_Close
    End Sub
    Private Sub btnClearFiltersList_Click(sender As Object, e As EventArgs) Handles btnClearFiltersList.Click

        Try
            Call_ClearFiltersList.Invoke()
            Me.Close()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try


    End Sub
End Class
