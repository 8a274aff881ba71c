' Shows a spreadsheet file as a read-only pick list and hands the chosen row back as a dictionary
' of field name to typed value. The file is loaded once into BackgroundWorkbook and serialised
' into BlobWBK, and both visible copies are opened from that blob. The main copy in WorkbookView1
' gets an extra column A that holds each row's original index. A second copy is opened in
' WorkbookView2 when a record has sub-records, and its rows are trimmed so the chosen record comes
' first. The sheet layout is: row 0 holds display flags (1 shows a column in the main view, 2 in
' the sub-record view), row 1 holds field names, row 2 holds sortable headers, and data starts at
' row 3.
Imports SpreadsheetGear.Drawing
Imports System.Windows.Forms
Imports System.Drawing
Imports LorsaTro.Common

Public Class frmCustomersList
    ''' <summary>
    ''' Zero-based last used row of the main sheet, taken after the extra column A is inserted;
    ''' sorting, searching and row hiding all stop here.
    ''' </summary>
    Private LastRow As Integer = 0                'Dernière ligne utilisée
    ''' <summary>
    ''' Set first to the last used column so the whole table can be locked, then reused as the last
    ''' column whose flag is 1.
    ''' </summary>
    Private LastColumn As Integer = 0             'Dernière colonne utilisée
    ''' <summary>
    ''' Stays -1 until a column flagged 1 is found; it is also the key column for blank-row hiding
    ''' and, minus one, for sub-record counting in BackgroundWorkbook.
    ''' </summary>
    Private FirstColumn As Integer = 0            'Première colonne utilisée
    ''' <summary>
    ''' Column bounds of the sub-record view, found from the flag 2 in row 0 of the second copy,
    ''' which has no inserted column.
    ''' </summary>
    Private LastColumnIn2 As Integer = 0          'Dernière colonne utilisée dans le second classeur
    Private FirstColumnIn2 As Integer = 0         'Première colonne utilisée dans le second classeur
    ''' <summary>
    ''' Re-entry guard shared by both selection handlers, because SetSelection and Select raise
    ''' RangeSelectionChanged again.
    ''' </summary>
    Private RunningRange As Boolean = False       'Bascule pour ne pas exécuter 2 fois le code d'actualisation de la plage
    ''' <summary>
    ''' Raw value view of the main worksheet; column 0 is filled with each row's own index and read
    ''' back to find blank key cells.
    ''' </summary>
    Private ImageValues As SpreadsheetGear.Advanced.Cells.IValues   'Valeur de la première image (colonne d'affichage et suppression des lignes non autorisées)
    ''' <summary>
    ''' Unmodified copy of the file, used to count sub-record rows with the original column layout.
    ''' </summary>
    Private BackgroundWorkbook As SpreadsheetGear.IWorkbook         'Classeur de travail
    ''' <summary>
    ''' Set only at the end of a successful load so the selection handlers ignore events raised
    ''' while the sheet is being prepared.
    ''' </summary>
    Private FormIsLoaded As Boolean = False                         'Indique que le formulaire est entièrement chargé
    ''' <summary>
    ''' Main copy shown in WorkbookView1, changed in place by column insertion, clearing, sorting
    ''' and protection.
    ''' </summary>
    Private FrontWorkbook As SpreadsheetGear.IWorkbook              'Classeur principal de travail
    ''' <summary>
    ''' Copy shown in WorkbookView2; it is closed and reopened from BlobWBK on each sub-record
    ''' request.
    ''' </summary>
    Private SecondWorkbook As SpreadsheetGear.IWorkbook             'Second classeur pour l'affichage des sous-enregistrements
    ''' <summary>
    ''' OpenXML image of BackgroundWorkbook, so every copy starts from the file as it was loaded.
    ''' </summary>
    Private BlobWBK() As Byte                                       'Fichier de travail compressé
    Friend Settings As QDAPI.QDVSettingsMain                        'Variable contenant les paramétrages
    Private txtSelected As Boolean = False                          'Variable indiquant que tout le texte de la case recherche est sélectionné
    Private OldtxtSelected As String                                'Ancienne valeur de la case à cocher
    ''' <summary>
    ''' Row of the last search match; 0 means no previous match. A new match above it means the
    ''' search wrapped around.
    ''' </summary>
    Private NextResearch As Integer = 0                             'Ligne de recherche suivante

    ''' <summary>
    ''' Pairs a cell value with its SpreadsheetGear type so the caller can tell numbers from text.
    ''' </summary>
    Friend Structure ValueSG
        Dim ValueType As SpreadsheetGear.ValueType
        Dim Value As Object
    End Structure

    ''' <summary>
    ''' Stays Nothing unless ReturnData runs, so a form closed by Escape or the cancel button
    ''' returns no data.
    ''' </summary>
    Friend ReturnedData As Dictionary(Of String, ValueSG) = Nothing
    Friend WindowName As String = ""
    Friend FileToOpen As String = ""

    Public Sub New()
        InitializeComponent()
        ' Restores the saved window size; -1 in settings means no size was saved and the designer
        ' size is kept. The bounds are then passed through ConstrainToScreen.
        Settings = QDAPI.Common.SingleAPI.QDVModuleSettings
        Me.Width = If(Settings.CustomerListWidth <> -1, Settings.CustomerListWidth, Me.Width)
        Me.Height = If(Settings.CustomerListHeight <> -1, Settings.CustomerListHeight, Me.Height)
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
    End Sub

    ''' <summary>
    ''' Writes the current size back into the shared settings object on every close, whatever the
    ''' close path.
    ''' </summary>
    Private Sub frmFormulaEditor_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Settings.CustomerListWidth = Me.Width
        Settings.CustomerListHeight = Me.Height
    End Sub

    ''' <summary>
    ''' Builds the main view from FileToOpen, which must be set before showing the form. Any failure
    ''' shows the message and disposes the form without setting FormIsLoaded.
    ''' </summary>
    Private Sub CustomersList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'On charge le classeur
        Me.Text = WindowName
        Label1.Text = FileToOpen
        Try
            WorkbookView2.Visible = False         'Pour ne pas voir l'opération de préparation
            WorkbookView1.BackgroundCalculation = False
            WorkbookView2.BackgroundCalculation = False
            ' Factory.GetWorkbook opens the file outside the view's workbook set.
            BackgroundWorkbook = SpreadsheetGear.Factory.GetWorkbook(FileToOpen)
            ' The in-memory image lets the same starting data be opened again later for the
            ' sub-record view.
            BlobWBK = BackgroundWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            FrontWorkbook = WorkbookView1.ActiveWorkbookSet.Workbooks.OpenFromMemory(BlobWBK)
            FrontWorkbook.WorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1
            WorkbookView1.ActiveWorkbook = FrontWorkbook
            WorkbookView1.ActiveWorksheet = FrontWorkbook.Worksheets(0)
            ImageValues = WorkbookView1.ActiveWorksheet

            'On insère une la colonne pour les images
            WorkbookView1.ActiveWorksheet.Range(0, 0, 0, 0).EntireColumn.Insert()

            'On récupère la dernière ligne
            LastRow = WorkbookView1.ActiveWorksheet.UsedRange.RowCount - 1

            'On remplit la première colonne avec le numéro de la ligne, pour pouvoir la supprimer par la suite en cas d'appartenance à un sous-enregistrement
            For i As Integer = 2 To LastRow
                ' Stores the row's own index in the new column A, so after a sort the record's
                ' original row is still known to OpenSubRecords.
                ImageValues.SetNumber(i, 0, i)
            Next

            'On verrouille tout le tableau
            LastColumn = WorkbookView1.ActiveWorksheet.UsedRange.ColumnCount - 1
            ' Locks every used cell; with the protection applied at the end, users can select
            ' cells but not edit them.
            WorkbookView1.ActiveWorksheet.Range(0, 0, LastRow, LastColumn).Locked = True

            'On masque les colonnes
            LastColumn = 0
            ' LastColumn is reset here to track visible columns, and -1 marks that no visible
            ' column has been found yet.
            FirstColumn = -1

            'On boucle de la première à la dernière colonne utilisée
            For i As Integer = 0 To WorkbookView1.ActiveWorksheet.UsedRange.ColumnCount - 1
                ' Flag 1 in row 0 means the column is shown in the main view; every other value
                ' hides it.
                If WorkbookView1.ActiveWorksheet.Cells(0, i).Value = 1 Then
                    'L'affichage est autorisé on, supprime le masquage
                    LastColumn = i
                    If FirstColumn = -1 Then
                        FirstColumn = i
                    End If
                Else
                    'L'affichage nest pas autorisé on masque la colonne
                    WorkbookView1.ActiveWorksheet.Range(0, i).EntireColumn.Hidden = True
                    ' Column 0 has an empty flag cell after the insert, so it is hidden, but its
                    ' contents are kept because they are the row indices.
                    If i > 0 Then
                        ' Clearing also empties the field name in row 1, so ReturnData skips
                        ' hidden columns.
                        WorkbookView1.ActiveWorksheet.Range(0, i).EntireColumn.ClearContents()
                    End If
                End If
            Next

            'On supprime les lignes vides
            HideBlankRows()

            'On supprime la première ligne qui contient l'information d'affichage
            WorkbookView1.ActiveWorksheetWindowInfo.DisplayHeadings = False
            WorkbookView1.ActiveWorksheetWindowInfo.DisplayOutline = False
            WorkbookView1.ActiveWorksheetWindowInfo.DisplayZeros = False
            ' Hides the flag row.
            WorkbookView1.ActiveWorksheet.Range("A1").EntireRow.Hidden = True
            WorkbookView1.ActiveWorksheetWindowInfo.ScrollRow = 2
            WorkbookView1.ActiveWorksheetWindowInfo.SplitRows = 0
            WorkbookView1.ActiveWorksheet.Range("A2").EntireRow.Select()
            WorkbookView1.ActiveWorksheetWindowInfo.FreezePanes = True      'Ceci doit être la dernière instruction pour le tableau
            WorkbookView1.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = False

            'On fixe la plage toute entière
            WorkbookView1.DisplayReference = GetSpreadsheetLetters(FirstColumn) & "1:" & GetSpreadsheetLetters(LastColumn) & (LastRow + 1.ToString)

            'On sélectionne toute la ligne pour avoir un affichage correspondant
            WorkbookView1.ActiveWorksheet.Range(3, 0, 3, LastColumn).Select()

            'Dernière instruction à passer
            WorkbookView1.ActiveWorksheet.Protect("")
            ' Reached only when every step above succeeded; Protect is applied after all changes
            ' because a protected sheet rejects them.
            FormIsLoaded = True
        Catch Ex As Exception
            MsgBox(My.Resources.WorkbookWrongFormat & vbCrLf & vbCrLf & Ex.Message, MsgBoxStyle.Critical, My.Resources.WorkbookWrongFormatTitle)
            ' On failure the form is disposed, so the caller gets no ReturnedData.
            Me.Dispose()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Converts a zero-based column index into spreadsheet letters, used to build DisplayReference.
    ''' For example, 27 gives iDividend 28; Modulo 1 gives B, iDividend becomes 1; Modulo 0 gives A,
    ''' so the result is AB.
    ''' </summary>
    Private Function GetSpreadsheetLetters(ByVal iCol As Integer) As String
        Dim iDividend = iCol + 1
        Dim Modulo As Integer
        Dim sRet As String = String.Empty
        While (iDividend > 0)
            Modulo = (iDividend - 1) Mod 26
            sRet = ChrW(65 + Modulo).ToString() & sRet  ' returns char A=65 + module
            ' Drops the current letter's share before moving to the next place; for 26 (Z) this
            ' gives (26-25)/26 = 0 and the loop stops.
            iDividend = Int((iDividend - Modulo) / 26)
        End While
        Return sRet
    End Function

    Private Sub WorkbookView1_DoubleClick(sender As Object, e As EventArgs) Handles WorkbookView1.DoubleClick
        ExpandOrReturn()
    End Sub

    ''' <summary>
    ''' On the header row it sorts by the clicked column. On a data row it opens sub-records and
    ''' falls back to returning the row when there are none.
    ''' </summary>
    Private Sub ExpandOrReturn()
        If WorkbookView1.ActiveCell.Row = 2 Then
            Dim sString As String
            Dim SortOrder As SpreadsheetGear.SortOrder
            'Expanding and sorting the data
            'Get the text in the column
            sString = WorkbookView1.ActiveCell.Text
            ' The header marker toggles the sort: ">>" marks an ascending sort, so the next click
            ' on that header sorts descending, and any other header sorts ascending.
            If InStr(sString, ">>") > 0 Then
                SortOrder = SpreadsheetGear.SortOrder.Descending
            Else
                SortOrder = SpreadsheetGear.SortOrder.Ascending
            End If
            sString = sString.Replace(">>", "").Trim
            sString = sString.Replace("<<", "").Trim

            WorkbookView1.ActiveWorksheet.Unprotect("")
            ' TextAsNumbers makes numeric-looking text sort by value.
            Dim SK As New SpreadsheetGear.SortKey(WorkbookView1.ActiveCell.Column(), SortOrder, SpreadsheetGear.SortDataOption.TextAsNumbers)
            Dim SKA(0) As SpreadsheetGear.SortKey
            SKA(0) = SK
            ' Sorts whole rows 3 to LastRow so each record moves with its hidden row index in
            ' column 0.
            WorkbookView1.ActiveWorksheet.Range(3, 0, LastRow, 0).EntireRow.Sort(SpreadsheetGear.SortOrientation.Rows, False, SKA)
            'Deleting the arrow in all cells
            For i As Integer = 0 To LastColumn
                Dim sText As String = WorkbookView1.ActiveWorksheet.Cells(2, i).Text
                sText = sText.Replace(">>", "").Trim
                sText = sText.Replace("<<", "").Trim
                WorkbookView1.ActiveWorksheet.Cells(2, i).Value = sText
            Next
            'Adding a filter arrow in the cell
            If SortOrder = SpreadsheetGear.SortOrder.Ascending Then
                ' Only the sorted header keeps a marker, after all others were stripped above.
                WorkbookView1.ActiveCell.Value = sString & " >>"
            Else
                WorkbookView1.ActiveCell.Value = sString & " <<"
            End If
            ' The hidden state is recomputed after the sort because values moved between rows.
            HideBlankRows()
            WorkbookView1.ActiveWorksheet.Protect("")
            WorkbookView1.ActiveWorksheet.Range(3, 0, 3, LastColumn).Select()
        Else
            ' OpenSubRecords returns 0 when no column is flagged for sub-records or the record has
            ' no sub-rows.
            If OpenSubRecords() = 0 Then
                'No subrecords returns the data
                ReturnData()
            Else
                'Subrecords, focus is on it
                WorkbookView2.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the active row of the main view and, when the sub-record view is shown, its active
    ''' row, then closes the form. Main view fields take precedence over sub-record fields with the
    ''' same name.
    ''' </summary>
    Private Sub ReturnData()
        'On retourne les données
        Dim Dico As New Dictionary(Of String, ValueSG)
        ' Starts at 1 to skip the row index column.
        For i As Integer = 1 To WorkbookView1.ActiveWorksheet.UsedRange.ColumnCount - 1
            If Trim(WorkbookView1.ActiveWorksheet.Cells(1, i).Text) <> "" Then
                ' When two columns share a name, the first one from the left wins.
                If Dico.ContainsKey(Trim(WorkbookView1.ActiveWorksheet.Cells(1, i).Text)) = False Then
                    Dim obj As New ValueSG
                    obj.ValueType = WorkbookView1.ActiveWorksheet.Cells(WorkbookView1.ActiveCell.Row, i).ValueType
                    obj.Value = WorkbookView1.ActiveWorksheet.Cells(WorkbookView1.ActiveCell.Row, i).Value
                    Dico.Add(Trim(WorkbookView1.ActiveWorksheet.Cells(1, i).Text), obj)
                End If
            End If
        Next
        'Second workbook available
        If WorkbookView2.Visible AndAlso Not IsNothing(WorkbookView2.ActiveWorksheet) AndAlso Not IsNothing(WorkbookView2.ActiveWorksheet.UsedRange) Then
            ' Second workbook names come from its own row 1; columns not flagged 2 were cleared,
            ' so they are skipped.
            For i As Integer = 0 To WorkbookView2.ActiveWorksheet.UsedRange.ColumnCount - 1
                If Trim(WorkbookView2.ActiveWorksheet.Cells(1, i).Text) <> "" Then
                    If Dico.ContainsKey(Trim(WorkbookView2.ActiveWorksheet.Cells(1, i).Text)) = False Then
                        Dim obj As New ValueSG
                        If WorkbookView2.Visible = True Then
                            obj.ValueType = WorkbookView2.ActiveWorksheet.Cells(WorkbookView2.ActiveCell.Row, i).ValueType
                        Else
                            obj.ValueType = SpreadsheetGear.ValueType.Text
                        End If
                        Dim oValue As Object = Nothing
                        ' Only numbers keep their type; every other value is returned as its
                        ' displayed text.
                        Select Case obj.ValueType
                            Case SpreadsheetGear.ValueType.Number
                                oValue = WorkbookView2.ActiveWorksheet.Cells(WorkbookView2.ActiveCell.Row, i).Value
                            Case Else
                                obj.ValueType = SpreadsheetGear.ValueType.Text
                                If WorkbookView2.Visible = True Then
                                    oValue = WorkbookView2.ActiveWorksheet.Cells(WorkbookView2.ActiveCell.Row, i).Text
                                Else
                                    oValue = ""
                                End If
                        End Select
                        obj.Value = oValue
                        Dico.Add(Trim(WorkbookView2.ActiveWorksheet.Cells(1, i).Text), obj)
                    End If
                End If
            Next
        End If
        ' Published before ExitForm so it is available to the caller once the form has closed.
        ReturnedData = Dico
        ExitForm()
    End Sub

    ''' <summary>
    ''' Shows the chosen record and the rows below it up to the next record in a floating view. It
    ''' returns the row count shown, including the record itself, or 0 when there is nothing to
    ''' show.
    ''' </summary>
    Private Function OpenSubRecords() As Integer
        'On affiche les sous-enregistrements
        If Not IsNothing(SecondWorkbook) Then
            SecondWorkbook.Close()
        End If
        ' Opened from the blob so the layout matches BackgroundWorkbook, with no inserted column
        ' and no earlier sort.
        SecondWorkbook = WorkbookView1.ActiveWorkbookSet.Workbooks.OpenFromMemory(BlobWBK)
        SecondWorkbook.WorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1
        WorkbookView2.ActiveWorkbook = SecondWorkbook
        WorkbookView2.ActiveWorksheet = SecondWorkbook.Worksheets(0)
        LastColumnIn2 = 0                                         'Dernière colonne utilisée
        FirstColumnIn2 = -1                                       'Première colonne utilisée  
        For i As Integer = 0 To SecondWorkbook.ActiveWorksheet.UsedRange.ColumnCount - 1
            ' Flag 2 selects sub-record columns; the others are hidden and cleared, which also
            ' blanks their field names.
            If SecondWorkbook.ActiveWorksheet.Cells(0, i).Value = 2 Then
                'L'affichage est autorisé on. supprime le masquage
                LastColumnIn2 = i
                If FirstColumnIn2 = -1 Then
                    FirstColumnIn2 = i
                End If
            Else
                'L'affichage nest pas autorisé on masque la colonne
                SecondWorkbook.ActiveWorksheet.Range(0, i).EntireColumn.Hidden = True
                SecondWorkbook.ActiveWorksheet.Range(0, i).EntireColumn.ClearContents()
            End If
        Next

        ' No column is flagged 2, so the caller returns the main row instead.
        If FirstColumnIn2 = -1 Then
            Return 0
        End If

        'Identify the subrecords
        Dim RowIndex As Integer = WorkbookView1.ActiveWorksheet.Cells(WorkbookView1.ActiveCell.Row, 0).Value         'Get the original row in the first worksheet
        ' The index stored in column 0 is the record's row in the unsorted file, which matches
        ' this fresh copy.
        Dim SubRecordRowCount As Integer
        ' Deleting rows 3 to RowIndex-1 moves the record to row 3. For example, a record at row 10
        ' loses rows 3 to 9, and with RowIndex 3 nothing is deleted.
        If RowIndex - 1 >= 3 Then
            SecondWorkbook.Worksheets(0).Range(3, 0, RowIndex - 1, 0).EntireRow.Delete()
        End If

        'On récupère le nombre de sous-enregistrements
        SubRecordRowCount = 0
        ' Counts the consecutive rows under the record whose key cell is blank; the first
        ' non-blank key starts the next record.
        For i As Integer = RowIndex + 1 To BackgroundWorkbook.Worksheets(0).UsedRange.RowCount - 1
            ' FirstColumn - 1 is the main key column in BackgroundWorkbook's layout, which lacks
            ' the inserted column.
            If BackgroundWorkbook.Worksheets(0).Cells(i, FirstColumn - 1).Text <> "" Then
                Exit For
            Else
                SubRecordRowCount += 1
            End If
        Next
        If SubRecordRowCount > 0 Then
            ' Adds the record's own row; a record at row 10 with blank keys on rows 11 and 12
            ' gives 3.
            SubRecordRowCount = SubRecordRowCount + 1
        Else
            ' A record without sub-rows frees the copy so a later call starts clean.
            SecondWorkbook.Close()
            SecondWorkbook = Nothing
            Return 0
        End If

        'On fixe la plage toute entière
        Dim Left1 As Double
        Dim Top1 As Double
        ' Measures the bottom of the active row (Top1), its top (Top2) and the row just above the
        ' first scrolled row (Top3), so the differences are offsets within the visible area.
        WorkbookView1.RangeToLocation(WorkbookView1.ActiveCell.Row + 1, WorkbookView1.ActiveCell.Column, Left1, Top1)
        Dim Left2 As Double
        Dim Top2 As Double
        WorkbookView1.RangeToLocation(WorkbookView1.ActiveCell.Row, WorkbookView1.ActiveCell.Column, Left2, Top2)
        Dim Left3 As Double
        Dim Top3 As Double
        WorkbookView1.RangeToLocation(WorkbookView1.ActiveWorksheetWindowInfo.ActivePane.ScrollRow - 1, WorkbookView1.ActiveWorksheetWindowInfo.ActivePane.ScrollColumn, Left3, Top3)
        Dim TopLoc As Integer = Top1 - Top3
        Dim TopLoc2 As Integer = Top2 - Top3
        WorkbookView2.Height = WorkbookView1.Height * 0.4
        ' Puts the popup below the row when there is more room below than above; otherwise its
        ' bottom edge meets the row's top.
        If WorkbookView1.Height - TopLoc > TopLoc Then
            WorkbookView2.Top = TopLoc
        Else
            WorkbookView2.Top = TopLoc2 - WorkbookView2.Height
        End If
        WorkbookView2.Left = 10
        WorkbookView2.Width = WorkbookView1.Width - 10 - 20

        ' Covers rows 1 to count+3, in one-based terms: the two hidden rows, the header and the
        ' rows kept. For example, columns 4 to 7 and count 3 give E1:H6.
        WorkbookView2.DisplayReference = GetSpreadsheetLetters(FirstColumnIn2) & 1.ToString & ":" & GetSpreadsheetLetters(LastColumnIn2) & (SubRecordRowCount + 3.ToString)
        WorkbookView2.ActiveWorksheetWindowInfo.DisplayHeadings = False
        WorkbookView2.ActiveWorksheetWindowInfo.DisplayOutline = False
        WorkbookView2.ActiveWorksheetWindowInfo.DisplayZeros = False
        ' Flag and name rows are hidden; the header row 2 stays visible for sorting.
        WorkbookView2.ActiveWorksheet.Range("A1").EntireRow.Hidden = True
        WorkbookView2.ActiveWorksheet.Range("A2").EntireRow.Hidden = True
        WorkbookView2.ActiveWorksheetWindowInfo.ScrollRow = 2
        WorkbookView2.ActiveWorksheetWindowInfo.SplitRows = 0
        WorkbookView2.ActiveWorksheet.Range("A3").EntireRow.Select()
        WorkbookView2.ActiveWorksheetWindowInfo.FreezePanes = False      'Ceci doit être la dernière instruction pour le tableau
        WorkbookView2.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = False
        ' Locked and protected like the main sheet, so double-click and keys only select and sort.
        SecondWorkbook.Worksheets(0).Range(0, 0, SecondWorkbook.Worksheets(0).UsedRange.RowCount - 1, SecondWorkbook.Worksheets(0).UsedRange.ColumnCount - 1).Locked = True
        SecondWorkbook.Worksheets(0).Protect("")
        WorkbookView2.Visible = True

        ' Search works only on the main view, so it is disabled while the popup is shown.
        TxbSearch.Enabled = False
        WorkbookView2.Focus()

        WorkbookView2.ActiveWorksheet.Range(0, 0, 3, LastColumn).EntireRow.Select()
        WorkbookView2.ActiveWorksheetWindowInfo.SetSelection(WorkbookView2.ActiveWorksheet.Range(3, 0, 3, 0).EntireRow, WorkbookView2.ActiveWorksheet.Cells(3, 0), SpreadsheetGear.SelectionType.Normal)
        WorkbookView1.HollowSelection = False
        ' A non-zero result tells ExpandOrReturn to move focus here instead of returning data.
        Return SubRecordRowCount
    End Function

    ''' <summary>
    ''' Any return to the main view dismisses the sub-record popup.
    ''' </summary>
    Private Sub WorkbookView1_GotFocus(sender As Object, e As EventArgs) Handles WorkbookView1.GotFocus
        WorkbookView2.Visible = False
        TxbSearch.Enabled = True
    End Sub

    ''' <summary>
    ''' Widens a data-row selection to the whole row while keeping the clicked cell active. Header
    ''' cells stay single so a double-click knows which column to sort.
    ''' </summary>
    Private Sub WorkbookView1_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged
        If FormIsLoaded = True Then
            ' Skips the nested event raised by the selection change below.
            If RunningRange = False Then
                RunningRange = True
                If WorkbookView1.ActiveCell.Row > 2 Then
                    WorkbookView1.ActiveWorksheetWindowInfo.SetSelection(WorkbookView1.ActiveWorksheet.Range(WorkbookView1.ActiveCell.Row, 0, WorkbookView1.ActiveCell.Row, 0).EntireRow, WorkbookView1.ActiveCell, SpreadsheetGear.SelectionType.Normal)
                    WorkbookView1.HollowSelection = False

                Else
                    WorkbookView1.ActiveWorksheet.Range(WorkbookView1.ActiveCell.Row, WorkbookView1.ActiveCell.Column, WorkbookView1.ActiveCell.Row, WorkbookView1.ActiveCell.Column).Select()

                End If
                RunningRange = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Suppresses the library's locked-cell error dialog by matching its message text.
    ''' </summary>
    Private Sub WorkbookView1_ShowError(sender As Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles WorkbookView1.ShowError
        'None access to locked cell
        If Not e.Handled Then
            If InStr(e.Message, "Locked cells cannot be modified") <> 0 Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides every row from 2 to LastRow whose key column is empty, which hides sub-record rows in
    ''' the main view. AutoFit runs first because it can change row heights.
    ''' </summary>
    Private Sub HideBlankRows()
        'Suppression ds lignes blanches
        WorkbookView1.ActiveWorksheet.Range(2, FirstColumn, LastRow, LastColumn).EntireRow.AutoFit()
        For i As Integer = 2 To LastRow
            ' Reads through the raw value view; an empty cell gives Nothing.
            If IsNothing(ImageValues.Item(i, FirstColumn)) Then
                WorkbookView1.ActiveWorksheet.Range(i, 0).EntireRow.Hidden = True
            Else
                WorkbookView1.ActiveWorksheet.Range(i, 0).EntireRow.Hidden = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sorts on the header row the same way as the main view, otherwise returns the main and
    ''' sub-record rows together.
    ''' </summary>
    Private Sub WorkbookView2_DoubleClick(sender As Object, e As EventArgs) Handles WorkbookView2.DoubleClick
        'Double-click detected
        If WorkbookView2.ActiveCell.Row = 2 Then
            Dim sString As String
            Dim SortOrder As SpreadsheetGear.SortOrder
            'Expanding and sorting the data
            'Get the text in the column
            sString = WorkbookView2.ActiveCell.Text
            If InStr(sString, ">>") > 0 Then
                SortOrder = SpreadsheetGear.SortOrder.Descending
            Else
                SortOrder = SpreadsheetGear.SortOrder.Ascending
            End If
            sString = sString.Replace(">>", "").Trim
            sString = sString.Replace("<<", "").Trim

            WorkbookView2.ActiveWorksheet.Unprotect("")
            Dim SK As New SpreadsheetGear.SortKey(WorkbookView2.ActiveCell.Column(), SortOrder, SpreadsheetGear.SortDataOption.TextAsNumbers)
            Dim SKA(0) As SpreadsheetGear.SortKey
            SKA(0) = SK
            ' The sort ends at the last row of DisplayReference, so only the shown sub-rows move.
            WorkbookView2.ActiveWorksheet.Range(3, 0, WorkbookView2.ActiveWorksheet.Range(WorkbookView2.DisplayReference).RowCount - 1, 0).EntireRow.Sort(SpreadsheetGear.SortOrientation.Rows, False, SKA)
            'Deleting the arrow in all cells
            For i As Integer = 0 To LastColumnIn2
                Dim sText As String = WorkbookView2.ActiveWorksheet.Cells(2, i).Text
                sText = sText.Replace(">>", "").Trim
                sText = sText.Replace("<<", "").Trim
                WorkbookView2.ActiveWorksheet.Cells(2, i).Value = sText
            Next
            'Adding a filter arrow in the cell
            If SortOrder = SpreadsheetGear.SortOrder.Ascending Then
                WorkbookView2.ActiveCell.Value = sString & " >>"
            Else
                WorkbookView2.ActiveCell.Value = sString & " <<"
            End If
            WorkbookView2.ActiveWorksheet.Protect("")
            WorkbookView2.ActiveWorksheet.Range(3, 0, 3, LastColumnIn2).Select()
        Else
            'Returns the data
            ReturnData()
        End If
    End Sub

    ''' <summary>
    ''' Escape closes without data, Enter acts like a double-click, and F3 repeats the search from
    ''' the current cell.
    ''' </summary>
    Private Sub WorkbookView1_KeyDown(sender As Object, e As KeyEventArgs) Handles WorkbookView1.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                ExitForm()
                e.Handled = True
            Case Keys.Enter
                ExpandOrReturn()
                e.Handled = True
            Case Keys.F3
                TxbSearch_TextChanged(sender, e)
        End Select
    End Sub

    ''' <summary>
    ''' Closing runs FormClosed, which saves the window size.
    ''' </summary>
    Private Sub ExitForm()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter returns both rows; Escape only hides the popup and hands control back to the main
    ''' view.
    ''' </summary>
    Private Sub WorkbookView2_KeyDown(sender As Object, e As KeyEventArgs) Handles WorkbookView2.KeyDown
        'ESC or ENTER key was pressed
        Select Case e.KeyCode
            Case Keys.Enter
                ReturnData()
                e.Handled = True
            Case Keys.Escape
                WorkbookView2.Visible = False
                TxbSearch.Enabled = True
                WorkbookView1.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Same whole-row rule as the main view, sharing the RunningRange guard.
    ''' </summary>
    Private Sub WorkbookView2_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WorkbookView2.RangeSelectionChanged
        If FormIsLoaded = True Then
            If RunningRange = False Then
                RunningRange = True
                If WorkbookView2.ActiveCell.Row > 2 Then
                    WorkbookView2.ActiveWorksheetWindowInfo.SetSelection(WorkbookView2.ActiveWorksheet.Range(WorkbookView2.ActiveCell.Row, 0, WorkbookView2.ActiveCell.Row, 0).EntireRow, WorkbookView2.ActiveCell, SpreadsheetGear.SelectionType.Normal)
                    WorkbookView2.HollowSelection = False
                Else
                    WorkbookView2.ActiveWorksheet.Range(WorkbookView2.ActiveCell.Row, WorkbookView2.ActiveCell.Column, WorkbookView2.ActiveCell.Row, WorkbookView2.ActiveCell.Column).Select()
                End If
                RunningRange = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the popup's margins and 40% height in step with the main view; its vertical position
    ''' is set only when it opens.
    ''' </summary>
    Private Sub CustomersList_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        WorkbookView2.Left = 10
        WorkbookView2.Width = WorkbookView1.Width - 10 - 20
        WorkbookView2.Height = WorkbookView1.Height * 0.4
    End Sub

    Private Sub WorkbookView2_ShowError(sender As Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles WorkbookView2.ShowError
        'None access to locked cell
        If Not e.Handled Then
            If InStr(e.Message, "Locked cells cannot be modified") <> 0 Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the current row of the main view, plus the popup row when it is visible.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ReturnData()
    End Sub

    ''' <summary>
    ''' Closes without setting ReturnedData.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ExitForm()
    End Sub

    ''' <summary>
    ''' Selecting all text on focus or click lets typing replace the previous search.
    ''' </summary>
    Private Sub TxbSearch_GotFocus(sender As Object, e As EventArgs) Handles TxbSearch.GotFocus
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub

    ''' <summary>
    ''' F3 searches again from the current match.
    ''' </summary>
    Private Sub TxbSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles TxbSearch.KeyDown
        Select Case e.KeyCode
            Case Keys.F3
                TxbSearch_TextChanged(sender, e)
        End Select
    End Sub

    Private Sub TxbSearch_MouseClick(sender As Object, e As MouseEventArgs) Handles TxbSearch.MouseClick
        TxbSearch.Select(0, TxbSearch.TextLength())
    End Sub

    ''' <summary>
    ''' Each text change searches forward from the active cell. When nothing is found after an
    ''' earlier match, it resets NextResearch and tries once more; the retry cannot repeat because
    ''' NextResearch is then 0.
    ''' </summary>
    Private Sub TxbSearch_TextChanged(sender As Object, e As EventArgs) Handles TxbSearch.TextChanged
        Dim Row As Integer = ReturnRow(TxbSearch.Text)
        Dim Search As String = TxbSearch.Text
        If Row <> -1 Then
            NextResearch = Row
        Else
            If NextResearch <> 0 Then
                NextResearch = 0
                TxbSearch_TextChanged(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the text as a case-insensitive partial match in rows 3 to LastRow, searching by rows
    ''' after the active cell, and selects the match. It returns the match row, 0 for empty text, or
    ''' -1 when nothing matches.
    ''' </summary>
    Public Function ReturnRow(TxtSearch As String) As Integer
        'Routine de recherche de plage
        Select Case TxtSearch
            Case ""
                Return 0
            Case Else
                Dim MyFind As SpreadsheetGear.IRange = Nothing
                ' Column 0 holds row indices, so when it is hidden the search starts at column 1.
                If WorkbookView1.ActiveWorksheet.Range(0, 0, 0, 0).EntireColumn.Hidden = False Then
                    MyFind = WorkbookView1.ActiveWorksheet.Range(3, 0, LastRow, LastColumn).Find(TxtSearch, WorkbookView1.ActiveCell, SpreadsheetGear.FindLookIn.Values, SpreadsheetGear.LookAt.Part, SpreadsheetGear.SearchOrder.ByRows, SpreadsheetGear.SearchDirection.Next, False)
                Else
                    ' Moves the active cell off column 0 so the Find start cell lies inside the
                    ' searched range.
                    If WorkbookView1.ActiveCell.Column = 0 Then
                        WorkbookView1.ActiveWorksheet.Cells(WorkbookView1.ActiveCell.Row, 1).Select()
                    End If
                    MyFind = WorkbookView1.ActiveWorksheet.Range(3, 1, LastRow, LastColumn).Find(TxtSearch, WorkbookView1.ActiveCell, SpreadsheetGear.FindLookIn.Values, SpreadsheetGear.LookAt.Part, SpreadsheetGear.SearchOrder.ByRows, SpreadsheetGear.SearchDirection.Next, False)
                End If
                If Not IsNothing(MyFind) Then
                    MyFind.Select()
                    ' A match above the previous one means the search passed the last row and
                    ' wrapped, which is signalled with a sound.
                    If NextResearch > WorkbookView1.RangeSelection.Row Then
                        My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Asterisk)
                    End If
                    Return WorkbookView1.RangeSelection.Row
                Else
                    ' No match; the sound and -1 let the caller reset its position.
                    My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Asterisk)
                    Return -1
                End If
        End Select
    End Function

    ''' <summary>
    ''' Shows the help label to the left of the info button, 3 pixels clear of it, and one label
    ''' height plus 3 pixels lower.
    ''' </summary>
    Private Sub btnInfo1_MouseHover(sender As Object, e As EventArgs) Handles btnInfo1.MouseHover
        Dim LblPoint As New Point
        LblPoint.X = btnInfo1.Location.X - lblText1.Width - 3
        LblPoint.Y = btnInfo1.Location.Y + lblText1.Height + 3
        lblText1.Location = LblPoint
        lblText1.Visible = True
    End Sub

    Private Sub btnInfo1_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo1.MouseLeave
        lblText1.Visible = False
    End Sub
End Class
