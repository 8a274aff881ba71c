' Declares the fields of a Windows Forms window built from a tree view, three SpreadsheetGear
' workbook views laid out in panels, split containers and splitters, context menus, filter and
' language combo boxes, and two timers. The Friend WithEvents fields let event handlers elsewhere
' in the partial class bind through Handles clauses, and assigning a new object to one of them
' moves those handlers onto it. The private fields hold state that the class's methods share: undo
' and connector objects, column definitions keyed by name, worksheets paired with their IValues
' accessors, an embedded workbook with its bytes, and objects typed from the QDAPI and QDVUserAPI
' libraries.
Imports MelneRia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmSetManager
    Inherits System.Windows.Forms.Form
    Implements IEditColumns
    Implements IMultipleSets
    Implements QDVUserAPI.IExecutionContextProvider

    Friend WithEvents ColorDialog1 As Elegant.Ui.ColorDialog

    Private components As System.ComponentModel.IContainer
    Friend WithEvents wbView1 As MelneRia.MyWorkbookView
    Friend WithEvents lblPanel2Top As System.Windows.Forms.Label
    Friend WithEvents wbView2 As MelneRia.MyWorkbookView
    Friend WithEvents lblPanel3Top As System.Windows.Forms.Label
    Friend WithEvents treeView As System.Windows.Forms.TreeView
    Friend WithEvents SplitContainer4 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer5 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblPanel1Top As System.Windows.Forms.Label
    Friend WithEvents SplitContainer6 As System.Windows.Forms.SplitContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents SetMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertNewSetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloneSelectedSetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteSelectedSetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CutToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteSelectedArticlesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertVirtualArticleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddFieldsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenSourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PasteNameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertCheckboxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertComboboxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents btnInput As Elegant.Ui.Button
    Friend WithEvents txtInput As Elegant.Ui.TextBox
    Friend WithEvents btnFilter As Elegant.Ui.Button
    Friend WithEvents cmbFilter As Elegant.Ui.ComboBox

    Friend WithEvents ButtonFunctionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonWithFunctionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents wbViewEmbedded As MelneRia.MyWorkbookView
    Friend WithEvents cmbLanguages As Elegant.Ui.ComboBox
    Friend WithEvents lblLang As Elegant.Ui.Label
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FormatCellsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FormatCellsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QtyColumnWidthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Uses the standard EventHandler signature, so subscribers receive only the sender and an
    ''' EventArgs, with no payload.
    ''' </summary>
    Public Event AfterFillArticleSheet As EventHandler

    ''' <summary>
    ''' Typed as Byte, so it widens without loss when compared with Integer counts.
    ''' </summary>
    Private Const C_MAX_FILTER_ITEMS As Byte = 26
    Private clundo As clUndo
    Private clMyguiconnector1 As clMyGuiConnector1
    Private clMyGuiConnector2 As clMyGuiConnector2

    ''' <summary>
    ''' Has the same type as wbView1, wbView2 and wbViewEmbedded, so it can refer to any of the
    ''' three views.
    ''' </summary>
    Private LastFocusedWbView As MyWorkbookView

    Private commandLauncher As clCommandLauncher

    ''' <summary>
    ''' The default string comparer is case-sensitive, so keys differing only in case are separate
    ''' entries, and adding an existing key with Add throws.
    ''' </summary>
    Private VarCols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' A SortedList keeps its Integer keys unique and enumerates them in ascending order, for
    ''' example 2, 5, 9 whatever the insertion order; Friend lets other types in the assembly read
    ''' it.
    ''' </summary>
    Friend VarInfoOnPosition As SortedList(Of Integer, String)


    ''' <summary>
    ''' Stays Nothing until an array is assigned, so code reading it must handle Nothing.
    ''' </summary>
    Private ColumnsToPaste() As String

    Private ShowBlob() As Byte

    Private ShowRowType As QDAPI.Common.RowType
    Private _dbInfo As QDAPI.QDVDatabaseInfo

    Private WithEvents clEmbed As clEmbeddedWorkbook
    Private EmbeddedBlob() As Byte
    Public myAPI As QDAPI.Common
    Private CurrentDbase As _CurrentDbase
    Private DraggedObject As System.Windows.Forms.DataObject

    Private _groupDB As QDAPI.GroupDatabase

    'Columnposities
    Private Const ColRowHeader As Integer = 0

    Private GroupSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' IValues reads cells by row and column index without creating IRange objects; it belongs to
    ''' one worksheet, so it must be replaced whenever GroupSheet is.
    ''' </summary>
    Private GroupValues As SpreadsheetGear.Advanced.Cells.IValues
    Private ArticleSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Tied to ArticleSheet in the same way that GroupValues is tied to GroupSheet.
    ''' </summary>
    Private ArticleValues As SpreadsheetGear.Advanced.Cells.IValues
    Private DataSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Remains Nothing until a List is created, so adding to it first requires a New.
    ''' </summary>
    Private ListOfSpinnerAndScrollControls As List(Of SpreadsheetGear.IRange)

    Private MatchingNode As System.Windows.Forms.TreeNode

    Private _ActiveEstimate As QDAPI.Estimate

    Private _SetDbInUserApiFormat As QDVUserAPI.QdvSetDatabase

    Public ClickedRange As SpreadsheetGear.IRange
    Friend WithEvents splitterimageright As clImageInSplitter
    Friend WithEvents splitterimageleft2 As clImageInSplitter

    ''' <summary>
    ''' Windows message 163 (0xA3) is sent when the left mouse button is double-clicked in a
    ''' window's non-client area, such as the title bar; an overridden window procedure can compare
    ''' Message.Msg against it.
    ''' </summary>
    Private Const WM_NCLBUTTONDBLCLK As Integer = 163

    Private _QdvProxy As QDVUserAPI.QdvProxy
    Private BeforeMacroExecuteCurrentSetId As Long
    ''' <summary>
    ''' Remains Nothing until a list is assigned; the ids are Long, matching
    ''' BeforeMacroExecuteCurrentSetId.
    ''' </summary>
    Private BeforeMacroExecuteSetIds As List(Of Long)

End Class
