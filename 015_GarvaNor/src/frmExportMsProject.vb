' Values put in the option fields before the form loads seed the checkboxes, and OK copies the
' checkbox states back into those fields. OK then builds the MS Project file from
' GanttViewToExport at the path given to the constructor. OKDone becomes True only when that build
' succeeds.
Imports KS.Gantt
Public Class frmExportMsProject
    Friend ExportCalendars As Boolean = True
    Friend ExportConstraints As Boolean = True
    Friend SetTaskAuto As Boolean = False
    Friend MsProjectFileToBeOpened As String = ""
    Friend OKDone As Boolean = False

    Friend GanttViewToExport As Gantt
    Friend OpenUnderMsProject As Boolean = False
    Friend CollapsedGanttGroups As List(Of String)
    Private _FileToSaveTo As String = ""

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ExportCalendars = ChkExportCalendars.Checked
        ExportConstraints = ChkExportContstraints.Checked
        SetTaskAuto = ChkAutoSchedule.Checked
        OpenUnderMsProject = ChkOpenUnderMsProject.Checked

        Dim MS As New InterfaceMsProject
        Dim CheckMsg As String
        ' A non-empty returned string is treated as an error message, and the form stays open so
        ' the user can change options or cancel.
        CheckMsg = MS.BuildMSProjectFile(GanttViewToExport, ExportCalendars, ExportConstraints, SetTaskAuto, _FileToSaveTo, CollapsedGanttGroups, ProgressBar1)
        If CheckMsg <> "" Then
            MsgBox(CheckMsg, vbExclamation, "")
            Return
        End If
        ' OKDone is set only on this path, so cancelling leaves it at its previous value.
        OKDone = True
        Me.Dispose()
    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Dispose()
    End Sub

    Private Sub frmExportMsProject_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ChkExportCalendars.Checked = ExportCalendars
        ChkExportContstraints.Checked = ExportConstraints
        ChkAutoSchedule.Checked = SetTaskAuto
        ChkOpenUnderMsProject.Checked = OpenUnderMsProject
    End Sub

    ''' <summary>
    ''' The target path is fixed here, and nothing on the form changes it.
    ''' </summary>
    Public Sub New(ByVal FileToSaveTo As String)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        _FileToSaveTo = FileToSaveTo
    End Sub
End Class
