' Dialog that builds or reads a special column mnemonic. A mnemonic is a DESCRIPTION_ or UNIT_
' prefix, then a language code with hyphens turned into underscores, then an optional $ level
' suffix. The caller may preset Mnemonic before showing the form, and Load decodes it through
' GetSpecialColumnType to preselect the kind and language. The language itself comes from
' frmLanguageSelector. OK rebuilds Mnemonic and ProgressLevel from the chosen kind, language and
' progress entry.
Imports QDAPI

Public Class frmSpecialColumn
    ''' <summary>
    ''' Read in Load to preset the choices and overwritten on OK, e.g. en-US with level -3 gives
    ''' DESCRIPTION_en_US$_3.
    ''' </summary>
    Public Mnemonic As String
    ''' <summary>
    ''' Set on OK: 0 for the blank entry, 1 for Estimate, otherwise the chosen value from -1 to -20.
    ''' </summary>
    Public ProgressLevel As Integer
    Private ReturnLanguage As String

    ''' <summary>
    ''' Aliases share values with DescriptionLanguage or UnitLanguage, so a Select Case on any alias
    ''' matches the same results.
    ''' </summary>
    Public Enum SpecialColumnType
        None = 0
        DescriptionLanguage = 1
        UnitLanguage = 2
        ' The names the estimate windows (part 037) use for the same kinds of column.
        Description = DescriptionLanguage
        DescriptionColumn = DescriptionLanguage
        BEDescription = DescriptionLanguage
        DescriptionExtension = DescriptionLanguage
        ColumnLanguage = DescriptionLanguage
        Language = DescriptionLanguage
        Languages = DescriptionLanguage
        Unit = UnitLanguage
        UnitColumn = UnitLanguage
        BEUnit = UnitLanguage
        UnitExtension = UnitLanguage
        ' Other special columns the estimate windows know; GetSpecialColumnType does not give them.
        FunctionColumn = 3
        LetterColumn = 4
        UsedByBottomUp = 5
        UsedByCoeffSpread = 6
        InputColumn = 7
        InputColumnMass = 8
        RoundedColumn = 9
        ManualGroupNumber = 10
        ColumnTotal = 11
        ColumnNormalMinutes = 12
        ColumnAlternateMinutes = 13
    End Enum
    Public Sub New(ByVal Location As Point)
        Me.New(Location, False)

    End Sub

    Public Sub New(ByVal Location As Point, hideProgressSelection As Boolean)
        InitializeComponent()
        Me.Location = Location
        Me.StartPosition = FormStartPosition.Manual
        If hideProgressSelection Then
            Label4.Visible = False
            cmbProgress.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Seeds the selector with the text box contents. On OK it keeps the bare language code for the
    ''' mnemonic and shows Country [code] in the text box.
    ''' </summary>
    Private Sub btnLanguage_Click(sender As Object, e As EventArgs) Handles btnLanguage.Click
        Dim Frm As New frmLanguageSelector(btnLanguage, Nothing) With {.Language = txtLanguage.Text}
        If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ReturnLanguage = Frm.Language
            txtLanguage.Text = Frm.Country & " [" & Frm.Language & "]"
        End If
        Frm.Dispose()
    End Sub

    ''' <summary>
    ''' Does nothing unless a kind is chosen. With no language it warns and keeps the form open;
    ''' otherwise setting DialogResult closes the modal form.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If (rbDescription.Checked Or rbUnit.Checked) Then
            If ReturnLanguage = "" Then
                MdlCommonIXDAZA.MsgBox(My.Resources.ALanguageMustBeSelected, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            Else
                If rbDescription.Checked Then
                    Mnemonic = "Description".ToUpper & "_" & ReturnLanguage.Replace("-", "_")
                Else
                    Mnemonic = "Unit".ToUpper & "_" & ReturnLanguage.Replace("-", "_")
                End If

                Select Case cmbProgress.SelectedItem
                    Case ""
                        ProgressLevel = 0
                    Case "Estimate"
                        ProgressLevel = 1
                        Mnemonic += "$1"
                    Case Else
                        ' A level such as -3 gives ProgressLevel -3 and the suffix $_3, because
                        ' the minus becomes an underscore.
                        ProgressLevel = CInt(cmbProgress.SelectedItem)
                        Mnemonic &= "$" & ProgressLevel.ToString.Replace("-", "_")
                End Select

                Me.DialogResult = DialogResult.OK
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmSpecialColumn_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Language As String = ""
        ' An unset or unrecognised mnemonic yields None and leaves both radio buttons unchanged.
        Select Case GetSpecialColumnType(Mnemonic, Language)
            Case SpecialColumnType.DescriptionLanguage
                rbDescription.Checked = True
                ReturnLanguage = Language
            Case SpecialColumnType.UnitLanguage
                rbUnit.Checked = True
                ReturnLanguage = Language
            Case SpecialColumnType.None
                'do nothing
        End Select

        cmbProgress.Items.Add("")
        cmbProgress.Items.Add("Estimate")
        ' The list holds 22 entries: blank, Estimate, then -1 down to -20.
        For i As Integer = -1 To -20 Step -1
            cmbProgress.Items.Add(i.ToString)
        Next

    End Sub

    ''' <summary>
    ''' Drops any $ level suffix and strips the prefix to get the language. It accepts only a
    ''' two-character code, or a five-character one with an underscore at index 2. For example,
    ''' DESCRIPTION_en_US$-3 gives Language en-US and DescriptionLanguage.
    ''' </summary>
    Public Shared Function GetSpecialColumnType(Mnemonic As String, ByRef Language As String) As SpecialColumnType
        If (Mnemonic IsNot Nothing) Then
            If (Mnemonic.Contains("$")) Then
                'don't care about level, remove it.
                Mnemonic = Mnemonic.Substring(0, Mnemonic.IndexOf("$"))
            End If
        End If

        Dim RetCode As SpecialColumnType
        Dim TmpLanguage As SpecialColumnType = SpecialColumnType.None

        If (Mnemonic <> "") Then
            If Mnemonic.StartsWith("Description".ToUpper() & "_") Then
                TmpLanguage = SpecialColumnType.DescriptionLanguage
                Language = Mnemonic.Replace("Description".ToUpper() & "_", "")
            ElseIf Mnemonic.StartsWith("Unit".ToUpper() & "_") Then
                TmpLanguage = SpecialColumnType.UnitLanguage
                Language = Mnemonic.Replace("Unit".ToUpper() & "_", "")
            End If
        End If

        ' Language keeps the caller's value when no prefix matched; Load passes an empty string,
        ' which gives None.
        Select Case Language.Length
            Case 2
                RetCode = TmpLanguage
            Case 5
                ' A five-character code without an underscore at index 2 leaves RetCode at its
                ' default, None.
                If Language.Substring(2, 1) = "_" Then
                    Language = Language.Replace("_", "-")
                    RetCode = TmpLanguage
                End If
            Case Else
                RetCode = SpecialColumnType.None
        End Select

        Return RetCode
    End Function
End Class
