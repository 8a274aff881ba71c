' Prints a list of worksheet ranges through the workbook print base class, rewriting header and
' footer text just before each page is drawn. The constructor stores the page range, the report
' settings and the estimate's file name, directory and scenario. OnBeginPrint resets the counters;
' OnPrintPage fills the templates through AdaptHeaders, lets the base class draw, then advances
' both counters; OnEndPrint compares the printed count with the expected one. Pagecount indexes
' Printables, while currentpage is the number written into the &P token.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Elegant.Ui
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports LorsaTro.Startup
Imports MelneRia.Utility
Imports MelneRia


Namespace Quick_Devis.NET
Public Class MyPrintDocument
    Inherits MyWorkbookPrintDocument

    Private ExpectedPages As Integer
    Private Pagecount As Integer = 0
    Private FromPage As Integer
    Private ToPage As Integer
    ''' <summary>
    ''' Total page count shown for the &amp;N token; -1 means unknown and is shown as "?".
    ''' </summary>
    Private Endpage As Integer
    Private currentpage As Integer
    Private Reportsettings As clReportSettings
    Private Printables As List(Of IPrintable)

    Private FileName As String = ""
    Private Scenario As String = ""
    Private MyPath As String = ""

    Public Sub New(clreport As clReports, Printables As List(Of IPrintable), ExpectedPages As Integer, FromPage As Integer, ToPage As Integer, EndPage As Integer)
        MyBase.New(Printables)
        Me.ExpectedPages = ExpectedPages
        Me.FromPage = FromPage
        Me.ToPage = ToPage
        Me.Endpage = EndPage
        Me.Reportsettings = clreport.ReportSettings
        Me.Printables = Printables

        ' FileName, Scenario and MyPath stay empty when the estimate has no path on disk or when
        ' any step below throws; the trailing backslash lets a template put &Z directly before &F.
        If clreport.estimate.FullPathOnDisk <> "" Then
            Try
                FileName = System.IO.Path.GetFileName(clreport.estimate.FullPathOnDisk)
                Scenario = clreport.estimate.GetCurrentScenarioName
                MyPath = System.IO.Path.GetDirectoryName(clreport.estimate.FullPathOnDisk)
                If MyPath <> "" Then
                    MyPath &= "\"
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Protected Overrides Sub OnPrintPage(e As PrintPageEventArgs)
        ' Runs before the base call so the page is drawn with this page's number and file details.
        AdaptHeaders(currentpage, Endpage)
        MyBase.OnPrintPage(e)
        Pagecount += 1
        currentpage += 1
    End Sub

    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        MyBase.OnBeginPrint(e)
        Pagecount = 0
        ' A FromPage of 0 is treated as a start at page 1.
        currentpage = FromPage

        If currentpage = 0 Then
            currentpage = 1
        End If
    End Sub


    Protected Overrides Sub OnEndPrint(e As PrintEventArgs)
        MyBase.OnEndPrint(e)
        If Pagecount > ExpectedPages Then
            MsgBox("Development: We expected " & ExpectedPages & " pages, but we have " & Pagecount & " pages!", MsgBoxStyle.Critical)
        End If
    End Sub


    Private Sub AdaptHeaders(Page As String, Endpage As Integer)
        Dim EndPageText As String

        If Endpage = -1 Then
            EndPageText = "?"
        Else
            EndPageText = Endpage.ToString
        End If

        ' Example: a template "Page &P / &N" with currentpage 3 and Endpage -1 becomes "Page 3 /
        ' ?". Once more pages are printed than there are printables, the sheets keep their last
        ' header text.
        If Printables.Count > Pagecount Then

            Dim myWorksheet As SpreadsheetGear.IWorksheet = CType(Printables(Pagecount), SpreadsheetGear.IRange).Worksheet
            If Not IsNothing(Reportsettings.LeftHeader) Then myWorksheet.PageSetup.LeftHeader = Reportsettings.LeftHeader.Replace("&P", Page).Replace("&N", EndPageText).Replace("&F", FileName).Replace("&Z", MyPath).Replace("&S", Scenario)
            If Not IsNothing(Reportsettings.CenterHeader) Then myWorksheet.PageSetup.CenterHeader = Reportsettings.CenterHeader.Replace("&P", Page).Replace("&N", EndPageText).Replace("&F", FileName).Replace("&Z", MyPath).Replace("&S", Scenario)
            If Not IsNothing(Reportsettings.RightHeader) Then myWorksheet.PageSetup.RightHeader = Reportsettings.RightHeader.Replace("&P", Page).Replace("&N", EndPageText).Replace("&F", FileName).Replace("&Z", MyPath).Replace("&S", Scenario)

            If Not IsNothing(Reportsettings.LeftFooter) Then myWorksheet.PageSetup.LeftFooter = Reportsettings.LeftFooter.Replace("&P", Page).Replace("&N", EndPageText).Replace("&F", FileName).Replace("&Z", MyPath).Replace("&S", Scenario)
            If Not IsNothing(Reportsettings.CenterFooter) Then myWorksheet.PageSetup.CenterFooter = Reportsettings.CenterFooter.Replace("&P", Page).Replace("&N", EndPageText).Replace("&F", FileName).Replace("&Z", MyPath).Replace("&S", Scenario)
            If Not IsNothing(Reportsettings.RightFooter) Then myWorksheet.PageSetup.RightFooter = Reportsettings.RightFooter.Replace("&P", Page).Replace("&N", EndPageText).Replace("&F", FileName).Replace("&Z", MyPath).Replace("&S", Scenario)

        End If
    End Sub

End Class
End Namespace
