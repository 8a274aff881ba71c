' Shows a dialog that edits the one hyperlink on a worksheet cell through SpreadsheetGear. The
' constructor reads any link whose range address equals the cell's and keeps a copy of it. It
' sorts that link into a type by its address prefix and fills the combo box and text boxes. The
' text boxes write their trimmed text back into private fields, and the combo handler reloads the
' boxes from those fields and enables only the ones the chosen type uses. OK deletes the cell's
' link and adds one built from the fields; if adding fails, it puts the old link back.
Imports SpreadsheetGear
Imports LorsaTro.Common

Public Class FrmHyperlink
    ''' <summary>
    ''' Values must follow the order of the items added to cmbLinkType in the constructor, since the
    ''' selection handler casts SelectedIndex straight to this type.
    ''' </summary>
    Private Enum LinkType
        None = 0
        Web_Address = 1
        Email_Address = 2
        Existing_File = 3
        Place_in_This_Workbook = 4
    End Enum

    Private _Address As String = ""
    Private _ScreenTip As String = ""
    Private _EmailSubject As String = ""
    Private _TextToDisplay As String = ""
    Private _SubAddress As String = ""

    ' The link found on the cell when the dialog opened: Address, SubAddress, ScreenTip,
    ' TextToDisplay, EmailSubject.
    Private _HadLink As Boolean = False
    Private _OrigLink As String() = {"", "", "", "", ""}

    ''' <summary>
    ''' While True, the TextChanged handlers leave their fields alone, so a box can be blanked
    ''' without losing the value kept for a later type switch.
    ''' </summary>
    Private Avoid As Boolean = False
    ''' <summary>
    ''' Cell fill colour read when the dialog opens; OK writes it back if the cell's colour differs
    ''' after the new link is added.
    ''' </summary>
    Private BkCol As New SpreadsheetGear.Color

    Private _CellIn As IRange

    ''' <summary>
    ''' Turns Nothing into an empty string so the Trim, ToLower and comparisons that follow never
    ''' run on Nothing.
    ''' </summary>
    Private Function CheckIfNothing(ObjectString As String) As String
        If IsNothing(ObjectString) Then
            Return ""
        Else
            Return ObjectString
        End If
    End Function

    Public Sub New(ByRef CellIn As IRange)


        InitializeComponent()
        _CellIn = CellIn

        If Not IsNothing(_CellIn) Then
            If Not IsNothing(_CellIn.Worksheet) Then
                ' Only a link whose range address is exactly the cell's address counts, and the
                ' first such link wins.
                For i As Integer = 0 To _CellIn.Worksheet.Hyperlinks.Count - 1 Step 1
                    If _CellIn.Worksheet.Hyperlinks(i).Range.Address = _CellIn.Address Then
                        _Address = CheckIfNothing(_CellIn.Worksheet.Hyperlinks(i).Address).ToString.Trim
                        _ScreenTip = CheckIfNothing(_CellIn.Worksheet.Hyperlinks(i).ScreenTip).ToString.Trim
                        _EmailSubject = CheckIfNothing(_CellIn.Worksheet.Hyperlinks(i).EmailSubject).ToString.Trim
                        _TextToDisplay = CheckIfNothing(_CellIn.Worksheet.Hyperlinks(i).TextToDisplay).ToString.Trim
                        _SubAddress = CheckIfNothing(_CellIn.Worksheet.Hyperlinks(i).SubAddress).ToString.Trim
                        _HadLink = True
                        _OrigLink = {_Address, _SubAddress, _ScreenTip, _TextToDisplay, _EmailSubject}
                        Exit For
                    End If
                Next
            End If
            BkCol = _CellIn.Interior.Color
        End If

        cmbLinkType.Items.Clear()
        cmbLinkType.Items.AddRange({My.Resources.Resources.Hyper_None,
                                    My.Resources.Resources.Hyper_WebAddress,
                                    My.Resources.Resources.Hyper_EMailAddress,
                                    My.Resources.Resources.Hyper_ExistingFile,
                                    My.Resources.Resources.Hyper_PlaceInThisWorkbook})

        ' A link with a sub address is edited through that sub address; for example SubAddress
        ' "Sheet2!A1" becomes the address text, matches no prefix below and so opens as a place in
        ' this workbook.
        If CheckIfNothing(_SubAddress).Trim <> "" Then
            _Address = CheckIfNothing(_SubAddress).Trim
        End If

        ' Setting these boxes raises their TextChanged handlers, which store the trimmed text back
        ' into the same fields.
        TxtAddress.Text = CheckIfNothing(_Address)
        TxtEmailSubject.Text = CheckIfNothing(_EmailSubject)
        TxtTextToDisplay.Text = CheckIfNothing(_TextToDisplay)
        TxtScreenTip.Text = CheckIfNothing(_ScreenTip)

        If Trim(CheckIfNothing(_Address)) = "" Then
            cmbLinkType.Text = My.Resources.Resources.Hyper_None
        ElseIf Microsoft.VisualBasic.Left(CheckIfNothing(_Address).ToLower, Len("mailto:")) = "mailto:".ToLower Then
            cmbLinkType.Text = My.Resources.Resources.Hyper_EMailAddress
            _Address = Mid(CheckIfNothing(_Address), Len("mailto:") + 1).Trim
            TxtAddress.Text = CheckIfNothing(_Address)
        ElseIf Microsoft.VisualBasic.Left(CheckIfNothing(_Address).ToLower, Len("file://")) = "file://".ToLower Then
            cmbLinkType.Text = My.Resources.Resources.Hyper_ExistingFile
            _Address = Mid(CheckIfNothing(_Address), Len("file://") + 1).Trim
            TxtAddress.Text = _Address
        ElseIf Microsoft.VisualBasic.Left(CheckIfNothing(_Address).ToLower, Len("http://")) = "http://".ToLower Then
            cmbLinkType.Text = My.Resources.Resources.Hyper_WebAddress
        ElseIf Microsoft.VisualBasic.Left(CheckIfNothing(_Address).ToLower, Len("ftp://")) = "ftp://".ToLower Then
            cmbLinkType.Text = My.Resources.Resources.Hyper_WebAddress
        ElseIf Microsoft.VisualBasic.Left(CheckIfNothing(_Address).ToLower, Len("https://")) = "https://".ToLower Then
            cmbLinkType.Text = My.Resources.Resources.Hyper_WebAddress
        ElseIf Microsoft.VisualBasic.Left(CheckIfNothing(_Address).ToLower, Len("ftps://")) = "ftps://".ToLower Then
            cmbLinkType.Text = My.Resources.Resources.Hyper_WebAddress
        Else
            cmbLinkType.Text = My.Resources.Resources.Hyper_PlaceInThisWorkbook
        End If
    End Sub

    Private Sub cmbLinkType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLinkType.SelectedIndexChanged
        ' A SelectedIndex of -1 matches no case below, so only the boxes are reloaded.
        Dim Lt As LinkType = CType(cmbLinkType.SelectedIndex, LinkType)
        ' Refilling from the fields carries text typed under one type over to the next.
        TxtAddress.Text = CheckIfNothing(_Address)
        TxtEmailSubject.Text = CheckIfNothing(_EmailSubject)
        TxtTextToDisplay.Text = CheckIfNothing(_TextToDisplay)
        TxtScreenTip.Text = CheckIfNothing(_ScreenTip)

        Select Case Lt
            Case LinkType.None
                TxtAddress.Enabled = False
                TxtEmailSubject.Enabled = False
                TxtTextToDisplay.Enabled = False
                TxtScreenTip.Enabled = False

                ' Blanking the subject under Avoid leaves _EmailSubject intact, so switching back
                ' to e-mail restores it.
                Avoid = True
                TxtEmailSubject.Text = ""
                Avoid = False
            Case LinkType.Web_Address
                TxtAddress.Enabled = True
                TxtEmailSubject.Enabled = False
                TxtTextToDisplay.Enabled = True
                TxtScreenTip.Enabled = True

                Avoid = True
                TxtEmailSubject.Text = ""
                Avoid = False

            Case LinkType.Existing_File
                TxtAddress.Enabled = True
                TxtEmailSubject.Enabled = False
                TxtTextToDisplay.Enabled = True
                TxtScreenTip.Enabled = True

                Avoid = True
                TxtEmailSubject.Text = ""
                Avoid = False
            Case LinkType.Email_Address
                TxtAddress.Enabled = True
                TxtEmailSubject.Enabled = True
                TxtTextToDisplay.Enabled = True
                TxtScreenTip.Enabled = True
            Case LinkType.Place_in_This_Workbook
                TxtAddress.Enabled = True
                TxtEmailSubject.Enabled = False
                TxtTextToDisplay.Enabled = True
                TxtScreenTip.Enabled = True

                Avoid = True
                TxtEmailSubject.Text = ""
                Avoid = False
        End Select
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' Removing the old link first means the Add below leaves a single link on the cell. None
        ' matches no case, so choosing it leaves the cell without a link.
        CommonUtility.DeleteHyperlinks(_CellIn.Cells(0, 0))

        Try
            Select Case cmbLinkType.Text
                Case My.Resources.Resources.Hyper_WebAddress
                    'ToolTip De l'hyperlien dans Address "url web"
                    _CellIn.Worksheet.Hyperlinks.Add(_CellIn, CheckIfNothing(_Address).Trim, "", CheckIfNothing(_ScreenTip).Trim, CheckIfNothing(_TextToDisplay).Trim).EmailSubject = ""
                Case My.Resources.Resources.Hyper_EMailAddress
                    _CellIn.Worksheet.Hyperlinks.Add(_CellIn, "mailto:" & CheckIfNothing(_Address).Trim, "", CheckIfNothing(_ScreenTip).Trim, CheckIfNothing(_TextToDisplay).Trim).EmailSubject = CheckIfNothing(_EmailSubject.Trim)
                Case My.Resources.Resources.Hyper_ExistingFile
                    _CellIn.Worksheet.Hyperlinks.Add(_CellIn, "file://" & CheckIfNothing(_Address).Trim, "", CheckIfNothing(_ScreenTip).Trim, CheckIfNothing(_TextToDisplay).Trim).EmailSubject = ""
                ' The edited text goes in as the sub address. The original Address is kept only
                ' when the original link had a sub address; otherwise the address is empty.
                Case My.Resources.Resources.Hyper_PlaceInThisWorkbook
                    'ToolTip De l'hyperlien dans SubAddress "sbjt"
                    _CellIn.Worksheet.Hyperlinks.Add(_CellIn, If(_OrigLink(1) <> "", _OrigLink(0), ""), CheckIfNothing(_Address).Trim, CheckIfNothing(_ScreenTip).Trim, CheckIfNothing(_TextToDisplay).Trim).EmailSubject = ""
            End Select
            If Not IsNothing(BkCol) Then
                If _CellIn.Interior.Color <> BkCol Then
                    _CellIn.Interior.Color = BkCol
                End If
            End If
        Catch ex As Exception
            ' On failure, the partly made link is removed and the original, if the cell had one,
            ' is added again from its five saved parts. Exit Sub keeps the dialog open so the
            ' settings can be corrected.
            CommonUtility.DeleteHyperlinks(_CellIn.Cells(0, 0))
            If _HadLink Then _CellIn.Worksheet.Hyperlinks.Add(_CellIn, _OrigLink(0), _OrigLink(1), _OrigLink(2), _OrigLink(3)).EmailSubject = _OrigLink(4)
            MdlCommonIXDAZA.MsgBox(My.Resources.Resources.InvalidSettings, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Exit Sub
        End Try

        Me.Close()
    End Sub

    Private Sub TxtAddress_TextChanged(sender As Object, e As EventArgs) Handles TxtAddress.TextChanged
        ' OK writes these trimmed fields, so leading and trailing spaces typed in the boxes never
        ' reach the link.
        If Not Avoid Then _Address = TxtAddress.Text.Trim
    End Sub

    Private Sub TxtScreenTip_TextChanged(sender As Object, e As EventArgs) Handles TxtScreenTip.TextChanged
        If Not Avoid Then _ScreenTip = TxtScreenTip.Text.Trim
    End Sub

    Private Sub TxtTextToDisplay_TextChanged(sender As Object, e As EventArgs) Handles TxtTextToDisplay.TextChanged
        If Not Avoid Then _TextToDisplay = TxtTextToDisplay.Text.Trim
    End Sub

    Private Sub TxtEmailSubject_TextChanged(sender As Object, e As EventArgs) Handles TxtEmailSubject.TextChanged
        If Not Avoid Then _EmailSubject = TxtEmailSubject.Text.Trim
    End Sub
End Class
