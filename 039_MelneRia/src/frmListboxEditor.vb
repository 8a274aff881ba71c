''' <summary>
''' Edits a list-box definition that is stored as one pipe-separated string. Load splits ListboxData
''' into one line per item in the text box, and OK joins the lines back with "|" and writes the
''' result to ListboxData. When the constructor allows it, two check boxes add or remove the
''' "[Units]" and "[FreeInput]" markers at the end of the string. Callers set ListboxData before
''' showing the form and read it afterwards, and Cancel leaves it unchanged.
''' </summary>
Public Class frmListboxEditor
    Public ListboxData As String
    Dim AllowUnitsAndFreeInput As Boolean

    Sub New(AllowUnitsAndFreeInput As Boolean)
        Me.AllowUnitsAndFreeInput = AllowUnitsAndFreeInput
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' "|" separates items, so text that contains it would split into extra items; the save is
        ' refused and the form stays open.
        If txtList.Text.Contains("|") Then
            MsgBox(My.Resources.ListboxEditor_MsgMayNotContainComma, MsgBoxStyle.Critical, My.Resources.General_Error, CType(0, MsgBoxResult))
            Exit Sub
        End If
        ' Only leading and trailing CR and LF characters are trimmed, so blank lines inside the
        ' list become empty items, e.g. "a\r\nb\r\n" becomes "a|b".
        Dim trimmedList As String = txtList.Text.Trim(ControlChars.Cr, ControlChars.Lf)
        ListboxData = trimmedList.Replace(vbCrLf, "|")

        If AllowUnitsAndFreeInput Then
            If chkUnits.Checked Then
                If ListboxData = "" Then
                    ListboxData = "[Units]"
                Else
                    ListboxData &= "|[Units]"
                End If
            End If
            ' Free input is appended only when the string is non-empty, so an empty list with only
            ' free input checked stays "".
            If Not ListboxData = "" AndAlso chkFreeInput.Checked Then
                ListboxData &= "|[FreeInput]"
            End If
        End If

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub frmListboxEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ListboxData must be assigned before the form loads, because Nothing would throw on
        ' Contains or Replace.
        Dim CurrentListboxData As String = Me.ListboxData
        If AllowUnitsAndFreeInput Then
            If CurrentListboxData.Contains("[FreeInput]") Then
                Me.chkFreeInput.Checked = True
                ' Each marker is removed whether a "|" comes before it or not, e.g.
                ' "x|[Units]|[FreeInput]" becomes "x".
                CurrentListboxData = CurrentListboxData.Replace("|[FreeInput]", "").Replace("[FreeInput]", "")
            End If

            If CurrentListboxData.Contains("[Units]") Then
                Me.chkUnits.Checked = True
                CurrentListboxData = CurrentListboxData.Replace("|[Units]", "").Replace("[Units]", "")
            End If
        Else
            ' The form is made 50 pixels shorter to take up the space of the hidden check boxes.
            Me.Height -= 50
            Me.chkFreeInput.Visible = False
            Me.chkUnits.Visible = False
        End If
        CurrentListboxData = CurrentListboxData.Replace("|", vbCrLf)
        txtList.Text = CurrentListboxData
    End Sub

    Private Sub btnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim hintLocation As Point
        ' Places the hint label so its right edge sits 3 pixels left of the info button and its
        ' top 16 pixels below the button's top.
        hintLocation.X = btnInfo.Location.X - Me.lblText.Width - 3
        hintLocation.Y = btnInfo.Location.Y + 16
        Me.lblText.Location = hintLocation
        Me.lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        Me.lblText.Visible = False
    End Sub

    Private Sub frmListboxEditor_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        txtList.Focus()
    End Sub
End Class
