Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports MelneRia.Items
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports QDAPI
Imports QDAPI.Common
Imports Ixdaza.CommonApi
Imports LorsaTro.Common.CommonUtility
Imports LorsaTro.Common.SerializationUtility

''' <summary>
''' Each public field becomes an XML element in the .cla file, so renaming or retyping a field
''' changes the file format and breaks older files.
''' </summary>
<Serializable()>
Public Class ColumnLayout
    ''' <summary>
    ''' This column ID represents a column identifier.
    ''' </summary>
    Public ColumnID As String

    ''' <summary>
    ''' Format of the column.
    ''' </summary>
    Public FieldFormat As FieldFormat

    ''' <summary>
    ''' The position at which the field is displayed in the Estimate.
    ''' </summary>
    ''' <value>The position of field.</value>
    Public PositionOfField As Integer

    ''' <summary>
    ''' This string represents a number format.
    ''' </summary>
    Public NumberFormat As String
    ''' <summary>
    ''' Field Horizontal alignment in the Estimate sheet.
    ''' </summary>
    ''' <value>The Horizontal alignment.</value>
    Public HAlign As ColumnHalign

    ''' <summary>
    ''' Field Vertical alignment in the Estimate sheet.
    ''' </summary>
    ''' <value>The vertical alignment.</value>
    Public VAlign As ColumnValign

    ''' <summary>
    ''' Width of the column.
    ''' </summary>
    ''' <value>The width.</value>
    Public Width As Integer

    ''' <summary>
    ''' The color of the cell background.
    ''' </summary>
    ''' <value>The color of the back.</value>
    Public BackColor As Integer

    ''' <summary>
    ''' The color of the cell foreground.
    ''' </summary>
    ''' <value>The color of the fore.</value>
    Public ForeColor As Integer

    ''' <summary>
    ''' A value indicating whether the cells are word-wrapped.
    ''' </summary>
    ''' <value>The word wrap.</value>
    Public DoNotWordWrap As Integer

    ''' <summary>
    ''' The font size of the cell.
    ''' </summary>
    ''' <value>The size of the font.</value>
    Public FontSize As Integer

    ''' <summary>
    ''' The name of the font for the cell.
    ''' </summary>
    ''' <value>The name of the font.</value>
    Public FontName As String

    ''' <summary>
    ''' True if the column is collapsed
    ''' </summary>
    ''' <value>The collapsed.</value>
    Public Collapsed As Integer
End Class

<Serializable()>
Public Class ColumnLayoutSettings
    ''' <summary>
    ''' Must stay a public field so XmlSerializer writes it. SaveLayout rebuilds it from scratch on
    ''' each save.
    ''' </summary>
    Public layout As New List(Of ColumnLayout)

    ''' <summary>
    ''' Saves the layout.
    ''' </summary>
    ''' <param name="MyAPI">My API.</param>
    ''' <param name="varcols">The varcols.</param>
    Public Sub SaveLayout(ByVal MyAPI As QDAPI.Common, ByVal varcols As Dictionary(Of String, QDAPI.ColumnDefiner))
        Dim QDVMainSettings = CType(MyAPI.QDVModuleSettings, QDAPI.QDVSettingsMain)
        Dim dlg As New SaveFileDialog
        dlg.Title = My.Resources.SaveColumnLayout
        dlg.Filter = My.Resources.ColumnLayouts & " (*.cla)|*.cla"
        dlg.CheckPathExists = True
        If QDVMainSettings.DirColumnLayouts <> "" Then dlg.InitialDirectory = QDVMainSettings.DirColumnLayouts
        dlg.ShowDialog()
        Dim colfilepath = dlg.FileName()
        dlg.Dispose()
        ' An empty file name means the dialog was cancelled. Nothing is written and the remembered
        ' folder is kept.
        If dlg.FileName = "" Then Exit Sub
        ' Remembers the chosen folder as the start folder for the next save or load dialog.
        If Path.GetDirectoryName(colfilepath) <> "" Then QDVMainSettings.DirColumnLayouts = Path.GetDirectoryName(colfilepath)

        ' Cleared first so that saving twice with the same instance does not append duplicate
        ' columns.
        layout.Clear()
        For Each orgcol In varcols.Values
            Dim newcol As New ColumnLayout
            newcol.ColumnID = orgcol.ColumnId
            newcol.FieldFormat = orgcol.FieldFormat
            newcol.PositionOfField = orgcol.PositionOfField
            newcol.NumberFormat = orgcol.NumberFormat
            newcol.HAlign = orgcol.HAlign
            newcol.VAlign = orgcol.VAlign
            newcol.Width = orgcol.Width
            newcol.BackColor = orgcol.BackColor.ToArgb
            newcol.ForeColor = orgcol.ForeColor.ToArgb
            newcol.DoNotWordWrap = orgcol.DoNotWordWrap
            newcol.FontSize = orgcol.FontSize
            newcol.FontName = orgcol.FontName
            newcol.Collapsed = orgcol.Collapsed
            layout.Add(newcol)
        Next

        Try
            'serialization
            Dim x As New XmlSerializer(GetType(ColumnLayoutSettings))
            SerializeObject(colfilepath, x, Me)

        Catch ex As Exception
            ' Serialization errors are reported here and not rethrown, and by this point the
            ' folder has already been remembered.
            HandleGeneralError(ex, True, "An error occurred in Serialize file")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the layout.
    ''' </summary>
    ''' <param name="MyAPI">My API.</param>
    ''' <returns>ColumnLayoutSettings.</returns>
    Public Shared Function LoadLayout(ByVal MyAPI As QDAPI.Common) As ColumnLayoutSettings
        Dim QDVMainSettings = CType(MyAPI.QDVModuleSettings, QDAPI.QDVSettingsMain)
        Dim dlg2 As New OpenFileDialog
        dlg2.Title = My.Resources.LoadColumnLayout
        dlg2.Filter = My.Resources.ColumnLayouts & " (*.cla)|*.cla"
        If QDVMainSettings.DirColumnLayouts <> "" Then dlg2.InitialDirectory = QDVMainSettings.DirColumnLayouts
        dlg2.ShowDialog()
        Dim colfilepath = dlg2.FileName()
        dlg2.Dispose()
        ' Returns Nothing on cancel and when the file does not exist, so callers must check for
        ' Nothing before applying.
        If colfilepath = "" Then Return Nothing
        If Path.GetDirectoryName(colfilepath) <> "" Then QDVMainSettings.DirColumnLayouts = Path.GetDirectoryName(colfilepath)

        Dim defaultsettings As ColumnLayoutSettings = Nothing
        If File.Exists(colfilepath) Then
            'deserialization
            Dim x As New XmlSerializer(GetType(ColumnLayoutSettings))
            defaultsettings = CType(DeserializeObject(colfilepath, x), ColumnLayoutSettings)
        End If

        Return defaultsettings
    End Function

    ''' <summary>
    ''' Applies the layout.
    ''' </summary>
    ''' <param name="View">The view.</param>
    ''' <param name="estimate">The estimate.</param>
    ''' <param name="Varcols">The varcols.</param>
    Public Sub ApplyLayout(ByVal View As QDAPI.Estimate.View, ByVal estimate As QDAPI.Estimate, Varcols As Dictionary(Of String, QDAPI.ColumnDefiner))
        ' IDs of the columns that received saved values. Every column not in this list is reset
        ' below.
        Dim columnidregistered As New List(Of String)
        For Each defaultcol In layout
            ' IDs in the file that the current column set no longer has are skipped.
            If Varcols.ContainsKey(defaultcol.ColumnID) Then 'need for old workspaces
                Dim curcol = Varcols(defaultcol.ColumnID)
                ' Columns skipped here for the current view are never registered, so the loop
                ' below resets them to position 0 along with every other unsaved column.
                If View = QDAPI.Estimate.View.DetailEstimation Then
                    Select Case curcol.ColumnId
                        Case "QuantityInMinutes", "QuantityInOptions"
                            Continue For
                    End Select
                Else
                    Select Case curcol.ColumnId
                        Case "IsGroupHeader", "ReferenceToInternalArticle"
                            Continue For
                    End Select
                    If curcol.FromWhichTable = FromWhichTableEnum.HyperLinkAddress Then Continue For
                End If
                ' A saved entry whose FieldFormat differs from the current column's is ignored, so
                ' that column is also reset below.
                If curcol.FieldFormat = defaultcol.FieldFormat Then
                    columnidregistered.Add(defaultcol.ColumnID)
                    curcol.PositionOfField = defaultcol.PositionOfField
                    curcol.NumberFormat = defaultcol.NumberFormat
                    curcol.HAlign = defaultcol.HAlign
                    curcol.VAlign = defaultcol.VAlign
                    curcol.Width = defaultcol.Width
                    curcol.BackColor = Color.FromArgb(defaultcol.BackColor)
                    curcol.ForeColor = Color.FromArgb(defaultcol.ForeColor)
                    curcol.DoNotWordWrap = defaultcol.DoNotWordWrap
                    curcol.FontSize = defaultcol.FontSize
                    curcol.FontName = defaultcol.FontName
                    curcol.Collapsed = defaultcol.Collapsed
                    estimate.SetColumnDefinition(View, curcol, False, True, "", True)
                End If
            End If
        Next

        For Each col In Varcols.Values
            If Not columnidregistered.Contains(col.ColumnId) Then
                col.PositionOfField = 0
                estimate.SetColumnDefinition(View, col, False, True, "", True)
            End If
        Next

        estimate.AdaptPositionOfFields()
    End Sub
End Class
