' Formats the rows of a bill of quantities held in two SpreadsheetGear worksheets: a condensed
' sheet (visible columns 0–27, per-row flags in hidden columns 220–232) and an expanded, detailed
' sheet (fields from column 26 to MaxCol). For each task row, flags read from the condensed sheet
' decide which cells are locked and how price and override columns are coloured in both sheets,
' and which icon the matching node in frmEstimate.TreeView1 shows. Row 12 of the detailed sheet is
' the template whose formats and colours are copied back whenever a cell is reset. The bulk
' repaint and header-colour methods wrap their writes in frmEstimate.UnprotectBOQ and ProtectBOQ.
' The fields below are shared state that must be assigned before any of these methods run.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.PowerPacks
Imports System.Drawing
Imports LorsaTro.ManagementBridge
Imports Qdv.MacroCommands
Imports Qdv.MacroAddOnGlobalInterface.AddOnInterface
Imports Qdv.MacroAddOnGlobalInterface.AddOnInterface.BoQ
Imports Qdv.MacroAddOnGlobalInterface.LorsaTro.Proxy.BoQProxy
Imports Qdv.MacroAddOnGlobalInterface.LorsaTro.Proxy.CommonProxy
Imports Qdv.MacroAddOnGlobalInterface.LorsaTro.Kind
Imports System.Windows.Forms
Imports System.Linq

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "Fonts"

#Region "Fonts Fields"

    'gestion de la police

#End Region

#Region "GetFont Methods"

    ''' <summary>
    ''' Decodes the two font blobs stored on frmEstimate, one for tasks and one for rows, into
    ''' images and marks each as defined. The two are handled independently, so either can be set
    ''' without the other.
    ''' </summary>
    Private Sub GetFontsImage()

        Dim BoQFontBlob As Byte()
        BoQFontBlob = QDAPI.BlobManager.StrToByteArray(frmEstimate.BoQFonts)
        ' An empty blob means no fonts were stored, so the existing image and flag are left as
        ' they were instead of being cleared.
        If BoQFontBlob.Length > 0 Then
            FontImage = QDAPI.BlobManager.GetBoqTaskImage(BoQFontBlob)
            FontsDefined = True
        End If
        BoQFontBlob = QDAPI.BlobManager.StrToByteArray(frmEstimate.BoQFontsRows)
        If BoQFontBlob.Length > 0 Then
            FontImageRows = QDAPI.BlobManager.GetBoqTaskImage(BoQFontBlob)
            FontsDefinedRows = True
        End If

    End Sub

#End Region

#End Region


    ''' <summary>
    ''' Resets a block of task rows to the default look. The condensed and expanded row ranges are
    ''' passed separately because a task's row number differs between the two sheets. Condensed
    ''' columns 0–27 lose bold, detailed columns 26..MaxCol take their formats from template row 12,
    ''' and both ranges end up locked with a plain white condensed background.
    ''' </summary>
    Private Sub ResetRangeInWbs(ByVal FirstRowInCondensed As Integer, ByVal LastRowInCondensed As Integer, ByVal FirstRowInExpanded As Integer, ByVal LastRowInExpanded As Integer)

        CellsImageCondensed(FirstRowInCondensed, 0, LastRowInCondensed, 27).Font.Bold = False
        ' PasteType.Formats copies only formatting from row 12, so the values and formulas already
        ' in the target rows are kept.
        ExpandedWorksheet.Cells(12, 26, 12, MaxCol).Copy(ExpandedWorksheet.Cells(FirstRowInExpanded, 26, LastRowInExpanded, MaxCol), SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)

        CellsImageCondensed(FirstRowInCondensed, 0, LastRowInCondensed, 27).Cells.Locked = True
        CellsImageDetailed(FirstRowInExpanded, 26, LastRowInExpanded, MaxCol).Cells.Locked = True
        ' The background reset runs to column 220, so it also clears fills on the hidden columns
        ' beyond 27, not just the visible ones.
        CellsImageCondensed(FirstRowInCondensed, 0, LastRowInCondensed, 220).Interior.Color = SpreadsheetGear.Colors.White
        CellsImageCondensed(FirstRowInCondensed, 0, LastRowInCondensed, 220).Interior.Pattern = SpreadsheetGear.Pattern.None

    End Sub


    ''' <summary>
    ''' Maps a detailed-sheet column to a reference number. FormatAsMinute treats 4 and 5 as the two
    ''' price columns, 6–8 as the forced or override columns, and 9–13 as columns locked together
    ''' with the parent fields in IDIQ modes.
    ''' </summary>
    Dim CondensedRefs As SortedList(Of Integer, Integer)

    Dim ColumnRefs As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Detailed-sheet column indexes that FormatAsMinute locks or unlocks per row according to the
    ''' estimate's edit permissions.
    ''' </summary>
    Dim ColumnItem As Integer
    Dim ColumnDesc As Integer
    Dim ColumnUnit As Integer
    Dim ColumnQty As Integer
    Dim ColumnSellingPriceBeforeCoeffPerUnit As Integer
    Dim ColumnSellingPriceBeforeCoeffTotal As Integer
    Dim ColumnIncidence As Integer

    Dim HiddenColumns As List(Of Integer)

    Dim MaxColForCoC As Integer

    Dim _MinutesFields As Dictionary(Of String, QDAPI.ColumnDefiner)

    Dim tmpConditionalWorkbook As SpreadsheetGear.IWorkbook


    Dim estimate As QDAPI.Estimate
    Dim CondensedWorksheet As SpreadsheetGear.IWorksheet
    Dim ExpandedWorksheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Raw value accessors for the two sheets. Row flags are always read from CondensedValues at
    ''' hidden columns 220–232, never from formatted ranges.
    ''' </summary>
    Dim CondensedValues As SpreadsheetGear.Advanced.Cells.IValues
    Dim DetailedValues As SpreadsheetGear.Advanced.Cells.IValues

    ''' <summary>
    ''' Ranges through which all formatting and locking in this file is written. They are indexed
    ''' either as (row, col) or as (firstRow, firstCol, lastRow, lastCol).
    ''' </summary>
    Dim CellsImageCondensed As SpreadsheetGear.IRange
    Dim CellsImageDetailed As SpreadsheetGear.IRange

    Friend wbView As MelneRia.MyWorkbookView

#Region "Special Banner"
    Dim commandLauncher As clCommandLauncherSpecial
#End Region


    Dim StoredSearchData As SearchData

    Dim CreateLinkCell As SpreadsheetGear.IRange

    ''' <summary>
    ''' When True, FormatAsMinute skips updating the tree node icons, so a tree that is being
    ''' rebuilt is not touched cell by cell.
    ''' </summary>
    Dim RebuildTree As Boolean

    Dim _ActualTaskIndex As String

    Dim MoveOptionsTopRow As Integer
    Dim MoveOptionsBottomRow As Integer
    Dim MoveOptionsDestination As Integer

    Friend WithEvents clEmbed As MelneRia.clEmbeddedWorkbook
    Dim EmbeddedBlob As Byte()

    Dim MinutesWorkbook As Boolean

    'get last occupied cell in WorksheetBoQ

    Dim wbviewAll As MelneRia.MyWorkbookView
    Dim wsheet As SpreadsheetGear.IWorksheet

    Dim Progresslevels As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Applies locking and colouring to one task row, given its row in the condensed sheet and its
    ''' row in the detailed sheet, and then updates the icon of the related tree node. Unlike
    ''' FormatAsAMinuteUpdateColor, it also resets cells that no longer qualify for a colour, so it
    ''' can be called after any change to the row's flags.
    ''' </summary>
    Private Sub FormatAsMinute(ByVal RowInCondensed As Integer, ByVal RowInDetailed As Integer)

        ' The estimate-wide permissions are the starting point. They can only be widened for this
        ' row, never narrowed.
        Dim QuantityEnabled As Boolean = frmEstimate.QuantityEnabled
        Dim ForcedEnabled As Boolean = frmEstimate.ForcedEnabled
        Dim AllInParentEnabled As Boolean = frmEstimate.AllInParentEnabled

        ' With a UserPath set, rows whose context is a subtask or a shared branch get every
        ' permission. When UserPath equals "", AllInParentEnabled is forced to True and the other
        ' two flags keep their estimate-wide values.
        If estimate.UserPath <> "" Then
            If frmEstimate.SubtasksEnabled OrElse frmEstimate.ShareBranches Then
                Dim CellContext As QDAPI.Common.Context = GetContext2(CondensedWorksheet.Cells(RowInCondensed, 0), False, False)
                If CellContext = QDAPI.Common.Context.BoQSubTask OrElse CellContext = QDAPI.Common.Context.BoQSharedBranch Then
                    QuantityEnabled = True
                    ForcedEnabled = True
                    AllInParentEnabled = True
                End If
            End If
        Else
            AllInParentEnabled = True
        End If

        ' Row flags: 223 non-zero marks a minute, 224 > 0 locked, 229 the option kind (0 none, 1
        ' root option, 2 option a or b), 230 > 0 a minute step, 232 > 0 a computed value, and 220
        ' the task index text.
        Dim IsMinute = (CondensedValues(RowInCondensed, 223).Number <> 0)
        Dim IsOption As Integer = CInt(CondensedValues(RowInCondensed, 229).Number) 'iIsOption
        Dim isLocked = CondensedValues(RowInCondensed, 224).Number > 0
        Dim TaskIndex As String = CondensedValues(RowInCondensed, 220).Text
        Dim isMinuteStep = CondensedValues(RowInCondensed, 230).Number > 0
        Dim IsComputed = CondensedValues(RowInCondensed, 232).Number > 0

        ' The price colour is the ARGB value stored on frmEstimate. It goes on whichever of the
        ' two price columns is active for this row.
        Dim BoqPriceColor As System.Drawing.Color = GetPriceBackgroundColor()

        ' Condensed columns 0–2 follow AllInParentEnabled, while column 3 follows QuantityEnabled.
        CellsImageCondensed(RowInCondensed, 0, RowInCondensed, 2).Cells.Locked = Not AllInParentEnabled
        CellsImageCondensed(RowInCondensed, 3).Cells.Locked = Not QuantityEnabled

        ' Only in Contract or TaskOrder mode are condensed columns 9–13, and every detailed column
        ' whose ref lies between 9 and 13, locked together with the parent fields. Other modes
        ' leave their lock state unchanged.
        Select Case estimate.IdiqMode
            Case QDAPI.Estimate.IdiqModeKind.Contract, QDAPI.Estimate.IdiqModeKind.TaskOrder
                CellsImageCondensed(RowInCondensed, 9, RowInCondensed, 13).Locked = Not AllInParentEnabled
                For Col As Integer = 26 To MaxCol
                    If CondensedRefs.ContainsKey(Col) AndAlso CondensedRefs(Col) >= 9 AndAlso CondensedRefs(Col) <= 13 Then
                        CellsImageDetailed(RowInDetailed, Col).Cells.Locked = Not AllInParentEnabled
                    End If
                Next
        End Select

        CellsImageDetailed(RowInDetailed, ColumnItem).Cells.Locked = Not AllInParentEnabled
        CellsImageDetailed(RowInDetailed, ColumnDesc).Cells.Locked = Not AllInParentEnabled
        CellsImageDetailed(RowInDetailed, ColumnUnit).Cells.Locked = Not AllInParentEnabled
        ' Each translated unit column, keyed in ColumnUnitLanguages, follows the same rule as the
        ' main unit column.
        For Each Col In ColumnUnitLanguages.Keys
            CellsImageDetailed(RowInDetailed, Col).Cells.Locked = Not AllInParentEnabled
        Next
        CellsImageDetailed(RowInDetailed, ColumnQty).Cells.Locked = Not QuantityEnabled
        ' A value of -1 means there is no owner column. When it exists, it is always unlocked
        ' whatever the permissions are.
        If ColumnOwner <> -1 Then
            CellsImageDetailed(RowInDetailed, ColumnOwner).Cells.Locked = False
        End If

        ' Extra fields are only unlocked here. When AllInParentEnabled is False, they keep
        ' whatever lock state they already had.
        If AllInParentEnabled Then
            UnlockEditableFieldsForRow(RowInDetailed)
        End If

        CellsImageCondensed(RowInCondensed, 0, RowInCondensed, 27).Cells.Font.Bold = False

        ' Holds the ref of the override column to highlight. It stays 0 for non-options, which
        ' never equals 6, 7 or 8, so nothing is highlighted. Example: IsOption = 2 on a minute row
        ' picks ForcedTotalPrice, and on a non-minute row picks ForcedUnitPrice.
        Dim ColToOverWrite As Object = 0

        Select Case IsOption 'iIsoption
            Case 1 'cc root option
                ColToOverWrite = QDAPI.CC.OtherCosts
            Case 2 'cc  option a ou b
                ColToOverWrite = If(IsMinute, QDAPI.CC.ForcedTotalPrice, QDAPI.CC.ForcedUnitPrice)
            Case 0 'cc pas une option
        End Select

        ' Only detailed columns whose context is BoQDetailedField and that have an entry in
        ' CondensedRefs are formatted. All other columns are skipped.
        For Col As Integer = 26 To MaxCol
            Select Case GetContextOfCol(Col, False)
                Case QDAPI.Common.Context.BoQDetailedField
                    If CondensedRefs.ContainsKey(Col) Then
                        Dim ref = CondensedRefs(Col)
                        'gestion de la couleur de fond
                        Select Case ref
                            ' Ref 4 takes the price colour only when the row is neither a minute
                            ' nor a minute step, and ref 5 only for a minute that is not a step;
                            ' otherwise each reverts to row 12. Example: a minute row that is not
                            ' a step gets template colours on ref 4 and the price colour on ref 5.
                            ' A computed row gets a red font on the priced cell.
                            Case 4 'minute non valorisée
                                If IsMinute OrElse isMinuteStep Then
                                    CellsImageDetailed(RowInDetailed, Col).Interior.Color = CellsImageDetailed(12, Col).Interior.Color
                                    CellsImageDetailed(RowInDetailed, Col).Font.Color = CellsImageDetailed(12, Col).Font.Color
                                Else
                                    CellsImageDetailed(RowInDetailed, Col).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BoqPriceColor)
                                    If IsComputed Then 'cas OPR
                                        CellsImageDetailed(RowInDetailed, Col).Font.Color = SpreadsheetGear.Colors.Red
                                    Else
                                        CellsImageDetailed(RowInDetailed, Col).Font.Color = CellsImageDetailed(12, Col).Font.Color
                                    End If
                                End If
                            Case 5 'minute valorisée
                                If IsMinute AndAlso Not isMinuteStep Then
                                    CellsImageDetailed(RowInDetailed, Col).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BoqPriceColor)
                                    If IsComputed Then
                                        CellsImageDetailed(RowInDetailed, Col).Font.Color = SpreadsheetGear.Colors.Red
                                    Else
                                        CellsImageDetailed(RowInDetailed, Col).Font.Color = CellsImageDetailed(12, Col).Font.Color
                                    End If
                                Else
                                    CellsImageDetailed(RowInDetailed, Col).Interior.Color = CellsImageDetailed(12, Col).Interior.Color
                                    CellsImageDetailed(RowInDetailed, Col).Font.Color = CellsImageDetailed(12, Col).Font.Color
                                End If
                            ' Ref 6 is editable whenever ForcedEnabled is set. Ref 7 is
                            ' additionally locked on minute rows and ref 8 on non-minute rows, so
                            ' only one of the two can be edited on a given row.
                            Case 6 'autre frais
                                CellsImageDetailed(RowInDetailed, Col).Cells.Locked = Not ForcedEnabled
                            Case 7
                                CellsImageDetailed(RowInDetailed, Col).Cells.Locked = IsMinute Or Not ForcedEnabled
                            Case 8
                                CellsImageDetailed(RowInDetailed, Col).Cells.Locked = Not IsMinute Or Not ForcedEnabled
                        End Select
                        ' A second pass over refs 6–8 sets their colours after the lock state: the
                        ' chosen override column turns yellow with red text, and the other two
                        ' revert to row 12.
                        Select Case ref
                            Case 6, 7, 8
                                If ref = ColToOverWrite Then
                                    CellsImageDetailed(RowInDetailed, Col).Interior.Color = SpreadsheetGear.Colors.Yellow
                                    CellsImageDetailed(RowInDetailed, Col).Font.Color = SpreadsheetGear.Colors.Red
                                Else
                                    CellsImageDetailed(RowInDetailed, Col).Interior.Color = CellsImageDetailed(12, Col).Interior.Color
                                    CellsImageDetailed(RowInDetailed, Col).Font.Color = CellsImageDetailed(12, Col).Font.Color
                                End If
                        End Select
                    End If
            End Select
        Next

        'gestion des colonnes de comcat
        If Not isMinuteStep Then
            ' Each WBSMinutesPrio key is a detailed column. Cells whose collection contains this
            ' task index are highlighted and the rest are reset. Minute-step rows skip this block,
            ' so their cells keep their previous colours.
            For Each k In WBSMinutesPrio.Keys
                If WBSMinutesPrio(k).Contains(TaskIndex) Then
                    CellsImageDetailed(RowInDetailed, k).Interior.Color = SpreadsheetGear.Colors.Yellow
                    CellsImageDetailed(RowInDetailed, k).Font.Color = SpreadsheetGear.Colors.Red
                Else
                    CellsImageDetailed(RowInDetailed, k).Interior.Color = CellsImageDetailed(12, k).Interior.Color
                    CellsImageDetailed(RowInDetailed, k).Font.Color = CellsImageDetailed(12, k).Font.Color
                End If
            Next
        End If

        ' On the condensed sheet, a non-minute row edits through columns 6 and 7 and locks 8,
        ' while a minute row edits 6 and 8 and locks 7. The price colour goes on column 4 for
        ' non-minutes and on column 5 for minutes. Minute steps get no price colour in either
        ' column.
        If Not IsMinute Then
            CellsImageCondensed(RowInCondensed, 6).Cells.Locked = Not ForcedEnabled
            CellsImageCondensed(RowInCondensed, 7).Cells.Locked = Not ForcedEnabled
            CellsImageCondensed(RowInCondensed, 8).Cells.Locked = True
            If isMinuteStep Then
                CellsImageCondensed(RowInCondensed, 4).Interior.Color = If(isLocked, SpreadsheetGear.Colors.LightBlue, SpreadsheetGear.Colors.White)
                CellsImageCondensed(RowInCondensed, 4).Interior.Pattern = If(isLocked, SpreadsheetGear.Pattern.Solid, SpreadsheetGear.Pattern.None)
            Else
                ' A locked row mixes the price colour with LightBlue, so the cell shows both that
                ' it is priced and that it is locked.
                CellsImageCondensed(RowInCondensed, 4).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(If(isLocked, QDAPI.clColorMixer.MixColors(BoqPriceColor, System.Drawing.Color.LightBlue), BoqPriceColor))
                CellsImageCondensed(RowInCondensed, 4).Interior.Pattern = SpreadsheetGear.Pattern.Solid
                If IsComputed Then
                    CellsImageCondensed(RowInCondensed, 4).Font.Color = SpreadsheetGear.Colors.Red
                Else
                    CellsImageCondensed(RowInCondensed, 4).Font.Color = SpreadsheetGear.Colors.Black
                End If
            End If
            CellsImageCondensed(RowInCondensed, 5).Interior.Color = If(isLocked, SpreadsheetGear.Colors.LightBlue, SpreadsheetGear.Colors.White)
            CellsImageCondensed(RowInCondensed, 5).Interior.Pattern = If(isLocked, SpreadsheetGear.Pattern.Solid, SpreadsheetGear.Pattern.None)
        Else
            CellsImageCondensed(RowInCondensed, 6).Cells.Locked = Not ForcedEnabled
            CellsImageCondensed(RowInCondensed, 7).Cells.Locked = True
            CellsImageCondensed(RowInCondensed, 8).Cells.Locked = Not ForcedEnabled
            CellsImageCondensed(RowInCondensed, 4).Interior.Color = If(isLocked, SpreadsheetGear.Colors.LightBlue, SpreadsheetGear.Colors.White)
            CellsImageCondensed(RowInCondensed, 4).Interior.Pattern = If(isLocked, SpreadsheetGear.Pattern.Solid, SpreadsheetGear.Pattern.None)
            If isMinuteStep Then
                CellsImageCondensed(RowInCondensed, 5).Interior.Color = If(isLocked, SpreadsheetGear.Colors.LightBlue, SpreadsheetGear.Colors.White)
                CellsImageCondensed(RowInCondensed, 5).Interior.Pattern = If(isLocked, SpreadsheetGear.Pattern.Solid, SpreadsheetGear.Pattern.None)
            Else
                CellsImageCondensed(RowInCondensed, 5).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(If(isLocked, QDAPI.clColorMixer.MixColors(BoqPriceColor, System.Drawing.Color.LightBlue), BoqPriceColor))
                CellsImageCondensed(RowInCondensed, 5).Interior.Pattern = SpreadsheetGear.Pattern.Solid
                If IsComputed Then
                    CellsImageCondensed(RowInCondensed, 5).Font.Color = SpreadsheetGear.Colors.Red
                Else
                    CellsImageCondensed(RowInCondensed, 5).Font.Color = SpreadsheetGear.Colors.Black
                End If
            End If
        End If

        ' On the condensed sheet, the column number itself is compared with ColToOverWrite.
        ' Non-highlighted columns show light blue with dark blue text when the row is locked, and
        ' white with black text otherwise.
        For Each Col In New Integer() {6, 7, 8}
            If Col = ColToOverWrite Then
                CellsImageCondensed(RowInCondensed, Col).Interior.Color = SpreadsheetGear.Colors.Yellow
                CellsImageCondensed(RowInCondensed, Col).Interior.Pattern = SpreadsheetGear.Pattern.Solid
                CellsImageCondensed(RowInCondensed, Col).Font.Color = SpreadsheetGear.Colors.Red
            Else
                CellsImageCondensed(RowInCondensed, Col).Interior.Color = If(isLocked, SpreadsheetGear.Colors.LightBlue, SpreadsheetGear.Colors.White)
                CellsImageCondensed(RowInCondensed, Col).Interior.Pattern = If(isLocked, SpreadsheetGear.Pattern.Solid, SpreadsheetGear.Pattern.None)
                CellsImageCondensed(RowInCondensed, Col).Font.Color = If(isLocked, SpreadsheetGear.Colors.DarkBlue, SpreadsheetGear.Colors.Black)
            End If
        Next

        If Not RebuildTree Then
            ' If no node is selected and the row is not a minute step, TreeViewAdapt is asked to
            ' select the task, and the parent of the newly selected node becomes the node to
            ' update.
            Dim Node As TreeNode = frmEstimate.TreeView1.SelectedNode
            If Node Is Nothing And Not isMinuteStep Then
                frmEstimate.TreeViewAdapt(TaskIndex, "", 0, False, False)
                If frmEstimate.TreeView1.SelectedNode IsNot Nothing Then
                    Node = frmEstimate.TreeView1.SelectedNode.Parent
                End If
            End If

            If Node IsNot Nothing Then
                ' Combinations of locked (224), minute (223) and option (229) pick an icon pair
                ' for a leaf node. A node with children always gets 6/7 when locked and 0/1
                ' otherwise. Example: a leaf that is locked, a minute and an option gets 22/23.
                ' Locked states are drawn green and the rest in GrayText.
                If CondensedValues IsNot Nothing AndAlso CondensedValues(RowInCondensed, 224).Number > 0 AndAlso CondensedValues(RowInCondensed, 223).Number > 0 AndAlso CondensedValues(RowInCondensed, 229).Number > 0 Then
                    ' When a node moves between the unlocked icon range (0–5) and the locked range
                    ' (6 and above), its descendants are shifted first so that they stay in the
                    ' matching family.
                    If Node.ImageIndex < 6 Then
                        ImageTreeIsOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 6, 22)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 7, 23)
                    Node.ForeColor = Color.Green
                ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(RowInCondensed, 224).Number > 0 AndAlso CondensedValues(RowInCondensed, 229).Number > 0 Then
                    If Node.ImageIndex < 6 Then
                        ImageTreeIsOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 6, 20)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 7, 21)
                    Node.ForeColor = Color.Green
                ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(RowInCondensed, 224).Number > 0 AndAlso CondensedValues(RowInCondensed, 223).Number > 0 Then
                    If Node.ImageIndex < 6 Then
                        ImageTreeIsOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 6, 18)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 7, 19)
                    Node.ForeColor = Color.Green
                ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(RowInCondensed, 223).Number > 0 AndAlso CondensedValues(RowInCondensed, 229).Number > 0 Then
                    If Node.ImageIndex > 5 Then
                        ImageTreeNoOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 0, 16)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 1, 17)
                    Node.ForeColor = SystemColors.GrayText
                ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(RowInCondensed, 229).Number > 0 Then
                    If Node.ImageIndex > 5 Then
                        ImageTreeNoOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 0, 14)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 1, 15)
                    Node.ForeColor = SystemColors.GrayText
                ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(RowInCondensed, 223).Number > 0 Then
                    If Node.ImageIndex > 5 Then
                        ImageTreeNoOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 0, 12)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 1, 13)
                    Node.ForeColor = SystemColors.GrayText
                ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(RowInCondensed, 224).Number > 0 Then
                    If Node.ImageIndex < 6 Then
                        ImageTreeIsOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 6, 8)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 7, 9)
                    Node.ForeColor = Color.Green
                Else
                    If Node.ImageIndex > 5 Then
                        ImageTreeNoOption(Node)
                    End If
                    Node.ImageIndex = If(Node.GetNodeCount(True) > 0, 0, 2)
                    Node.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 1, 3)
                    Node.ForeColor = SystemColors.GrayText
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves every descendant into the locked icon family by adding 6 to both indexes and colouring
    ''' it green, recursing into subtrees. The shift is unconditional, so calling it twice on the
    ''' same subtree adds 12; callers guard it with the ImageIndex &lt; 6 test.
    ''' </summary>
    Private Sub ImageTreeIsOption(ByVal Node As TreeNode)
        Dim ChildNode As TreeNode = Node.FirstNode
        Do While ChildNode IsNot Nothing
            ChildNode.ImageIndex = ChildNode.ImageIndex + 6
            ChildNode.SelectedImageIndex = ChildNode.SelectedImageIndex + 6
            ChildNode.ForeColor = Color.Green
            If ChildNode.GetNodeCount(True) > 0 Then
                ' Inside the loop Node has at least ChildNode as a child, so this condition always
                ' picks 6 and 7 for a child that has children.
                ChildNode.ImageIndex = If(Node.GetNodeCount(True) > 0, 6, 8)
                ChildNode.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 7, 9)
                ImageTreeIsOption(ChildNode)
            End If
            ChildNode = ChildNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' The mirror of ImageTreeIsOption: it subtracts 6 and uses GrayText. It must only be applied
    ''' to a subtree currently in the locked family, which callers check with ImageIndex &gt; 5.
    ''' </summary>
    Public Sub ImageTreeNoOption(ByVal Node As TreeNode)
        Dim ChildNode As TreeNode = Node.FirstNode
        Do While ChildNode IsNot Nothing
            ChildNode.ImageIndex = ChildNode.ImageIndex - 6
            ChildNode.SelectedImageIndex = ChildNode.SelectedImageIndex - 6
            ChildNode.ForeColor = SystemColors.GrayText
            If ChildNode.GetNodeCount(True) > 0 Then
                ' As in ImageTreeIsOption, Node always has children here, so a child with children
                ' always gets 0 and 1.
                ChildNode.ImageIndex = If(Node.GetNodeCount(True) > 0, 0, 2)
                ChildNode.SelectedImageIndex = If(Node.GetNodeCount(True) > 0, 1, 3)
                ImageTreeNoOption(ChildNode)
            End If
            ChildNode = ChildNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' Repaints the price and override colours of every task row after the price colour or the
    ''' priority table changes. It only adds colours: locks are not touched, and cells that no
    ''' longer qualify keep their current colours, unlike in FormatAsMinute.
    ''' </summary>
    Friend Sub FormatAsAMinuteUpdateColor()
        InitWBSMinutesPrioTable()
        Dim RowInCondensed As Integer = 2
        Dim RowInDetailed As Integer

        Dim BoqPriceColor As System.Drawing.Color = GetPriceBackgroundColor()

        frmEstimate.UnprotectBOQ()
        ' Rows are scanned from row 2, and the scan stops at the first row whose column 220 is
        ' empty or not exactly 24 characters long. Task rows must therefore be contiguous from row
        ' 2.
        While CondensedValues(RowInCondensed, 220) IsNot Nothing AndAlso CondensedValues(RowInCondensed, 220).Text.Length = 24

            Dim TaskIndex = CondensedValues(RowInCondensed, 220).Text

            ' Under Option Strict Off the Double converts to Boolean, so any non-zero value in
            ' column 221 selects the row for repainting.
            If CondensedValues(RowInCondensed, 221).Number Then

                ' Column 226 holds the detailed row number counted from 1, hence the minus one.
                ' Example: a stored 15 addresses detailed row 14.
                RowInDetailed = CondensedValues(RowInCondensed, 226).Number - 1

                Dim IsMinute = (CondensedValues(RowInCondensed, 223).Number <> 0)
                Dim IsOption As Integer = CInt(CondensedValues(RowInCondensed, 229).Number) 'iIsOption
                Dim isLocked = CondensedValues(RowInCondensed, 224).Number > 0
                Dim isMinuteStep = CondensedValues(RowInCondensed, 230).Number > 0
                Dim IsComputed = CondensedValues(RowInCondensed, 232).Number > 0

                ' Here the literals 6, 7 and 8 are compared directly with CondensedRefs values: 6
                ' for a root option, and 8 or 7 for option a or b depending on whether the row is
                ' a minute.
                Dim ColToOverWrite As Object = 0

                Select Case IsOption 'iIsoption
                    Case 1 'cc root option
                        ColToOverWrite = 6
                    Case 2 'cc  option a ou b
                        ColToOverWrite = If(IsMinute, 8, 7)
                    Case 0 'cc pas une option
                End Select

                ' All CondensedRefs keys are visited without checking the column context.
                ' Minute-step rows get no price colour at all, and override columns are only
                ' highlighted, never reset to the template.
                For Each k In CondensedRefs.Keys()
                    Dim ref = CondensedRefs(k)
                    'gestion de la couleur de fond
                    If isMinuteStep Then 'pas de pt du tout
                        'case 4 et 5
                    ElseIf ref = 4 And Not IsMinute Then 'minute non valorisée
                        CellsImageDetailed(RowInDetailed, k).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BoqPriceColor)
                        If IsComputed Then 'cas OPR
                            CellsImageDetailed(RowInDetailed, k).Font.Color = SpreadsheetGear.Colors.Red
                        Else
                            CellsImageDetailed(RowInDetailed, k).Font.Color = CellsImageDetailed(12, k).Font.Color
                        End If

                    ElseIf ref = 5 And IsMinute Then 'minute valorisée
                        CellsImageDetailed(RowInDetailed, k).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BoqPriceColor)
                        If IsComputed Then
                            CellsImageDetailed(RowInDetailed, k).Font.Color = SpreadsheetGear.Colors.Red
                        Else
                            CellsImageDetailed(RowInDetailed, k).Font.Color = CellsImageDetailed(12, k).Font.Color
                        End If

                    End If
                    Select Case ref
                        Case 6, 7, 8
                            If ref = ColToOverWrite Then
                                CellsImageDetailed(RowInDetailed, k).Interior.Color = SpreadsheetGear.Colors.Yellow
                                CellsImageDetailed(RowInDetailed, k).Font.Color = SpreadsheetGear.Colors.Red
                            End If
                    End Select

                Next


                'gestion des colonnes de comcat
                If Not isMinuteStep Then

                    ' The same condensed price column rule as in FormatAsMinute applies: column 4
                    ' for non-minutes and column 5 for minutes, mixed with LightBlue when the row
                    ' is locked.
                    If Not IsMinute Then
                        CellsImageCondensed(RowInCondensed, 4).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(If(isLocked, QDAPI.clColorMixer.MixColors(BoqPriceColor, System.Drawing.Color.LightBlue), BoqPriceColor))
                        If IsComputed Then
                            CellsImageCondensed(RowInCondensed, 4).Font.Color = SpreadsheetGear.Colors.Red
                        Else
                            CellsImageCondensed(RowInCondensed, 4).Font.Color = SpreadsheetGear.Colors.Black
                        End If
                    Else
                        CellsImageCondensed(RowInCondensed, 5).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(If(isLocked, QDAPI.clColorMixer.MixColors(BoqPriceColor, System.Drawing.Color.LightBlue), BoqPriceColor))
                        If IsComputed Then
                            CellsImageCondensed(RowInCondensed, 5).Font.Color = SpreadsheetGear.Colors.Red
                        Else
                            CellsImageCondensed(RowInCondensed, 5).Font.Color = SpreadsheetGear.Colors.Black
                        End If
                    End If

                    ' This is the same priority highlight as in FormatAsMinute, so the two
                    ' routines agree on these columns.
                    For Each k In WBSMinutesPrio.Keys
                        If WBSMinutesPrio(k).Contains(TaskIndex) Then
                            CellsImageDetailed(RowInDetailed, k).Interior.Color = SpreadsheetGear.Colors.Yellow
                            CellsImageDetailed(RowInDetailed, k).Font.Color = SpreadsheetGear.Colors.Red
                        Else
                            CellsImageDetailed(RowInDetailed, k).Interior.Color = CellsImageDetailed(12, k).Interior.Color
                            CellsImageDetailed(RowInDetailed, k).Font.Color = CellsImageDetailed(12, k).Font.Color
                        End If
                    Next
                End If

            End If

            RowInCondensed += 1

        End While

        ' Protection is restored only after every row has been repainted.
        frmEstimate.ProtectBOQ()

    End Sub

    ''' <summary>
    ''' The colour is stored on frmEstimate as an ARGB integer.
    ''' </summary>
    Friend Function GetPriceBackgroundColor() As Color
        Return Color.FromArgb(frmEstimate.BoQPriceColor)
    End Function

    ''' <summary>
    ''' A price colour change only needs a repaint of the existing rows.
    ''' </summary>
    Friend Sub SetPriceBackgroundColor()
        FormatAsAMinuteUpdateColor() 'no need forapplying changes to estimate
    End Sub

    Friend Function GetHeaderBackgroundColor() As Color
        Return Color.FromArgb(frmEstimate.BoQHeaderColor)
    End Function

    ''' <summary>
    ''' Applies the header colour to condensed rows 0–1 (columns 0–27) and detailed rows 10–11
    ''' (columns 26..MaxCol), and also to the three total header rows and the option header row
    ''' found by GetRowsInfo.
    ''' </summary>
    Friend Sub SetHeaderBackgroundColor()

        Dim BackColor = GetHeaderBackgroundColor()

        frmEstimate.UnprotectBOQ()
        CondensedWorksheet.Cells(0, 0, 1, 27).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BackColor)
        ExpandedWorksheet.Cells(10, 26, 11, MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BackColor)

        Dim RowInfo = GetRowsInfo()

        ' The total header block starts at TotalHeaderRow and spans three rows, while the option
        ' header is a single row.
        ExpandedWorksheet.Cells(RowInfo.TotalHeaderRow, 26, RowInfo.TotalHeaderRow + 2, MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BackColor)
        ExpandedWorksheet.Cells(RowInfo.OptionHeaderRow, 26, RowInfo.OptionHeaderRow, MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BackColor)
        frmEstimate.ProtectBOQ()

    End Sub

End Class
End Namespace
