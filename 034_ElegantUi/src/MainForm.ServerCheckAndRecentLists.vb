Imports System.Windows.Forms
Imports LorsaTro.Common

''' <summary>
''' Handlers of the theme list, the distribution-curve picture and the licence-server timer; the
''' record of the server licence use between modules; the recent documents read from the settings;
''' the menu tree for the user API.
''' </summary>
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies the theme picked in the backstage list and keeps it as the user's theme.
    ''' </summary>
    Private Sub ComboBoxThemes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxThemes.SelectedIndexChanged
        If ComboBoxThemes.SelectedIndex < 0 Then Exit Sub
        Dim themeName As String = ComboBoxThemes.SelectedItem.ToString()
        TheCurrentThemeName = themeName
        MyAPI.CommonSettings.Theme = themeName
        ChangeVisualTheme(GetThemeFromName(themeName), False)
    End Sub

    ''' <summary>
    ''' Draws the selected distribution curve from pts (184 points, Y from 0 at the top to 47 at the
    ''' bottom): peak curves as one bar per point, the others as a curve or a broken line as
    ''' typeofgraphic says; the peak text, when there is one, at the top left.
    ''' </summary>
    Private Sub PictureBoxCurve_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxCurve.Paint
        If pts Is Nothing OrElse String.IsNullOrEmpty(typeofgraphic) Then Exit Sub
        e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        Select Case KindOfCurve
            Case QDAPI.clReadCurves.TypeOfRepartitionCurve.paints, QDAPI.clReadCurves.TypeOfRepartitionCurve.pics, QDAPI.clReadCurves.TypeOfRepartitionCurve.percentages
                For Each point As System.Drawing.Point In pts
                    If point.Y < 47 Then e.Graphics.DrawLine(Pens.Blue, point.X, 47, point.X, point.Y)
                Next
            Case Else
                If typeofgraphic = "CURVE" Then
                    e.Graphics.DrawCurve(Pens.Blue, pts)
                Else
                    e.Graphics.DrawLines(Pens.Blue, pts)
                End If
        End Select
        If Not String.IsNullOrEmpty(textForTinyPeakCurve) Then
            e.Graphics.DrawString(textForTinyPeakCurve, Me.Font, Brushes.Black, 2, 2)
        End If
    End Sub

    ''' <summary>
    ''' Renews the server licence token every CheckServerDefaultInterval. When the server no longer
    ''' holds the licence, the licence is checked again: the menus lock and the licence manager shows
    ''' as for any missing licence.
    ''' </summary>
    Private Sub TimerCheckServer_Tick(sender As Object, e As EventArgs) Handles TimerCheckServer.Tick
        TimerCheckServer.Enabled = False
        LicenseVersion.CheckServerFromTimeToTime()
        If LicenseVersion.ApplicationISQuitting Then Exit Sub
        If LicenseVersion.LoggedOnAServer Then
            CounterCannotReachServer = 0
            TimerCheckServer.Interval = CheckServerDefaultInterval
            TimerCheckServer.Enabled = True
        Else
            CounterCannotReachServer += 1
            CheckLicenseStatus()
        End If
    End Sub

    ''' <summary>
    ''' Records in the user's registry whether this module holds the server licence: the time of its
    ''' last server access while it runs on a server licence, cleared when it closes.
    ''' </summary>
    Private Sub WriteLastServerAccessKeys(Closing As Boolean)
        Dim keyName As String = "lsak" & CInt(CurrentQDVModule).ToString
        If Closing OrElse Not LicenseVersion.LoggedOnAServer Then
            CommonUtility.AccessRegistry.WriteAKey(keyName, "", CommonUtility.AccessRegistry.DataType.REG_SZ)
        Else
            CommonUtility.AccessRegistry.WriteAKey(keyName, Now.ToOADate.ToString(System.Globalization.CultureInfo.InvariantCulture), CommonUtility.AccessRegistry.DataType.REG_SZ)
        End If
    End Sub

    ''' <summary>
    ''' True when another module (main, converter or management) still records a server access, so
    ''' the server token must be kept for it.
    ''' </summary>
    Private Function OtherModuleAreInUse() As Boolean
        Dim seen As New List(Of Integer)
        For Each moduleValue As Integer In [Enum].GetValues(GetType(QDAPI.CommonFunctions.EQDVModule))
            If moduleValue = CInt(CurrentQDVModule) OrElse seen.Contains(moduleValue) Then Continue For
            seen.Add(moduleValue)
            Dim lastAccess As Object = CommonUtility.AccessRegistry.ReadAKey("lsak" & moduleValue.ToString)
            If lastAccess IsNot Nothing AndAlso lastAccess.ToString <> "" Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Gives the recent documents the lists SaveQDVSettings keeps in the module settings (copies, so
    ''' the settings change only when they are saved).
    ''' </summary>
    Private Sub LoadRecentDocumentLists()
        With QDVModuleSettings
            RecentDocuments.RecentDocumentsList = New List(Of String)(.RecentDocumentsList)
            RecentDocuments.RecentDocumentsPinList = New List(Of String)(.RecentDocumentsPinList)
            RecentDocuments.RecentPlacesPinList = New List(Of String)(.RecentPlacesPinList)
        End With
    End Sub

    ''' <summary>
    ''' The tree of the ribbon tabs, backstage entries and status bar controls, as the user API and
    ''' the ribbon customization read it (built anew at each call).
    ''' </summary>
    Public Function GetImageOfControlsForAPI() As List(Of QDAPI.QDVMenus_APIControl) Implements QDAPI.IGuiInterface.GetImageOfControlsForAPI
        GetControlsForUserAPI()
        Return MenuTabPages
    End Function

End Class
