' Shows a question dialog when updating estimate rows runs into a problem with one row, and
' records which of the offered choices the user picked. Each of the two constructors fills the
' title, message and row details, either from a numeric error code plus a data row or from an
' article check result. Both then set up the continue question, select the Continue button and
' call adaptbuttonWidth to line up the buttons. Each button handler stores its choice in
' ContinueResult and closes the form, so the caller reads that field once the dialog has closed.
Imports QDAPI.Estimate

Namespace Quick_Devis.NET
Public Class frmUpdateRowsQuestions


    ''' <summary>
    ''' Starts as No, so closing the window without pressing a button reads as No.
    ''' </summary>
    Public ContinueResult As ContinueResult = ContinueResult.No
    Public Sub New(drow As DataRow, ErrorNumber As Integer, DbaseFullName As String, CurrentRow As Integer, LastRow As Boolean, IdentifyOn As Integer)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

        Select Case ErrorNumber

            ' Only this code shows the two remove-reference buttons. The other codes shrink the
            ' form by 65 pixels instead. An unlisted code leaves the title, message and height
            ' unchanged.
            Case 30168

                Me.Text = My.Resources.UpdateRows_ArticleDoesNotExist
                Me.lblText.Text = String.Format(My.Resources.UpdateRows_FollowingArticleDoesNotExist, DbaseFullName)

                btnRemoveRef.Visible = True
                btnRemoveRefAlways.Visible = True


            Case 30175
                Me.Text = My.Resources.UpdateRows_DatabaseCannotBeOpened
                Me.lblText.Text = String.Format(My.Resources.UpdateRows_DatabaseCannotBeOpenedTxt, DbaseFullName, vbCrLf)
                Me.Height = Me.Height - 65

            Case 30176
                Me.Text = My.Resources.UpdateRows_DatabaseDoesNotExist
                Me.lblText.Text = String.Format(My.Resources.UpdateRows_DatabaseDoesNotExistTxt, DbaseFullName, vbCrLf)
                Me.Height = Me.Height - 65


        End Select

        ' On the last row there is no next row to ask about. The question text is cleared and the
        ' No and both always buttons are hidden, which leaves Continue and, for the first code,
        ' the single remove-reference button.
        If LastRow = False Then
            lblQuestion.Text = My.Resources.UpdateRows_ContinueWithNextRow
            btnNo.Text = My.Resources.General_No
        Else
            lblQuestion.Text = ""
            btnNo.Visible = False
            btnContinueAlways.Visible = False
            btnRemoveRefAlways.Visible = False

        End If

        Me.LblReplace.Text = Me.Text
        Me.lblItem.Text = My.Resources.Field_WBS_Item & ":"
        Me.lblRow.Text = My.Resources.Field_LineNumber & ":"
        Me.lblDescription.Text = My.Resources.Field_Description & ":"

        Me.lblReference.Text = My.Resources.Field_Reference & ":"
        Me.lblFamily.Text = My.Resources.Field_Family & ":"

        Me.lblManufacturer.Text = My.Resources.Field_Manufacturer & ":"

        Me.lblUserField.Text = My.Resources.Field_UserDefinedField & ":"

        Me.lblItem1.Text = drow("BoQLabel")

        Me.lblRow1.Text = CurrentRow

        ' IdentifyOn is read as bit flags that blank a field when set: 1 Reference, 2 Description,
        ' 4 Family, 8 Manufacturer, 16 UserDefinedField. For example, IdentifyOn = 5 blanks
        ' Reference and Family and shows the other three.
        lblDescription1.Text = If((IdentifyOn And 2) <> 0, "", drow("Description").ToString())
        lblReference1.Text = If((IdentifyOn And 1) <> 0, "", drow("Reference"))
        lblFamily1.Text = If((IdentifyOn And 4) <> 0, "", drow("Family").ToString())
        lblManufacturer1.Text = If((IdentifyOn And 8) <> 0, "", drow("Manufacturer").ToString())

        Me.lblUserField1.Text = If((IdentifyOn And 16) <> 0, "", drow("UserDefinedField").ToString())
        Me.PictureBox1.Image = SystemIcons.Question.ToBitmap

        Me.btnContinue.Select()

        adaptbuttonWidth()


    End Sub

    ''' <summary>
    ''' The branches are tested in order, so a missing database wins over reference problems.
    ''' forUpdate only counts when the earlier tests are false. Unlike the first constructor, the
    ''' height is always reduced by 65 and the item label is not filled.
    ''' </summary>
    Public Sub New(ArticleResult As QDAPI.Estimate.RecordArticleCheckResult, CurrentRow As Integer, LastRow As Boolean, Optional forUpdate As Boolean = False)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

        If ArticleResult.DbaseNotExisting Then

            Me.Text = My.Resources.UpdateRows_DatabaseDoesNotExist
            Me.lblText.Text = String.Format(My.Resources.UpdateRows_DatabaseDoesNotExistTxt, ArticleResult.DbaseFullPath, vbCrLf)

        ElseIf ArticleResult.WrongReferences And ArticleResult.ReferenceRecognitionFlag Then

            Me.Text = My.Resources.UpdateRows_NoReference
            Me.lblText.Text = String.Format(My.Resources.UpdateRows_NoReferenceTxt, vbCrLf)

        ElseIf ArticleResult.WrongReferences And ArticleResult.ReferenceRecognitionFlag = False Then

            Me.Text = My.Resources.UpdateRows_WrongReferenceFields
            Me.lblText.Text = String.Format(My.Resources.UpdateRows_NoReferencesTxt, vbCrLf)

        ElseIf ArticleResult.AlreadyExists = False And forUpdate = True Then

            Me.Text = My.Resources.ArticleDoesntExist
            Me.lblText.Text = String.Format(My.Resources.CannotUpdateNonExistingArticle, vbCrLf)

        Else
            Me.Text = ""
            Me.lblText.Text = "Development: Unknown error"
        End If
        Me.Height -= 65

        If LastRow = False Then
            lblQuestion.Text = My.Resources.UpdateRows_ContinueWithNextRow
            btnNo.Text = My.Resources.General_No
        Else
            lblQuestion.Text = ""
            btnNo.Visible = False
            btnContinueAlways.Visible = False
            btnRemoveRefAlways.Visible = False

        End If

        Me.LblReplace.Text = Me.Text


        Me.lblRow.Text = My.Resources.Field_LineNumber & ":"
        Me.lblDescription.Text = My.Resources.Field_Description & ":"

        Me.lblReference.Text = My.Resources.Field_Reference & ":"
        Me.lblFamily.Text = My.Resources.Field_Family & ":"


        Me.lblManufacturer.Text = My.Resources.Field_Manufacturer & ":"

        Me.lblUserField.Text = My.Resources.Field_UserDefinedField & ":"

        Me.lblRow1.Text = CurrentRow

        Me.lblDescription1.Text = ArticleResult.Description
        Me.lblReference1.Text = ArticleResult.Reference
        Me.lblFamily1.Text = ArticleResult.Family
        Me.lblManufacturer1.Text = ArticleResult.Manufacturer
        Me.lblUserField1.Text = ArticleResult.UserField

        Me.PictureBox1.Image = SystemIcons.Question.ToBitmap

        Me.btnContinue.Select()

        adaptbuttonWidth()

    End Sub

    ''' <summary>
    ''' Widens or narrows the three top buttons equally so that, with two 10-pixel gaps, they span
    ''' the width of the wider remove-reference button. For example, with a remove width of 300 and
    ''' three 80-pixel buttons, addwidth is (300 - 260) / 3, about 13.3. Stored in an Integer that
    ''' becomes 13, so each button is 93 wide and the row totals 299. If the top buttons are already
    ''' wider, addwidth is negative and they shrink.
    ''' </summary>
    Private Sub adaptbuttonWidth()
        Dim len1 = Me.btnContinue.Width
        Dim len2 = Me.btnContinueAlways.Width
        Dim len3 = Me.btnNo.Width
        Dim len4 = If(btnRemoveRef.Width > btnRemoveRefAlways.Width, btnRemoveRef.Width, btnRemoveRefAlways.Width)

        Dim addwidth As Integer = (len4 - (len1 + 10 + len2 + 10 + len3)) / 3

        btnContinue.Width += addwidth
        btnContinueAlways.Width += addwidth
        btnNo.Width += addwidth

        ' Continue keeps its position. The other two buttons are moved so each starts 10 pixels
        ' after the right edge of the button before it.
        Dim bpos As New Point
        bpos.X = btnContinue.Location.X + btnContinue.Width + 10
        bpos.Y = btnContinueAlways.Location.Y

        btnContinueAlways.Location = bpos

        bpos.X = bpos.X + 10 + btnContinueAlways.Width
        bpos.Y = btnNo.Location.Y

        btnNo.Location = bpos

        ' The form is 40 pixels wider than the button span, and both remove buttons are set to
        ' that common span width.
        Me.Width = len4 + 40

        btnRemoveRef.Width = len4
        btnRemoveRefAlways.Width = len4

    End Sub

    ''' <summary>
    ''' Each handler stores one choice and closes the form. A YesAlways or RemoveReferenceAlways
    ''' result is kept only in ContinueResult here, so the caller has to act on it.
    ''' </summary>
    Private Sub btnContinue_Click(sender As System.Object, e As System.EventArgs) Handles btnContinue.Click
        ContinueResult = QDAPI.Estimate.ContinueResult.YesOnce
        Me.Close()
    End Sub

    Private Sub btnNo_Click(sender As System.Object, e As System.EventArgs) Handles btnNo.Click
        ContinueResult = QDAPI.Estimate.ContinueResult.No
        Me.Close()
    End Sub

    Private Sub btnRemoveRef_Click(sender As Object, e As EventArgs) Handles btnRemoveRef.Click
        ContinueResult = QDAPI.Estimate.ContinueResult.RemoveReference
        Close()
    End Sub

    Private Sub btnContinueAlways_Click(sender As System.Object, e As System.EventArgs) Handles btnContinueAlways.Click
        ContinueResult = QDAPI.Estimate.ContinueResult.YesAlways
        Me.Close()
    End Sub

    Private Sub btnRemoveRefAlways_Click(sender As System.Object, e As System.EventArgs) Handles btnRemoveRefAlways.Click
        ContinueResult = QDAPI.Estimate.ContinueResult.RemoveReferenceAlways
        Me.Close()
    End Sub
End Class
End Namespace
