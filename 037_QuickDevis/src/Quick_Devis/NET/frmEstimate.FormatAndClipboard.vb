' Routes ribbon commands and QDAPI.IMacrosFrmEstimate macro calls for cell formatting, merging,
' borders, undo/redo, zoom and the clipboard to the component that owns the active sheet. Each
' handler asks WhereAmI(False, False) for a sheet code and dispatches through a Select Case, and a
' code with no branch, or with an empty branch, does nothing. Most public methods first hand the
' command to CurrentConnector when it is set, but several check for the "O" sheet before the
' connector so that clOverhead keeps its own handling. Private *_Executed handlers only forward to
' the public methods, so ribbon clicks and macros run the same path. Handlers that use On Error
' GoTo no end silently on any error, without a message.
Imports System.Text.Json.Serialization
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.ComponentModel.Design.ObjectSelectorEditor
Imports System.Data.SQLite
Imports System.Data.Sql
Imports System.Linq
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports GemBox.Spreadsheet
Imports Elegant.Ui
Imports Elegant.Ui.Menu
Imports GemBox.Pdf
Imports Ixdaza
Imports QDV.QDVDispatcher
Imports LorsaTro.Data
Imports LorsaTro.Data.Analytics
Imports LorsaTro.Data.Macro
Imports LorsaTro.Data.Dynamic_Compilation
Imports LorsaTro.Data.Extensions
Imports LorsaTro.Data.MSProject.QDVProjectHandler
Imports LorsaTro.Data.QDVSession
Imports LorsaTro.Data.UserSessions
Imports LorsaTro.Data.UserSessions.QDVUserSession
Imports LorsaTro.Data.UserSessions.QDVUserSessionManager
Imports SpreadsheetGear.Shapes
Imports LorsaTro.Data.Mailing
Imports MailKit
Imports MimeKit
Imports LorsaTro.Data.Log
Imports LorsaTro.Data.Clipboard
Imports LorsaTro.Data.ML_Nets
Imports LorsaTro.Data.OPCHandlers
Imports SpreadsheetGear.Tools
Imports Qdv.Telecom.AccessCode
Imports LorsaTro.Data.ML_Nets.Matching
Imports LorsaTro.Data.ML_Nets.Matching.Similarity
Imports LorsaTro.Data.ML_Nets.QDVSearchEngines
Imports System.Windows.Forms.DataVisualization.Charting
Imports Elegant.Ui.Ribbon
Imports LorsaTro.CommonControls.Workbook
Imports Ixdaza.DynamicCompilation.Compile
Imports Ixdaza.DynamicCompilation.Reflection
Imports LorsaTro.Data.AccessCodes
Imports LorsaTro.Data.Entities
Imports LorsaTro.Data.Lexical
Imports LorsaTro.Data.QDVCoreApi
Imports LorsaTro.Data.QuoteProperties
Imports LorsaTro.Data.Templates
Imports LorsaTro.Data.Web
Imports SyveVik
Imports MelneRia
Imports MelneRia.ChartObjects
Imports MelneRia.ConstantValues
Imports MelneRia.DimensionObjects
Imports MelneRia.FormatCells
Imports MelneRia.FunctionLibraries
Imports MelneRia.MSProject
Imports MelneRia.LorsaTroRegistry
Imports MelneRia.IMDZ2012
Imports LorsaTro.Printing
Imports LorsaTroGroupManager
Imports LorsaTro.Common.Controls
Imports MelneRia.OtherObjects.Notes
Imports Quick_Devis.NET.MDIChildHandler
Imports MelneRia.VolumeJoin
Imports System.Linq.Dynamic.Core
Imports System.Security
Imports QDV.Diagnostics
Imports QDV.CommonController
Imports QDV.QDVCraftManagers.QDVCraftAnalyzer
Imports QDV.QDVCraftManagers.QDVCraftAnalyzer.QDVProductions
Imports QDV.QDVCraftManagers.QDVCraftAnalyzer.QDVProjectStructure
Imports LorsaTro.Data.DataQDVPage
Imports MelneRia.Sustainability
Imports LorsaTro.Extensions
Imports Quick_Devis.NET
Imports Quick_Devis.NET.Globals

Namespace Quick_Devis.NET
Partial Public Class frmEstimate

#Region "Tools"
    ''' <summary>
    ''' Opens the font category of the format-cells dialog on the component that matches the sheet
    ''' code. The "O" branch is empty, so that sheet gets nothing, and any error jumps to the label
    ''' no and ends the sub.
    ''' </summary>
    Private Sub FontLauncher_Executed(sender As Object, e As CommandExecutedEventArgs)
        On Error GoTo no
        Dim currentWS As String = Me.WhereAmI(False, False)

        Select Case currentWS
            Case "A", "B"
                Me.clBoq.FormatCells(FormatCells.CategoryFlags.Font)
            Case "M"
                Me.clMinutes.FormatCells(FormatCells.CategoryFlags.Font)
            Case "N"
                Me.clNomen.FormatCells(FormatCells.CategoryFlags.Font)
            Case "O"
            Case "R"
                Me.clReports.FormatCells(FormatCells.CategoryFlags.Font)
            Case "P2"
                clGantt.FormatCells(FormatCells.CategoryFlags.Font)
            Case "C2"
                clWBSMinutes.FormatCells(FormatCells.CategoryFlags.Font)
        End Select
no:
    End Sub
    ''' <summary>
    ''' Uses the same dispatch as FontLauncher_Executed but asks for the alignment category. "O"
    ''' again has an empty branch, and errors end the sub through the no label.
    ''' </summary>
    Private Sub AlignmentLauncher_Executed(sender As Object, e As CommandExecutedEventArgs)
        On Error GoTo no
        Dim currentWS As String = Me.WhereAmI(False, False)

        Select Case currentWS
            Case "A", "B"
                Me.clBoq.FormatCells(FormatCells.CategoryFlags.Alignment)
            Case "M"
                Me.clMinutes.FormatCells(FormatCells.CategoryFlags.Alignment)
            Case "N"
                Me.clNomen.FormatCells(FormatCells.CategoryFlags.Alignment)
            Case "O"
            Case "R"
                Me.clReports.FormatCells(FormatCells.CategoryFlags.Alignment)
            Case "P2"
                clGantt.FormatCells(FormatCells.CategoryFlags.Alignment)
            Case "C2"
                clWBSMinutes.FormatCells(FormatCells.CategoryFlags.Alignment)
        End Select

no:
    End Sub
    ''' <summary>
    ''' Only "A"/"B" show the frmFonts dialog modally, and "O" defers to
    ''' clOverhead.ApplyFontsDialog. A Cancel result leaves the fonts, the minutes mode and the
    ''' total rows unchanged.
    ''' </summary>
    Private Sub ApplyFonts_Executed(sender As Object, e As CommandExecutedEventArgs)
        On Error GoTo no

        Dim currentWS As String = Me.WhereAmI(False, False)

        Select Case currentWS
            Case "A", "B"
                Dim frm As New frmFonts(Me, Nothing)
                If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    ' The font image, the minutes mode and the total-row formatting are applied
                    ' between UnprotectBOQ and ProtectBOQ, so these changes happen while the
                    ' sheet's protection is lifted.
                    UnprotectBOQ()
                    Me.clBoq.SetFontImage(frm.FontImage, False)
                    BoQFontsMinuteMode = frm.MinutesMode
                    ' The chosen minutes mode goes both into the BoQFontsMinuteMode field and into
                    ' MatchingEstimate.SetInformation under the same key name. FormatAllTotalRows
                    ' runs after this, so it sees the new mode.
                    MatchingEstimate.SetInformation("BoQFontsMinuteMode", BoQFontsMinuteMode, "", False, True)
                    Me.clBoq.FormatAllTotalRows()
                    ProtectBOQ()
                End If

                ' Runs whatever the dialog result is, because a form shown with ShowDialog is not
                ' disposed when it closes.
                frm.Dispose()
            Case "M"
            Case "O"
                Me.clOverhead.ApplyFontsDialog()
            Case "R"
        End Select
no:
    End Sub
    Private Sub ApplyPolice_Executed(sender As Object, e As CommandExecutedEventArgs)
        ApplyPolice()
    End Sub
    ''' <summary>
    ''' For "A"/"B", calls clBoq.PoliceRows and then picks the message from its return value. True
    ''' shows ApplyFontMinutes and False shows ApplyFont, with the information icon in both cases.
    ''' "O" calls clOverhead.PoliceRows and shows no message.
    ''' </summary>
    Public Sub ApplyPolice() Implements QDAPI.IMacrosFrmEstimate.ApplyPolice
        On Error GoTo no

        Dim currentWS As String = Me.WhereAmI(False, False)

        Select Case currentWS
            Case "A", "B"
                ' Acts only when the selection spans exactly one row. With two or more rows
                ' selected, the sub exits before PoliceRows and no message is shown.
                If wbViewBoQ.RangeSelection.RowCount > 1 Then Exit Sub
                If Me.clBoq.PoliceRows(Nothing, Nothing, False) Then
                    MdlCommonQDV.MsgBox(My.Resources.ApplyFontMinutes, MsgBoxStyle.Information, My.Resources.General_Information, CType(0, MsgBoxResult))
                Else
                    MdlCommonQDV.MsgBox(My.Resources.ApplyFont, MsgBoxStyle.Information, My.Resources.General_Information, CType(0, MsgBoxResult))
                End If
            Case "M"
            Case "O"
                Me.clOverhead.PoliceRows()
            Case "R"
        End Select
no:
    End Sub

    Private Sub Lastborder_DataChanged(sender As Object, e As CommandDataEventArgs)

    End Sub
#End Region

#Region "Ribbon"

#Region "Size and align"
    Private Sub MergeAndCenter_Executed(sender As Object, e As CommandExecutedEventArgs)
        MergeAndCenter()
    End Sub
    ''' <summary>
    ''' When CurrentConnector is set, the command goes to its MergeAndCenter_Executed with Nothing
    ''' for sender and arguments, and the sheets are not touched. Otherwise only "A"/"B" act.
    ''' </summary>
    Public Sub MergeAndCenter() Implements QDAPI.IMacrosFrmEstimate.MergeAndCenter

        If CurrentConnector IsNot Nothing Then
            CurrentConnector.MergeAndCenter_Executed(Nothing, Nothing)
            Exit Sub
        End If

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.MergeAndCenter()
            Case "M"
            Case "O"
        End Select
    End Sub

    Private Sub CenterAcross_Executed(sender As Object, e As CommandExecutedEventArgs)
        CenterAcross()
    End Sub
    ''' <summary>
    ''' Follows the same pattern as MergeAndCenter: the connector is tried first, then
    ''' clBoq.CenterAcross for "A"/"B" only.
    ''' </summary>
    Public Sub CenterAcross() Implements QDAPI.IMacrosFrmEstimate.CenterAcross


        If CurrentConnector IsNot Nothing Then
            CurrentConnector.CenterAcross_Executed(Nothing, Nothing)
            Exit Sub
        End If

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.CenterAcross()
            Case "M"
            Case "O"
        End Select
    End Sub
    Private Sub MergeCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        MergeCells()
    End Sub

    ''' <summary>
    ''' Follows the same connector-first pattern. Without a connector, only the "A"/"B" sheets merge
    ''' cells.
    ''' </summary>
    Public Sub MergeCells() Implements QDAPI.IMacrosFrmEstimate.MergeCells
        If CurrentConnector IsNot Nothing Then
            CurrentConnector.MergeCells_Executed(Nothing, Nothing)
            Exit Sub
        End If

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.MergeCells()
            Case "M"
            Case "O"
        End Select
    End Sub
    Private Sub UnmergeCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        UnmergeCells()
    End Sub
    ''' <summary>
    ''' Follows the same connector-first pattern. Without a connector, clBoq.UnMergeCells runs for
    ''' "A"/"B" only.
    ''' </summary>
    Public Sub UnmergeCells() Implements QDAPI.IMacrosFrmEstimate.UnmergeCells
        If CurrentConnector IsNot Nothing Then
            CurrentConnector.UnmergeCells_Executed(Nothing, Nothing)
            Exit Sub
        End If

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.UnMergeCells()
            Case "M"
            Case "O"
        End Select
    End Sub
#End Region

#Region "Border"
    ''' <summary>
    ''' The border identifier is the invoker's Tag converted with CStr, so each border button
    ''' carries its own border string.
    ''' </summary>
    Private Sub Border_Executed(sender As Object, e As CommandExecutedEventArgs)

        Dim Border As String = CStr(e.Invoker.Tag)

        ' When the invoker is an Elegant.Ui.Button, its small image and Tag are copied onto
        ' MainForm.DropDownBorders, so the drop-down shows and carries the last chosen border. The
        ' border is applied either way.
        If TypeOf e.Invoker Is Elegant.Ui.Button Then
            Dim btn As Elegant.Ui.Button = CType(e.Invoker, Elegant.Ui.Button)
            If MainForm IsNot Nothing Then MainForm.DropDownBorders.DefaultSmallImage = btn.DefaultSmallImage
            If MainForm IsNot Nothing Then MainForm.DropDownBorders.Tag = btn.Tag
        End If

        SetBorder(Border)

    End Sub

    ''' <summary>
    ''' The border string is passed unchanged to CurrentConnector.SetBorder when a connector exists.
    ''' Otherwise clBoq.FormatBorder handles it for "A"/"B", and the other sheets ignore it.
    ''' </summary>
    Public Sub SetBorder(Border As String) Implements QDAPI.IMacrosFrmEstimate.SetBorder
        If CurrentConnector IsNot Nothing Then
            CurrentConnector.SetBorder(Border)
            Exit Sub
        End If

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.FormatBorder(Border)
            Case "M"
            Case "O"
        End Select
    End Sub
    ''' <summary>
    ''' Unlike SetBorder, this does not consult CurrentConnector. It opens the borders category of
    ''' the format-cells dialog for "A"/"B" only.
    ''' </summary>
    Private Sub MoreBorders_Executed(sender As Object, e As CommandExecutedEventArgs)

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.FormatCells(FormatCells.CategoryFlags.Borders)
            Case "M"
            Case "O"
        End Select

    End Sub
#End Region


#Region "Undo"

    ''' <summary>
    ''' The clicked menu button's Tag holds the count to redo, and CInt throws if that Tag is not
    ''' numeric. The count goes straight to clUndo.Redo with no sheet or connector check.
    ''' </summary>
    Private Sub RedoMenu_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim cmd As Elegant.Ui.Button = CType(e.Invoker, Elegant.Ui.Button)
        Dim nb As Integer = CInt(cmd.Tag)
        clUndo.Redo(nb)
    End Sub
    ''' <summary>
    ''' Mirrors RedoMenu_Executed: the Tag count is passed to clUndo.Undo.
    ''' </summary>
    Private Sub UndoMenu_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim cmd As Elegant.Ui.Button = CType(e.Invoker, Elegant.Ui.Button)
        Dim nb As Integer = CInt(cmd.Tag)
        clUndo.Undo(nb)
    End Sub
    ''' <summary>
    ''' Ribbon Undo and Redo always go to clUndo, even when CurrentConnector is set, unlike the
    ''' public Undo and Redo below.
    ''' </summary>
    Private Sub Undo_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim currentWS As String = Me.WhereAmI(False, False)
        clUndo.Undo()
    End Sub
    Private Sub Redo_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim currentWS As String = Me.WhereAmI(False, False)
        clUndo.Redo()
    End Sub
    ''' <summary>
    ''' The level is raised by one before it is passed on, so level 0 becomes 1 and level 2 becomes
    ''' 3. The "O" sheet always uses clUndo, while other sheets use the connector when one is set.
    ''' </summary>
    Public Sub RedoTillLevel(level As Integer)
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "O"
                clUndo.Redo(level + 1)
            Case Else
                If CurrentConnector IsNot Nothing Then
                    CurrentConnector.RedoTillLevel(level + 1)
                Else
                    clUndo.Redo(level + 1)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Uses the same shift as RedoTillLevel, so a level of 4 asks for 5. The "O" sheet bypasses
    ''' CurrentConnector.
    ''' </summary>
    Public Sub UndoTillLevel(level As Integer)
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "O"
                clUndo.Undo(level + 1)
            Case Else
                If CurrentConnector IsNot Nothing Then
                    CurrentConnector.UndoTillLevel(level + 1)
                Else
                    clUndo.Undo(level + 1)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' On "O" the redo always goes to clUndo. Any other sheet code prefers CurrentConnector and
    ''' falls back to clUndo.
    ''' </summary>
    Public Sub Redo() Implements QDAPI.IMacrosFrmEstimate.Redo
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "O"
                clUndo.Redo()
            Case Else
                If CurrentConnector IsNot Nothing Then
                    CurrentConnector.Redo()
                Else
                    clUndo.Redo()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Mirrors Redo: "O" undoes through clUndo, and other sheets use the connector when present.
    ''' </summary>
    Public Sub Undo() Implements QDAPI.IMacrosFrmEstimate.Undo
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "O"
                clUndo.Undo()
            Case Else
                If CurrentConnector IsNot Nothing Then
                    CurrentConnector.Undo()
                Else
                    clUndo.Undo()
                End If
        End Select
    End Sub

#End Region

#Region "Zoom"

    ''' <summary>
    ''' Returns at once while MDIChildHandler.AdaptRibbonBusy is true. This keeps zoom changes
    ''' raised while the ribbon is being adapted from being fed back into SetZoomFactor, which
    ''' receives an empty string as its second argument.
    ''' </summary>
    Private Sub ZoomFactor_Changed(sender As Object,
                                    Zoomfactor As Integer)

        If MelneRia.MDIChildHandler.AdaptRibbonBusy Then Exit Sub

        SetZoomFactor(Zoomfactor, "")

    End Sub


#End Region

#Region "Editing:Clipboard"

#Region "Cut"
    ''' <summary>
    ''' The ribbon Cut does not consult CurrentConnector. On "M" it cuts whole rows through
    ''' clMinutes.CutRows.
    ''' </summary>
    Private Sub Cut_Executed(sender As Object, e As CommandExecutedEventArgs)

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Cut()
            Case "M"
                Me.clMinutes.CutRows()
            Case "O"
                Me.clOverhead.Cut()
        End Select
    End Sub

    Private Sub CutCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        CutCells()
    End Sub
    ''' <summary>
    ''' "O" is handled before the connector, so clOverhead cuts even when CurrentConnector is set. A
    ''' connector then takes the cut for every other sheet.
    ''' </summary>
    Public Sub CutCells() Implements QDAPI.IMacrosFrmEstimate.CutCells

        Dim currentWS As String = Me.WhereAmI(False, False)
        If currentWS = "O" Then
            Me.clOverhead.Cut()
            Exit Sub
        End If

        If CurrentConnector IsNot Nothing Then
            CurrentConnector.Cut()
            Exit Sub
        End If

        ' The sheet code is read again with the same arguments before the final dispatch.
        currentWS = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Cut()
            ' On "C2", "M", "N" and "P2" the cell cut calls delete(True) on the sheet's component,
            ' while "A"/"B" use clBoq.Cut.
            Case "C2"
                clWBSMinutes.delete(True)
            Case "M"
                Me.clMinutes.delete(True)
            Case "N"
                Me.clNomen.delete(True)
            Case "P2"
                clGantt.delete(True)
        End Select
    End Sub

    Private Sub CutRows_Executed(sender As Object, e As CommandExecutedEventArgs)
        CutRows()
    End Sub
    ''' <summary>
    ''' Has no connector check. On "A"/"B" it calls clBoq.DeleteRows(Nothing, Nothing, False), while
    ''' "M", "O" and "P1" call their own cut methods.
    ''' </summary>
    Public Sub CutRows() Implements QDAPI.IMacrosFrmEstimate.CutRows
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.DeleteRows(Nothing, Nothing, False)
            Case "M"
                Me.clMinutes.CutRows()
            Case "O"
                Me.clOverhead.Cut()
            Case "P1"
                Me.clPlanner.Cut()
        End Select
    End Sub


#End Region

#Region "Copy"
    ''' <summary>
    ''' The ribbon Copy skips CurrentConnector. "A"/"B" copy with CopyType.normal, and "M" copies
    ''' rows through CopyRows(False).
    ''' </summary>
    Private Sub Copy_Executed(sender As Object, e As CommandExecutedEventArgs)

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Copy(clBoq.CopyType.normal)
            Case "M"
                Me.clMinutes.CopyRows(False)
            Case "O"
                Me.clOverhead.Copy()
            Case "R"
                Me.clReports.Copy()
        End Select
    End Sub


    Private Sub CopyCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        CopyCells()
    End Sub
    ''' <summary>
    ''' "O" copies through clOverhead before the connector is considered. Otherwise a set
    ''' CurrentConnector takes the copy, and only without one does the per-sheet CopyCell dispatch
    ''' run.
    ''' </summary>
    Public Sub CopyCells() Implements QDAPI.IMacrosFrmEstimate.CopyCells

        Dim currentWS As String = Me.WhereAmI(False, False)
        If currentWS = "O" Then
            Me.clOverhead.Copy()
            Exit Sub
        End If

        If CurrentConnector IsNot Nothing Then
            CurrentConnector.Copy()
            Exit Sub
        End If


        currentWS = Me.WhereAmI(False, False)

        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Copy(clBoq.CopyType.normal)
            Case "C2"
                clWBSMinutes.CopyCell()
            Case "M"
                Me.clMinutes.CopyCell()
            Case "N"
                Me.clNomen.CopyCell()
            Case "P2"
                clGantt.CopyCell()
            Case "R"
                Me.clReports.Copy()
        End Select
    End Sub

    Private Sub CopyRows_Executed(sender As Object, e As CommandExecutedEventArgs)
        CopyRows()
    End Sub
    ''' <summary>
    ''' Has no connector check. The "O" branch is empty, so a row copy there does nothing, while
    ''' "A"/"B" use the same normal copy as a cell copy.
    ''' </summary>
    Public Sub CopyRows() Implements QDAPI.IMacrosFrmEstimate.CopyRows

        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Copy(clBoq.CopyType.normal)
            Case "M"
                Me.clMinutes.CopyRows(False)
            Case "O"
            Case "P1"
                Me.clPlanner.Copy()
            Case "R"
                Me.clReports.Copy()
        End Select
    End Sub
#End Region

#Region "Paste"

    ''' <summary>
    ''' "A"/"B" and "O" paste everything, with no operation, no blank skipping and no transposing.
    ''' "M" pastes rows using the MoveRowsOnPaste setting.
    ''' </summary>
    Private Sub Paste_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
            Case "M"
                Me.clMinutes.PasteRows(MoveRowsOnPaste)
            Case "O"
                Me.clOverhead.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
        End Select
    End Sub

    Private Sub PasteCells_Executed(sender As Object, e As CommandExecutedEventArgs)
        PasteCells()
    End Sub
    ''' <summary>
    ''' "O" pastes through clOverhead first, and a set CurrentConnector then receives
    ''' PasteCells_Executed(Nothing, Nothing) for any other sheet. Sheets "C2", "M", "N" and "P2"
    ''' paste with the ContextMenu_PasteCell resource text and no first argument.
    ''' </summary>
    Public Sub PasteCells() Implements QDAPI.IMacrosFrmEstimate.PasteCells
        Dim currentWS As String = Me.WhereAmI(False, False)
        If currentWS = "O" Then
            Me.clOverhead.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
            Exit Sub
        Else
            If CurrentConnector IsNot Nothing Then
                CurrentConnector.PasteCells_Executed(Nothing, Nothing)
                Exit Sub
            End If
        End If

        currentWS = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
            Case "C2"
                clWBSMinutes.PasteCell(Nothing, My.Resources.ContextMenu_PasteCell, False)
            Case "M"
                Me.clMinutes.PasteCell(Nothing, My.Resources.ContextMenu_PasteCell, False)
            Case "N"
                ' A newly started Stopwatch replaces the stopWatch field just before the clNomen
                ' paste, so that field measures from this point.
                stopWatch = stopWatch.StartNew
                Me.clNomen.PasteCell(Nothing, My.Resources.ContextMenu_PasteCell, False)
            Case "P2"
                clGantt.PasteCell(Nothing, My.Resources.ContextMenu_PasteCell, False)
        End Select
    End Sub

    ''' <summary>
    ''' Has no connector check. Only "A"/"B" and "O" reach their components' own PasteSpecial.
    ''' </summary>
    Private Sub PasteSpecial_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.PasteSpecial()
            Case "O"
                Me.clOverhead.PasteSpecial()
        End Select
    End Sub
    ''' <summary>
    ''' The four paste options are passed unchanged to clOverhead on "O", to CurrentConnector when
    ''' set, or to clBoq on "A"/"B". Any other sheet ignores the call.
    ''' </summary>
    Public Sub PasteSpecial(pasteType As SpreadsheetGear.PasteType, pasteOperation As SpreadsheetGear.PasteOperation, skipBlanks As Boolean, transpose As Boolean) Implements QDAPI.IMacrosFrmEstimate.PasteSpecial
        Dim currentWS As String = Me.WhereAmI(False, False)
        If currentWS = "O" Then
            Me.clOverhead.Paste(pasteType, pasteOperation, skipBlanks, transpose)
            Exit Sub
        Else
            If CurrentConnector IsNot Nothing Then
                CurrentConnector.PasteSpecial(pasteType, pasteOperation, skipBlanks, transpose)
                Exit Sub
            End If
        End If

        currentWS = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Paste(pasteType, pasteOperation, skipBlanks, transpose)
        End Select
    End Sub
    Private Sub PasteRows_Executed(sender As Object, e As CommandExecutedEventArgs)
        PasteRows()
    End Sub
    ''' <summary>
    ''' "O" has an empty branch, and "P1" pastes through clPlanner.Paste(False). "M" pastes rows
    ''' with the MoveRowsOnPaste setting, as Paste_Executed does.
    ''' </summary>
    Public Sub PasteRows() Implements QDAPI.IMacrosFrmEstimate.PasteRows
        Dim currentWS As String = Me.WhereAmI(False, False)
        Select Case currentWS
            Case "A", "B"
                Me.clBoq.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
            Case "M"
                Me.clMinutes.PasteRows(MoveRowsOnPaste)
            Case "O"
            Case "P1"
                Me.clPlanner.Paste(False)
        End Select
    End Sub

#End Region

#End Region

#End Region


End Class
End Namespace
