' Shows help for a form, opening a localized compiled help file in the application folder when one
' exists and otherwise opening a web help page.
Imports System.Windows.Forms
Imports LorsaTro.Common

Public Class clHelp
    Shared Sub GetHelp(ByVal CallingForm As Form, Optional ByVal ContextPage As String = "", Optional ByVal Anchor As String = "")
        ' Show contents
        Dim languageCode = GetUsedLanguage()
        ' A code of "FR" picks the file ending "FR.chm"; an empty code, returned for EN, NL and
        ' DE, picks the "EN" file.
        Dim chmFileName As String = "DocQDV7" & If(languageCode = "", "EN", languageCode) & ".chm"
        If System.IO.File.Exists(CommonUtility.ApplicationStartupPath() & "\" & chmFileName) Then
            If ContextPage = "" Then
                Help.ShowHelp(CallingForm, chmFileName, HelpNavigator.TableOfContents, Nothing)
            Else

                ' A context page such as "Intro" opens the topic "Intro.htm"; with no page the
                ' table of contents is shown.
                Help.ShowHelp(CallingForm, chmFileName, HelpNavigator.Topic, ContextPage & ".htm")
            End If
        Else
            ' The language folder, the page query and the anchor are each added only when
            ' non-empty.
            Help.ShowHelp(CallingForm, "http://www.helpsite.example/qdv7helper/" & If(languageCode = "", "", languageCode & "/") & "HTML/index.html" & If(ContextPage <> "", "?" & ContextPage & ".htm", "") & If(Anchor <> "", "#" & Anchor, ""))
        End If
    End Sub

    ''' <summary>
    ''' Upper-cases the interface language code and keeps its first two letters, so "fr-FR" gives
    ''' "FR" and "en-US" gives "".
    ''' </summary>
    Private Shared Function GetUsedLanguage() As String
        Dim ret As String = QDAPI.Common.SingleAPI().CommonSettings.UserInterfaceLanguageCode.ToUpper()
        ret = ret.Substring(0, 2)
        Select Case ret
            Case "EN"
                ret = ""
            Case "NL", "DE"
                ret = ""
        End Select
        Return ret
    End Function

End Class
