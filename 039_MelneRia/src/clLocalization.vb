' Chooses the UI language, applies it to the current thread's UI culture and returns the code in
' use, keeping it in the shared UILanguage.
Imports System.IO
Imports LorsaTro.Common
Imports SpreadsheetGear

Public Class clLocalization

    Private Shared UILanguage As String = ""

    Public Shared Function LocalizeAccordingToSettings(MyUILanguage As String) As String


        ' The first line of InstalLang.inf gives the installed language. Only 2- or 5-character
        ' codes such as FR or DE-CH are accepted; anything else, including an empty file, gives
        ' EN-US.
        Dim localizationpath As String = CommonUtility.ApplicationStartupPath() & "\InstalLang.inf"

        If File.Exists(localizationpath) Then
            Dim lang As String
            Using reader As New StreamReader(localizationpath)
                lang = reader.ReadLine
            End Using
            If Len(lang) = 2 Or Len(lang) = 5 Then
                UILanguage = UCase(lang)
            Else
                UILanguage = "EN-US"
            End If
        Else
            UILanguage = "EN-US"
        End If

        ' A valid code from the caller overrides the file.
        If Len(MyUILanguage) = 2 Or Len(MyUILanguage) = 5 Then
            UILanguage = UCase(MyUILanguage)
        End If
        Try
            ' An unknown culture name throws, so the user is warned and EN-US is applied instead.
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(UILanguage)

            Return UILanguage
        Catch ex As Exception

            MdlCommonIXDAZA.MsgBox(String.Format(My.Resources.TheLanguageIsNotSupported, UILanguage, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.LanguageNotSupported)
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("EN-US")
            Return "EN-US"
        End Try
    End Function
End Class
