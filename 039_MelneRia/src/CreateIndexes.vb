''' <summary>
''' A dialog that gathers index-creation options: one breakdown column picked by radio buttons, plus
''' publish flags from checkboxes, which the caller reads through the read-only properties after the
''' dialog closes with OK. Load checks Manufacturer, which also sets the publish caption through the
''' shared radio handler, and the delete option is usable only while publishing is checked.
''' </summary>
Public Class CreateIndexes

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub
  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles btnOK.Click

    ' Setting DialogResult closes a modal dialog and hands this result back to the caller of
    ' ShowDialog.
    Me.DialogResult = DialogResult.OK

  End Sub

  Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click

    Me.DialogResult = DialogResult.Cancel

  End Sub
  Public ReadOnly Property BreakdownColumnName As String
    Get
      If rbManufacturer.Checked Then Return "Manufacturer"
      If rbFamily.Checked Then Return "Family"
      If rbUserDefinedField.Checked Then Return "UserDefinedField"
      If rbReference.Checked Then Return "Reference"
      If rbDescription.Checked Then Return "Description"
      ' Reached only when no breakdown button is checked.
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property ToPublishDatabases As Boolean
    Get
      Return Me.chkPublishDatabases.Checked
    End Get
  End Property
  Public ReadOnly Property ToDeletePublishDatabases As Boolean
    Get
      ' Disabling the delete checkbox does not clear it, so this check keeps the flag False
      ' whenever publishing is off.
      Return ToPublishDatabases AndAlso Me.chkDeletePublishDatabases.Checked
    End Get
  End Property
  Public ReadOnly Property ToPublishRebateManufacturers As Boolean
    Get
      Return Me.chkPublishRebatesManufacturers.Checked
    End Get
  End Property
  Public ReadOnly Property ToPublishRebateCodes As Boolean
    Get
      Return Me.chkPublishRebateCodes.Checked
    End Get
  End Property


  Private Sub CreateIndexes_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Checking this button fires the shared CheckedChanged handler, which writes the publish
    ' caption before the form shows.
    rbManufacturer.Checked = True
  End Sub

  Private Sub rbManufacturer_CheckedChanged(sender As Object, e As EventArgs) Handles rbManufacturer.CheckedChanged, rbFamily.CheckedChanged, rbUserDefinedField.CheckedChanged, rbReference.CheckedChanged, rbDescription.CheckedChanged
    ' Every breakdown button is handled; only the button becoming checked sets the caption.
    Dim rb As RadioButton = CType(sender, RadioButton)
    If rb.Checked Then chkPublishDatabases.Text = String.Format(My.Resources.PublishData, rb.Text)
  End Sub

  Private Sub chkPublishDatabases_CheckedChanged(sender As Object, e As EventArgs) Handles chkPublishDatabases.CheckedChanged
    chkDeletePublishDatabases.Enabled = chkPublishDatabases.Checked
  End Sub

  Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
    Dim p As Point
    ' Puts the tip's right edge 3 pixels left of the button, e.g. button X 200 and tip width 150
    ' give X 47.
    p.X = btnInfo.Location.X - TxtDrag.Width - 3
    p.Y = btnInfo.Location.Y + 16
    TxtDrag.Location = p
    TxtDrag.Visible = True
  End Sub

  Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
    TxtDrag.Visible = False
  End Sub

  Private Sub CreateIndexes_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
    clHelp.GetHelp(Me, "SQL_databases", "index")
    ' Marking the event handled stops the default help processing.
    hlpevent.Handled = True
  End Sub
End Class
