' Paints its background through base PaintBackground under a MainForm parent, otherwise through
' OnPaintBackground.
Namespace QDV
Friend Class ContentPanel
  Inherits Panel

  Protected Overrides Sub PaintBackground(pevent As PaintEventArgs)
    If TypeOf Parent Is MainForm Then
      MyBase.PaintBackground(pevent)
    Else
      MyBase.OnPaintBackground(pevent)
    End If
  End Sub
End Class
End Namespace
