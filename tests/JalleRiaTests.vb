''' <summary>
''' Checks that CheckAuth answers "NO" for a product ID that is only a space. A timer closes
''' whatever forms the check opens, so its modal message cannot block the test.
''' </summary>
Public Class JalleRiaTests

    ''' <summary>Closes the modal message the check shows, as a user would.</summary>
    Friend Shared Function CloseDialogsSoon() As Timer
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               ' Every 300 ms, all open forms are closed. ToList copies the
                               ' collection first, because closing a form changes
                               ' Application.OpenForms during the loop.
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   f.Close()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub CheckAuthRefusesADatabaseWithoutProductId()
        Dim check As New JalleRia.CheckMITANIAAuth With {.ProductID = " "}
        Dim t = CloseDialogsSoon()
        Assert.Equal("NO", check.CheckAuth())
        t.Stop()
    End Sub

End Class
