''' <summary>
''' Lets the user pick a borrowing period. FillDays must run first; it lists 1 to MaxDays days after
''' the server date's midnight, each read as UTC and shown in local time. Button2 stores the picked
''' index plus one in BorrowForDays, Button1 stores zero, and both dispose the form.
''' </summary>
Public Class BorrowToken
  Private Loaded As Boolean = False
  Friend BorrowForDays As Integer = 0

  Friend Sub FillDays(MaxDays As Integer, ServerDateTime As DateTime)
    ComboBox1.Items.Clear()
    Dim today As DateTime = ServerDateTime
    Dim days As Double = Math.Floor(today.ToOADate) 'To get the date ONLY
    Dim done As DateTime
    Dim LDT As DateTime
    For n = 1 To MaxDays
      done = DateTime.FromOADate(days + n)
      LDT = done.ToLocalTime
      ComboBox1.Items.Add(LDT.ToLongDateString & " " & LDT.ToLongTimeString)
    Next
    ComboBox1.SelectedIndex = 0
  End Sub

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    BorrowForDays = 0
    Dispose()
  End Sub
  Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
    BorrowForDays = CInt(ComboBox1.SelectedIndex + 1)
    Dispose()
  End Sub
  End Class
