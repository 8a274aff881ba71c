' Routes ribbon formatting commands to whichever sheet control is active: alignment, font style,
' size and family, color markers, row and column sizing, hiding, locking and cell formatting. Most
' public setters first hand the request to CurrentConnector when one is set, then return, so the
' tab controls are not touched. Otherwise WhereAmI(False, False) yields a tab code, and a Select
' Case picks the control for it. Codes "A" and "B" both reach clBoq, while a code with an empty
' case or no case changes nothing. The ribbon handlers unwrap the command data and call these
' setters, and several of them do nothing while MDIChildHandler.AdaptRibbonBusy is true.
Imports Elegant.Ui
Imports KbAddOn
Imports QDAPI
Imports PrideDex
Imports QDVHostApi
Imports QDVMdiApi
Imports QDVUserAPI
Imports LorsaTro.Common
Imports LorsaTroAPI
Imports MelneRia
Imports LorsaTroData
Imports LorsaTroLanguage

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
  Inherits System.Windows.Forms.Form
  Implements IEstimateOptions
  Implements IMacrosFrmEstimate
  Implements IExecutionContextProvider

#Region "Font Properties"

  ''' <summary>
  ''' Sends the alignment to the active view in one of two ways: the C2, M, N and P2 controls
  ''' receive it through ColumnJustify, while clBoq and clReports receive it through HorAlign.
  ''' </summary>
  Private Sub SetHorizontalAlignment(HorAlign As SpreadsheetGear.HAlign)
    ' When a connector is present the tab code is never read, and the early Return keeps the
    ' request from also reaching a tab control.
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.SetHorizontalAlignment(HorAlign)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.HorAlign(HorAlign)
      Case "B"
        Me.clBoq.HorAlign(HorAlign)
      Case "C2"
        clWBSMinutes.ColumnJustify(HorAlign)
      Case "M"
        Me.clMinutes.ColumnJustify(HorAlign)
      Case "N"
        Me.clNomen.ColumnJustify(HorAlign)
      Case "O"
      ' "O" is matched only to do nothing, which gives the same result as an unlisted code.
      Case "P2"
        clGantt.ColumnJustify(HorAlign)
      Case "R"
        Me.clReports.HorAlign(HorAlign)
    End Select
  End Sub

  ''' <summary>
  ''' Handles a font toggle button by passing its Tag as the button ID and the command's Data as the
  ''' checked state to SetFont.
  ''' </summary>
  Private Sub Button_DataChanged(sender As Object, e As CommandDataEventArgs)
    ' While the ribbon is being adapted, the change is ignored, so data changes raised during that
    ' phase are not applied as formatting.
    If MDIChildHandler.AdaptRibbonBusy Then Return
    ' The invoker must be a ToggleButton, because CType raises an InvalidCastException for any
    ' other type.
    Dim tb = CType(e.Invoker, ToggleButton)
    SetFont(tb.Tag, e.Command.Data)
  End Sub

  ''' <summary>
  ''' Sets or clears the font style named by ButtonID. Only clBoq (A, B), clMinutes (M) and
  ''' clReports (R) receive it, and N and O do nothing.
  ''' </summary>
  Public Sub SetFont(ButtonID As String, Checked As Boolean)
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.SetFont(ButtonID, Checked)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.Font(ButtonID, Checked)
      Case "B"
        Me.clBoq.Font(ButtonID, Checked)
      Case "M"
        Me.clMinutes.Font(ButtonID, Checked)
      Case "N"
      Case "O"
      Case "R"
        Me.clReports.Font(ButtonID, Checked)
    End Select
  End Sub

  ''' <summary>
  ''' Uses the invoker's Tag as the marker key. When the invoker is an Elegant.Ui Button, the main
  ''' form's marker drop-down first takes over its small image and Tag, so the drop-down shows the
  ''' last chosen marker, and then SetColorMarker applies the key.
  ''' </summary>
  Private Sub ColorMarker_Executed(sender As Object, e As CommandExecutedEventArgs)
    Dim ColorMarker As String = e.Invoker.Tag
    If TypeOf e.Invoker Is Elegant.Ui.Button Then
      Dim but = DirectCast(e.Invoker, Elegant.Ui.Button)
      ' Each assignment checks MainForm separately, so with no main form the drop-down is left
      ' alone but the marker is still applied.
      If MainForm IsNot Nothing Then MainForm.DropDownMarkers.DefaultSmallImage = but.DefaultSmallImage
      If MainForm IsNot Nothing Then MainForm.DropDownMarkers.Tag = but.Tag
    End If

    SetColorMarker(ColorMarker)
  End Sub

  ''' <summary>
  ''' Dispatches a color marker key by tab. On tab M the key goes through clMinutes.Font with
  ''' Checked set to False rather than through a marker method, and tabs A and B do nothing.
  ''' </summary>
  Public Sub SetColorMarker(ColorMark As String)
    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
      Case "B"
      Case "M"
        Me.clMinutes.Font(ColorMark, False)
      Case "N"
        Me.clNomen.ColorMarkChanged(ColorMark)
      Case "C2"
        clWBSMinutes.ColorMarkChanged(ColorMark)
      Case "P2"
        clGantt.ColorMarkChanged(ColorMark)
    End Select
  End Sub

  ''' <summary>
  ''' Takes the new size from the command data and applies it through SetFontSize. An exception
  ''' thrown by the setter goes to MyError instead of escaping the event.
  ''' </summary>
  Private Sub FontSize_DataChanged(sender As Object, e As CommandDataEventArgs)
    If MDIChildHandler.AdaptRibbonBusy Then Return
    Dim t As Double = e.Command.Data
    Try
      SetFontSize(t)
    Catch ex As Exception
      MyError(ex, True)
    End Try
  End Sub

  ''' <summary>
  ''' Applies a font size to the active view, and every listed tab except O forwards it to
  ''' FontSizeChanged on its control.
  ''' </summary>
  Public Sub SetFontSize(Size As Double)
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.SetFontSize(Size)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.FontSizeChanged(Size)
      Case "B"
        Me.clBoq.FontSizeChanged(Size)
      Case "C2"
        clWBSMinutes.FontSizeChanged(Size)
      Case "M"
        Me.clMinutes.FontSizeChanged(Size)
      Case "N"
        Me.clNomen.FontSizeChanged(Size)
      Case "O"
      Case "P2"
        clGantt.FontSizeChanged(Size)
      Case "R"
        Me.clReports.FontSizeChanged(Size)
    End Select
  End Sub

  ''' <summary>
  ''' Because the ToString call sits inside the Try, a Data value of Nothing raises an exception
  ''' that MyError reports instead of the event handler failing.
  ''' </summary>
  Private Sub FontFamily_DataChanged(sender As Object, e As CommandDataEventArgs)
    If MDIChildHandler.AdaptRibbonBusy Then Return
    Try
      Dim FontName As String = e.Command.Data.ToString
      SetFontName(FontName)
    Catch ex As Exception
      MyError(ex, True)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the same routing as SetFontSize, using FontNameChanged on each control.
  ''' </summary>
  Public Sub SetFontName(FontName As String)
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.SetFontName(FontName)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.FontNameChanged(FontName)
      Case "B"
        Me.clBoq.FontNameChanged(FontName)
      Case "C2"
        clWBSMinutes.FontNameChanged(FontName)
      Case "M"
        Me.clMinutes.FontNameChanged(FontName)
      Case "N"
        Me.clNomen.FontNameChanged(FontName)
      Case "O"
      Case "P2"
        clGantt.FontNameChanged(FontName)
      Case "R"
        Me.clReports.FontNameChanged(FontName)
    End Select
  End Sub

#End Region

#Region "Cells"

  ''' <summary>
  ''' Reads the tab directly and calls the parameterless RowHeight on clBoq for tabs A and B. Every
  ''' other tab, including M and O, has no effect.
  ''' </summary>
  Private Sub RowHeight_Executed(sender As Object, e As CommandExecutedEventArgs)
    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.RowHeight()
      Case "B"
        Me.clBoq.RowHeight()
      Case "M"
      Case "O"
    End Select
  End Sub

  ''' <summary>
  ''' Only forwards the height to CurrentConnector, so without a connector the call does nothing.
  ''' </summary>
  Public Sub SetRowHeight(RowHeight As Double)
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.SetRowHeight(RowHeight)
    End If
  End Sub

  Private Sub AutofitRowHeight_Executed(sender As Object, e As CommandExecutedEventArgs)
    AutofitRowHeight()
  End Sub

  ''' <summary>
  ''' The connector receives the request by having its AutofitRowHeight_Executed handler called with
  ''' Nothing as sender and arguments, as if its own command had fired. Without a connector, only
  ''' clBoq (A, B) autofits.
  ''' </summary>
  Public Sub AutofitRowHeight()
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.AutofitRowHeight_Executed(Nothing, Nothing)
      Return
    End If
    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.AutofitRowHeight()
      Case "B"
        Me.clBoq.AutofitRowHeight()
      Case "M"
      Case "O"
    End Select
  End Sub

  ''' <summary>
  ''' Calls the parameterless ColumnWidth on the active control, unlike SetColumnWidth, which passes
  ''' an explicit width. Every listed tab except O has a target.
  ''' </summary>
  Private Sub ColumnWidth_Executed(sender As Object, e As CommandExecutedEventArgs)
    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.ColumnWidth()
      Case "B"
        Me.clBoq.ColumnWidth()
      Case "C2"
        clWBSMinutes.ColumnWidth()
      Case "M"
        Me.clMinutes.ColumnWidth()
      Case "N"
        Me.clNomen.ColumnWidth()
      Case "O"
      Case "P2"
        clGantt.ColumnWidth()
      Case "R"
        Me.clReports.ColumnWidth()
    End Select
  End Sub

  ''' <summary>
  ''' Applies an explicit width, for example 12.5, through the same tab routing as
  ''' ColumnWidth_Executed, after giving a connector the first claim on it.
  ''' </summary>
  Public Sub SetColumnWidth(ColumnWidth As Double)
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.SetColumnWidth(ColumnWidth)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.ColumnWidth(ColumnWidth)
      Case "B"
        Me.clBoq.ColumnWidth(ColumnWidth)
      Case "C2"
        clWBSMinutes.ColumnWidth(ColumnWidth)
      Case "M"
        Me.clMinutes.ColumnWidth(ColumnWidth)
      Case "N"
        Me.clNomen.ColumnWidth(ColumnWidth)
      Case "O"
      Case "P2"
        clGantt.ColumnWidth(ColumnWidth)
      Case "R"
        Me.clReports.ColumnWidth(ColumnWidth)
    End Select
  End Sub

  Private Sub AutofitColumnWidth_Executed(sender As Object, e As CommandExecutedEventArgs)
    AutofitColumnWidth()
  End Sub

  ''' <summary>
  ''' Calls the connector's AutofitColumnWidth_Executed with Nothing arguments, in the same way
  ''' AutofitRowHeight does. Without a connector, every listed tab except O autofits its columns.
  ''' </summary>
  Public Sub AutofitColumnWidth()
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.AutofitColumnWidth_Executed(Nothing, Nothing)
      Return
    End If
    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.AutofitColumnwidth()
      Case "B"
        Me.clBoq.AutofitColumnwidth()
      Case "C2"
        clWBSMinutes.AutofitColumnwidth()
      Case "M"
        Me.clMinutes.AutofitColumnwidth()
      Case "N"
        Me.clNomen.AutofitColumnwidth()
      Case "O"
      Case "P2"
        clGantt.AutofitColumnwidth()
      Case "R"
        Me.clReports.AutofitColumnwidth()
    End Select
  End Sub

  ''' <summary>
  ''' Restores the default width only on clBoq (A, B) and clReports (R), and M and O are matched
  ''' with no action.
  ''' </summary>
  Private Sub DefaultWidth_Executed(sender As Object, e As CommandExecutedEventArgs)

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.DefaultWidth()
      Case "B"
        Me.clBoq.DefaultWidth()
      Case "M"
      Case "O"
      Case "R"
        Me.clReports.DefaultWidth()
    End Select

  End Sub

  ''' <summary>
  ''' Only clBoq (A, B) and clReports (R) respond to an explicit default width, matching
  ''' DefaultWidth_Executed.
  ''' </summary>
  Public Sub SetDefaultWidth(Width As Double)
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.SetDefaultWidth(Width)
      Return
    End If
    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.DefaultWidth(Width)
      Case "B"
        Me.clBoq.DefaultWidth(Width)
      Case "M"
      Case "O"
      Case "R"
        Me.clReports.DefaultWidth(Width)
    End Select
  End Sub

  Private Sub HideColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
    HideColumns()
  End Sub

  ''' <summary>
  ''' Hides columns on clBoq (A, B) or clReports (R). A connector instead receives the call through
  ''' its HideColumns_Executed handler with Nothing arguments.
  ''' </summary>
  Public Sub HideColumns()
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.HideColumns_Executed(Nothing, Nothing)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)

    Select Case CurrentTab
      Case "A"
        Me.clBoq.HideColumns()
      Case "B"
        Me.clBoq.HideColumns()
      Case "M"
      Case "O"
      Case "R"
        Me.clReports.HideColumns()
    End Select
  End Sub

  Private Sub UnhideColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
    UnhideColumns()
  End Sub

  ''' <summary>
  ''' Mirrors HideColumns, with the same targets, the same connector routing and UnHideColumns on
  ''' each control.
  ''' </summary>
  Public Sub UnhideColumns()

    If CurrentConnector IsNot Nothing Then
      CurrentConnector.UnhideColumns_Executed(Nothing, Nothing)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)

    Select Case CurrentTab
      Case "A"
        Me.clBoq.UnHideColumns()
      Case "B"
        Me.clBoq.UnHideColumns()
      Case "M"
      Case "O"
      Case "R"
        Me.clReports.UnHideColumns()

    End Select

  End Sub

  ''' <summary>
  ''' The command Data is taken as the Boolean locked state.
  ''' </summary>
  Private Sub LockUnlockCells_DataChanged(sender As Object, e As CommandDataEventArgs)
    If MDIChildHandler.AdaptRibbonBusy Then Return
    LockUnlockCells(e.Command.Data)
  End Sub

  ''' <summary>
  ''' Locking reaches only clBoq (tabs A and B). A connector instead receives the Boolean directly
  ''' through its LockUnlockCells_DataChanged method.
  ''' </summary>
  Public Sub LockUnlockCells(Locked As Boolean)
    If CurrentConnector IsNot Nothing Then
      CurrentConnector.LockUnlockCells_DataChanged(Locked)
      Return
    End If

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.LockCells(Locked)
      Case "B"
        Me.clBoq.LockCells(Locked)
      Case "M"
      Case "O"
    End Select
  End Sub

  ''' <summary>
  ''' Calls FormatCells with CategoryFlags.None on the active control, and every listed tab except O
  ''' has a target.
  ''' </summary>
  Private Sub FormatCells_Executed(sender As Object, e As CommandExecutedEventArgs)

    Dim CurrentTab As String = WhereAmI(False, False)
    Select Case CurrentTab
      Case "A"
        Me.clBoq.FormatCells(MelneRia.FormatCells.CategoryFlags.None)
      Case "B"
        Me.clBoq.FormatCells(MelneRia.FormatCells.CategoryFlags.None)
      Case "M"
        Me.clMinutes.FormatCells(MelneRia.FormatCells.CategoryFlags.None)
      Case "N"
        Me.clNomen.FormatCells(MelneRia.FormatCells.CategoryFlags.None)
      Case "O"
      Case "R"
        Me.clReports.FormatCells(MelneRia.FormatCells.CategoryFlags.None)
      Case "P2"
        clGantt.FormatCells(MelneRia.FormatCells.CategoryFlags.None)
      Case "C2"
        clWBSMinutes.FormatCells(MelneRia.FormatCells.CategoryFlags.None)
    End Select

  End Sub

  Private Sub ConditionalFormat_Executed(sender As Object, e As CommandExecutedEventArgs)

  End Sub

#End Region

End Class
End Namespace
