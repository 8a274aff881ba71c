' A dialog for editing the left, center and right sections of a page header or footer, each shown
' in its own text box. The constructor turns each section's short ampersand codes into readable
' bracketed tokens. It also reads an optional leading font and size prefix and applies it to the
' box's font. Toolbar buttons insert tokens at the caret of the box that last had focus, and the
' font controls restyle that box. On OK, CombineTextAndFormat reverses the translation into the
' public section fields, which keep the constructor's raw values if the dialog is cancelled.
Imports System.Drawing.Text
Public Class frmCustomHeader
    Public LeftSection As String
    Public CenterSection As String
    Public RightSection As String
    ''' <summary>
    ''' While True, the font-change handler returns at once, so code that sets the combo boxes or
    ''' check boxes does not rewrite a text box font.
    ''' </summary>
    Dim Adapting As Boolean = False
    ''' <summary>
    ''' Set in txt_GotFocus and used by AddText and the font handler; it stays Nothing until a box
    ''' gets focus.
    ''' </summary>
    Dim LastFocusedTxtBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Sizes offered in cmbFontSize; only these are parsed from, or written as, a
    ''' "&amp;&lt;size&gt;" code.
    ''' </summary>
    Dim fontsizes() As String = {"8", "9", "10", "11", "12", "14", "16", "18", "20", "22", "24", "26", "28", "36", "48", "72"}
    Public Sub New(ByVal Left As String, ByVal Center As String, ByVal Right As String, ByVal DoNotAllowInsertionOfPath As Boolean, ByVal ForFooter As Boolean)
        LeftSection = Left
        CenterSection = Center
        RightSection = Right
        InitializeComponent()
        SplitTextAndFormat(Left, txtLeft)
        SplitTextAndFormat(Center, txtCenter)
        SplitTextAndFormat(Right, txtRight)

        ' Filling and selecting the combo boxes raises SelectedIndexChanged while
        ' LastFocusedTxtBox is still Nothing, so the handler must be muted until the end of the
        ' constructor.
        Adapting = True

        Dim fonts As New InstalledFontCollection
        Dim ff(fonts.Families.Count() - 1) As String
        For i As Integer = 0 To ff.Count - 1
            ff(i) = fonts.Families(i).Name
        Next
        cmbFont.Items.AddRange(ff)

        cmbFontSize.Items.AddRange(fontsizes)

        ' If the font is not installed, the font box keeps no selection.
        If cmbFont.Items.Contains("Calibri") Then
            cmbFont.SelectedItem = "Calibri"
        End If
        cmbFontSize.SelectedItem = "11"


        If DoNotAllowInsertionOfPath Then
            tsbPath.Enabled = False
            tsbScenario.Enabled = False
        End If

        If ForFooter Then
            Me.Text = lblFooter.Text
            TabPage1.Text = lblFooter.Text
        End If


        Adapting = False
    End Sub

    Private Sub AddText(ByVal txt As String)
        Try
            Dim AddTxtBox As System.Windows.Forms.TextBox = LastFocusedTxtBox
            Dim extxt As String = ""
            Dim PtrOnText As Integer = 0

            ' Replaces the current selection with txt and puts the caret just after it: for "abcd"
            ' with the caret at 2, "&[Page]" gives "ab&[Page]cd" with the caret at 9. Any
            ' exception, such as no box having had focus, is swallowed.
            If AddTxtBox.SelectionStart > 0 Then extxt = AddTxtBox.Text.Substring(0, AddTxtBox.SelectionStart)
            extxt += txt
            PtrOnText = extxt.Length
            extxt += AddTxtBox.Text.Substring(AddTxtBox.SelectionStart + AddTxtBox.SelectionLength)
            AddTxtBox.Text = extxt
            AddTxtBox.Select(PtrOnText, 0)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tsbPage_Click(sender As Object, e As EventArgs) Handles tsbPage.Click
        AddText("&[Page]")
    End Sub

    Private Sub tsbPages_Click(sender As Object, e As EventArgs) Handles tsbPages.Click
        AddText("&[Pages]")
    End Sub

    Private Sub tsbDate_Click(sender As Object, e As EventArgs) Handles tsbDate.Click
        AddText("&[Date]")
    End Sub

    Private Sub tsbTime_Click(sender As Object, e As EventArgs) Handles tsbTime.Click
        AddText("&[Time]")
    End Sub

    Private Sub tsbPath_Click(sender As Object, e As EventArgs) Handles tsbPath.Click
        AddText("&[Path]")
    End Sub

    Private Sub tsbFile_Click(sender As Object, e As EventArgs) Handles tsbFile.Click
        AddText("&[File]")
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        LeftSection = CombineTextAndFormat(txtLeft)
        CenterSection = CombineTextAndFormat(txtCenter)
        RightSection = CombineTextAndFormat(txtRight)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SplitTextAndFormat(ByVal txt As String, ByVal ctrl As System.Windows.Forms.TextBox)
        ' Each code is a distinct letter, so the order of these replacements does not change the
        ' result.
        txt = txt.Replace("&P", "&[Page]")
        txt = txt.Replace("&N", "&[Pages]")
        txt = txt.Replace("&D", "&[Date]")
        txt = txt.Replace("&T", "&[Time]")
        txt = txt.Replace("&Z", "&[Path]")
        txt = txt.Replace("&F", "&[File]")
        txt = txt.Replace("&S", "&[Scenario]")

        Dim IsBold As Boolean = False
        Dim IsItalic As Boolean = False
        Dim FontName As String = "Calibri"
        Dim FontSize As Integer = 11
        Dim FontStyle As System.Drawing.FontStyle
        ' A prefix such as &"Arial,Bold Italic"Hi gives Arial, bold, italic and the text "Hi". The
        ' prefix is stripped even when it does not split into exactly two parts, but then the
        ' Calibri regular defaults stay.
        If txt.StartsWith("&""") Then
            txt = txt.Substring(2)
            Dim s As Integer = txt.IndexOf("""")
            Dim f() As String = txt.Substring(0, s).Split(","c)
            txt = txt.Substring(s + 1)
            If f.Count = 2 Then
                FontName = f(0).Trim
                IsBold = f(1).Contains("Bold")
                IsItalic = f(1).Contains("Italic")
            End If
        End If
        ' The size code must follow any font prefix: "&14Title" yields size 14 and the text
        ' "Title".
        For Each t As String In fontsizes
            If txt.StartsWith("&" + t) Then
                FontSize = CInt(t)
                txt = txt.Substring(t.Length + 1)
            End If
        Next

        ctrl.Text = txt
        If IsBold Then FontStyle = FontStyle Or System.Drawing.FontStyle.Bold
        If IsItalic Then FontStyle = FontStyle Or System.Drawing.FontStyle.Italic
        ' If the font cannot be built, the box keeps the font it already had.
        Try
            ctrl.Font = New System.Drawing.Font(FontName, FontSize, FontStyle)
        Catch ex As ArgumentException
        End Try
    End Sub

    Private Function CombineTextAndFormat(ByVal ctrl As System.Windows.Forms.TextBox) As String
        Dim headerCode As String = ""
        ' A font prefix is written only when the font differs from Calibri regular. "Regular" is
        ' written when neither style applies, so Arial plain becomes &"Arial,Regular".
        If ctrl.Font.Name <> "Calibri" OrElse ctrl.Font.Bold OrElse ctrl.Font.Italic Then
            headerCode = "&""" + ctrl.Font.Name + ","
            If ctrl.Font.Bold Then headerCode += "Bold "
            If ctrl.Font.Italic Then headerCode += "Italic "
            If headerCode.EndsWith(",") Then headerCode += "Regular "
            headerCode = headerCode.TrimEnd
            headerCode += """"
        End If
        ' A size outside fontsizes, such as 13, writes no code, so the section reloads at 11.
        If ctrl.Font.Size <> 11 Then
            If fontsizes.Contains(CInt(ctrl.Font.Size).ToString) Then
                headerCode += "&" + CInt(ctrl.Font.Size).ToString
            End If
        End If
        headerCode += ctrl.Text
        ' These replacements are the reverse of those in SplitTextAndFormat. "&[Page]" does not
        ' occur inside "&[Pages]", so their order is harmless.
        headerCode = headerCode.Replace("&[Page]", "&P")
        headerCode = headerCode.Replace("&[Pages]", "&N")
        headerCode = headerCode.Replace("&[Date]", "&D")
        headerCode = headerCode.Replace("&[Time]", "&T")
        headerCode = headerCode.Replace("&[Path]", "&Z")
        headerCode = headerCode.Replace("&[File]", "&F")
        headerCode = headerCode.Replace("&[Scenario]", "&S")

        Return headerCode
    End Function

    ''' <summary>
    ''' Focusing txtLeft fires txt_GotFocus, which sets LastFocusedTxtBox before any toolbar button
    ''' can be used.
    ''' </summary>
    Private Sub frmCustomHeader_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtLeft.Select(txtLeft.Text.Length, 0)
        txtLeft.Select()
    End Sub

    Private Sub txt_GotFocus(sender As Object, e As EventArgs) Handles txtLeft.GotFocus, txtCenter.GotFocus, txtRight.GotFocus
        ' Copies the box's font into the controls without writing back to the box.
        Adapting = True
        Try
            If TypeOf (sender) Is System.Windows.Forms.TextBox Then
                Dim txtbx As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)
                LastFocusedTxtBox = txtbx
                chkBold.Checked = txtbx.Font.Bold
                chkItalic.Checked = txtbx.Font.Italic
                cmbFont.SelectedItem = txtbx.Font.Name
                cmbFontSize.SelectedItem = CInt(txtbx.Font.Size).ToString
            End If
        Finally
            Adapting = False
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all four font controls: it rebuilds the font from their current values. Refocusing
    ''' the box keeps toolbar insertions aimed at it.
    ''' </summary>
    Private Sub cmbFont_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFont.SelectedIndexChanged, cmbFontSize.SelectedIndexChanged, chkBold.CheckedChanged, chkItalic.CheckedChanged
        Dim FontStyle As System.Drawing.FontStyle
        If Adapting Then Exit Sub
        If chkBold.Checked Then FontStyle = FontStyle Or System.Drawing.FontStyle.Bold
        If chkItalic.Checked Then FontStyle = FontStyle Or System.Drawing.FontStyle.Italic
        Dim fnt As System.Drawing.Font
        Try
            fnt = New System.Drawing.Font(cmbFont.SelectedItem.ToString(), CInt(cmbFontSize.SelectedItem), FontStyle)
        Catch ex As ArgumentException
            Exit Sub
        End Try
        LastFocusedTxtBox.Font = fnt
        LastFocusedTxtBox.Select()
    End Sub

    ''' <summary>
    ''' Disabled together with the path button when DoNotAllowInsertionOfPath is set.
    ''' </summary>
    Private Sub TsbScenario_Click(sender As Object, e As EventArgs) Handles tsbScenario.Click
        AddText("&[Scenario]")
    End Sub
End Class
