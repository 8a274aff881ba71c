' Shows one article's fields and asks the user whether to replace, overwrite, record or delete it,
' with the wording set by a mode. The constructor stores the mode, fills a two-column list of
' field labels and values, and presets the check boxes. The Load handler then applies the texts
' for that mode. The two check boxes clear each other when clicked, and the OK and Cancel handlers
' turn their state into the public Result field.
Namespace Quick_Devis.NET
Public Class frmReplaceArticles

    ''' <summary>
    ''' The mode only chooses which resource texts Localize puts on the labels and check boxes; the
    ''' click handlers behave the same in every mode.
    ''' </summary>
    Public Enum FormMode
        Replace
        OverwriteExcel
        OverwriteWord
        RecordExcel
        RecordWord
        DeleteExcel
        DeleteWord
    End Enum

    ''' <summary>
    ''' OK produces Replace, ReplaceAll or NoReplace, and Cancel produces ReplaceNone.
    ''' </summary>
    Public Enum Answer
        Replace
        NoReplace
        ReplaceAll
        ReplaceNone
    End Enum

    Private mode As FormMode
    ''' <summary>
    ''' NoReplace remains if neither button handler runs, and also when OK matches none of its
    ''' branches.
    ''' </summary>
    Public Result As Answer = Answer.NoReplace

    ''' <summary>
    ''' The mode is stored before InitializeComponent so that Localize, run later from Load, can
    ''' read it. NrLines and Replace set the check boxes, and the remaining strings fill the list.
    ''' </summary>
    Public Sub New(ByVal Mode As FormMode, ByVal Description As String, ByVal Reference As String, ByVal Family As String, ByVal Manufacturer As String, ByVal UserField As String, ByVal NrLines As Integer, ByVal Replace As Boolean)
        ' Cet appel est requis par le concepteur.
        Me.mode = Mode
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        If NrLines = 1 Then
            ' With a single line the to-all choice is hidden: NrLines = 1 hides it, while NrLines
            ' = 3 keeps it visible.
            Me.ChkYesToAll.Visible = False
        End If

        ' Presets the single-item answer so that pressing OK straight away gives Replace when
        ' Replace is True.
        Me.ChkYes.Checked = Replace

        ' Each row pairs a localized field label with the article value as its sub-item, always in
        ' this fixed order.
        Me.lwArticle.Items.Add(My.Resources.Resources.Field_Description).SubItems.Add(Description)
        Me.lwArticle.Items.Add(My.Resources.Resources.Field_Reference).SubItems.Add(Reference)
        Me.lwArticle.Items.Add(My.Resources.Resources.Field_Family).SubItems.Add(Family)
        Me.lwArticle.Items.Add(My.Resources.Resources.Field_Manufacturer).SubItems.Add(Manufacturer)
        Me.lwArticle.Items.Add(My.Resources.Resources.Field_UserDefinedField).SubItems.Add(UserField)
    End Sub

    Private Sub frmReplaceArticles_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Localize()
    End Sub

    Private Sub Localize()

        Select Case Me.mode
            Case FormMode.Replace
                Me.LblQuestion.Text = My.Resources.Resources.ReplaceArticles_Caption_Replace
                Me.LblText.Text = My.Resources.Resources.ReplaceArticles_Text_Replace
                Me.ChkYes.Text = My.Resources.Resources.ReplaceArticles_Button1_Replace
                Me.ChkYesToAll.Text = My.Resources.Resources.ReplaceArticles_Button3_Replace
            Case FormMode.OverwriteExcel
                Me.LblQuestion.Text = My.Resources.Resources.ReplaceArticles_Caption_OverwriteExcel
                Me.LblText.Text = My.Resources.Resources.ReplaceArticles_Text_OverwriteExcel
                Me.ChkYes.Text = My.Resources.Resources.ReplaceArticles_Button1_OverWriteExcel
                Me.ChkYesToAll.Text = My.Resources.Resources.ReplaceArticles_Button3_OverWriteExcel
            Case FormMode.OverwriteWord
                Me.LblQuestion.Text = My.Resources.Resources.ReplaceArticles_Caption_OverwriteWord
                Me.LblText.Text = My.Resources.Resources.ReplaceArticles_Text_OverwriteWord
                Me.ChkYes.Text = My.Resources.Resources.ReplaceArticles_Button1_OverWriteWord
                Me.ChkYesToAll.Text = My.Resources.Resources.ReplaceArticles_Button3_OverWriteWord
            Case FormMode.RecordExcel
                Me.LblQuestion.Text = My.Resources.Resources.ReplaceArticles_Caption_RecordExcel
                Me.LblText.Text = My.Resources.Resources.ReplaceArticles_Text_RecordExcel
                Me.ChkYes.Text = My.Resources.Resources.ReplaceArticles_Button1_RecordExcel
                Me.ChkYesToAll.Text = My.Resources.Resources.ReplaceArticles_Button3_RecordExcel
            Case FormMode.RecordWord
                Me.LblQuestion.Text = My.Resources.Resources.ReplaceArticles_Caption_RecordWord
                Me.LblText.Text = My.Resources.Resources.ReplaceArticles_Text_RecordWord
                Me.ChkYes.Text = My.Resources.Resources.ReplaceArticles_Button1_RecordWord
                Me.ChkYesToAll.Text = My.Resources.Resources.ReplaceArticles_Button3_RecordWord
            Case FormMode.DeleteExcel
                Me.LblQuestion.Text = My.Resources.Resources.ReplaceArticles_Caption_DeleteExcel
                ' The delete modes reuse the overwrite body text; only their caption and check box
                ' texts differ.
                Me.LblText.Text = My.Resources.Resources.ReplaceArticles_Text_OverwriteExcel
                Me.ChkYes.Text = My.Resources.Resources.ReplaceArticles_Button1_DeleteExcel
                Me.ChkYesToAll.Text = My.Resources.Resources.ReplaceArticles_Button3_DeleteExcel
            Case FormMode.DeleteWord
                Me.LblQuestion.Text = My.Resources.Resources.ReplaceArticles_Caption_DeleteWord
                Me.LblText.Text = My.Resources.Resources.ReplaceArticles_Text_OverwriteWord
                Me.ChkYes.Text = My.Resources.Resources.ReplaceArticles_Button1_DeleteWord
                Me.ChkYesToAll.Text = My.Resources.Resources.ReplaceArticles_Button3_DeleteWord
        End Select

    End Sub

    ''' <summary>
    ''' Clearing the other box keeps at most one option checked by clicking. Unchecking this box
    ''' still clears to-all, which leaves both unchecked.
    ''' </summary>
    Private Sub ChkYes_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ChkYes.Click
        Me.ChkYesToAll.Checked = False
    End Sub

    Private Sub ChkYesToAll_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ChkYesToAll.Click
        Me.ChkYes.Checked = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOK.Click
        ' ChkYes is tested first, so it decides the answer if both boxes were somehow checked.
        If Me.ChkYes.CheckState = CheckState.Checked Then
            Me.Result = Answer.Replace
        ElseIf Me.ChkYesToAll.CheckState = CheckState.Checked Then
            Me.Result = Answer.ReplaceAll
        ElseIf Me.ChkYes.CheckState = CheckState.Unchecked Then
            Me.Result = Answer.NoReplace
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Only Result is set here; this handler does not call Close itself.
        Me.Result = Answer.ReplaceNone
    End Sub

End Class
End Namespace
