Imports SpreadsheetGear

Namespace Quick_Devis.NET
Public Class WorkbookSimple
    Inherits MelneRia.MyWorkbookView

    'Evènement déclenché en cas de double clic
    Friend Event MyDoubleClick()

    Protected Overloads Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Select Case (e.Clicks)
            Case 1
                MyBase.OnMouseDown(e)
            Case 2
                'On peut laisser free again l'évènement
                Dim NewArg = New System.Windows.Forms.MouseEventArgs(e.Button, 1, e.X, e.Y, e.Delta)
                ' The base view gets a click count of 1, so it never handles a double click
                ' itself; MyDoubleClick fires after it.
                MyBase.OnMouseDown(NewArg)
                'Running the double click if it is necessary
                RaiseEvent MyDoubleClick()
        End Select
    End Sub

End Class
End Namespace
