' Dialog that lists a grid's hidden columns or hidden sets of fields so the user can tick some and
' insert them into the grid. The constructor picks the source lists from the grid by insert type,
' and Load fills a four-column ListView from them. Ticks are recorded in click order, and OK
' converts them into the ids passed to the grid's ColumnsInsert. For sets of fields, OK first
' expands each ticked set into its member columns. Column-header clicks sort and re-stripe the
' list, and typing in the search box rebuilds it filtered and jumps to a match, with F3 moving to
' the next one.
Imports QDAPI
Imports QDAPI.Common
Imports LorsaTro.Common
Imports LorsaTro.Data

Public Class frmInsertColumns

    ''' <summary>
    ''' Only UserFields and SetOfFields are distinct values; every other member equals UserFields,
    ''' so a test such as type = InsertType.UserFields is true for them and they take the
    ''' single-field path in both the constructor and btnOK_Click.
    ''' </summary>
    Public Enum InsertType
        UserFields
        SetOfFields
        ' The names the estimate windows (part 037) use: each inserts columns of single fields.
        Column = UserFields
        Columns = UserFields
        DefaultColumns = UserFields
        ListOfKnownNames = UserFields
        WithBreakdown = UserFields
    End Enum

    Private Enum Status
        BoQFromGlossary
        BoQToGlossary
        MinutesToGlossary
        MinutesFromGlossary
    End Enum

    ''' <summary>
    ''' Keys are the names shown in the first list column and searched; values are what btnOK_Click
    ''' works with, column ids for single fields or set identifiers compared with
    ''' ColumnDefiner.SetOfFields.
    ''' </summary>
    Public ListByName As SortedList(Of String, String)          ' Contient Les colonnes invisibles
    Private ListAll As SortedList(Of String, String)            ' Contient toutes les colonnes 

    ''' <summary>
    ''' Chooses both the source lists read in the constructor and the branch taken in btnOK_Click.
    ''' </summary>
    Private type As InsertType

    ''' <summary>
    ''' Keys of the ticked rows in the order they were ticked, with no duplicates; this order
    ''' becomes the insertion order.
    ''' </summary>
    Private OrderedSelectedList As New List(Of String)

    Private _grid As IEditColumns
    ''' <summary>
    ''' Index of the last header clicked; Load sorts on it, so the first display is ascending on
    ''' column 0.
    ''' </summary>
    Private SortColumn As Integer = 0


    Friend Settings As QDVSettingsMain

#Region "Routines communes avec frmEditGrid et frmEditCellFormat"

    ''' <summary>
    ''' Row index where the next ReturnRow scan starts; F3 advances it past the current match and a
    ''' failed scan resets it to 0.
    ''' </summary>
    Private NextResearch As Integer = 0
    ''' <summary>
    ''' Optional; only consulted in Load to decide whether the extra admin panel is shown.
    ''' </summary>
    Private estimate As Estimate

    ' Constructeur
    Public Sub New(grid As IEditColumns, InsertType As InsertType, Optional estimate As Estimate = Nothing)

        ' Cet appel est requis par le concepteur.
        Me.estimate = estimate
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        _grid = grid
        type = InsertType
        ' Stays disabled until lstColumns_ItemCheck records at least one ticked row.
        btnOK.Enabled = False

        Settings = CType(QDAPI.Common.SingleAPI().QDVModuleSettings, QDVSettingsMain)

        ' A stored size of -1 means none has been saved by FormClosed yet, so the designer size is
        ' kept.
        Me.Width = If(Settings.InsertColumnsWidth <> -1, Settings.InsertColumnsWidth, Width)
        Me.Height = If(Settings.InsertColumnsHeight <> -1, Settings.InsertColumnsHeight, Height)
        ' Runs after the restored size is applied, so a size saved on a larger screen is pulled
        ' back inside the current one.
        Bounds = CommonUtility.ConstrainToScreen(Bounds)

        ' Every InsertType except SetOfFields lands here, because the other members share
        ' UserFields' value.
        If type = InsertType.UserFields Then
            ListAll = _grid.GetAllColumns
            ListByName = _grid.GetInvisibleColumns
        Else
            ListAll = _grid.GetAllSetOfFields
            ListByName = _grid.GetInvisibleSetOfFields
        End If

        ' The warning does not stop construction; the dialog can still be shown with an empty
        ' list.
        If ListByName.Count = 0 Then
            If type = InsertType.UserFields Then
                MsgBox(My.Resources.AllPossibleFieldsAreInserted, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            Else
                MsgBox(My.Resources.AllPossibleSetOfFieldsAreInserted, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            End If
        End If
    End Sub

    Private Sub frmInsertColumns_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Read back by the constructor the next time the dialog opens.
        Settings.InsertColumnsWidth = Width
        Settings.InsertColumnsHeight = Height
    End Sub

    Private Sub frmInsertColumns_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim L As ListViewItem
            Dim S As String                       ' Nom du champ ou laisse colonne
            Dim Temp As String                    ' Nom de la formule avec préfixe de code
            Dim Prefixe As String
            Dim PosSlash As Integer

            ' Insertion de chaque ligne
            ListView1.Items.Clear()
            ' Each row shows the full key, the text after the first slash, the text before it, and
            ' the value.
            For I = 0 To ListByName.Count - 1
                L = ListView1.Items.Add(ListByName.Keys(I))
                S = ListByName.Keys(I)

                ' For a key "AB/Cost", PosSlash is 2, so Temp is "Cost" and Prefixe is "AB"; with
                ' no slash PosSlash is -1, so Temp is the whole key and Prefixe is empty.
                PosSlash = S.IndexOf("/")
                Temp = Mid(S, PosSlash + 2, S.Length)
                L.SubItems.Add(Temp.Trim)

                ' A slash at index 0 also gives an empty prefix, because the test is PosSlash > 0.
                Prefixe = If(PosSlash > 0, Mid(S, 1, PosSlash), "")
                L.SubItems.Add(Prefixe.Trim)

                L.SubItems.Add(ListByName.Values(I))
            Next

            ' Positionnement du curseur sur la première ligne
            Timer1.Start()

            '        Avant d'insèrer les colonnes on trie par ordre de colonne
            m_SortingColumn = Nothing
            ' With m_SortingColumn cleared, ColumnClick treats this as a fresh column: it sorts
            ' ascending and strips no earlier arrow.
            ColumnClick(ListView1, SortColumn)

            ' Si administrateur et chiffrage en lecture seule, on propose la possibilité de créer le champ en catalogue
            If estimate IsNot Nothing AndAlso (estimate.UserProfile.Admin And Not estimate.EditEnabled) Then
                ' Shrinks the list by 30 pixels to make room for the extra label, info button and
                ' panel shown below it.
                ListView1.Height = ListView1.Height - 30
                Label2.Visible = True
                BtnInfo2.Visible = True
                Panel2.Visible = True
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Try
            Dim List As New List(Of String)
            Dim Success As Boolean

            ' Turns ticked display names into ids in tick order; each name came from ListByName,
            ' so the lookup finds it.
            For Each s As String In OrderedSelectedList
                List.Add(ListByName(s))
            Next

            If type = InsertType.SetOfFields Then

                ' Construction de la liste des contrôles en cours d'insertion
                Dim ColumnArray As ColumnDefiner() = QDAPI.Common.DefaultColumnsSettings
                Dim listColumnDefiner As Generic.Dictionary(Of String, ColumnDefiner) =
                  _grid.GetColumnDefinitionMap
                Dim columnIdToInsert As New Generic.SortedList(Of Double, String)
                ' Shared by every selected set and never reset, so the integer keys keep rising
                ' across sets while each set's 1000-wide block keeps the sets apart.
                Dim incPos As Integer = 1
                For Each ColumnDef As ColumnDefiner In listColumnDefiner.Values
                    If List.Contains(ColumnDef.SetOfFields) Then
                        ' Each selected set of fields gets its own block of 1000 keys, in the
                        ' order it was ticked. The SortedList then yields the columns grouped by
                        ' set. Example: the second set ticked (index 1) with a default field at
                        ' position 3 gets key 1002.5.
                        Dim pos As Integer = List.IndexOf(ColumnDef.SetOfFields) * 1000
                        ' Columns from the pricing-type, user and minutes-view tables are placed
                        ' one after another by incPos; columns from other tables are placed only
                        ' at fixed default positions.
                        Select Case ColumnDef.FromWhichTable
                            Case FromWhichTableEnum.TablePyType, FromWhichTableEnum.TablePyUser, FromWhichTableEnum.ViewBoQMinutes
                                Select Case ColumnDef.HardColumnName
                                    ' These hard column names have empty cases and are never
                                    ' inserted.
                                    Case "TimePerBasicUnit"
                                    Case "CurrencyWF"
                                    Case "CurrencyRateWF"
                                    Case "CurrencyRatePL"
                                    Case "CostOnly"
                                    Case "NoEscalation"
                                    Case "FixedRateOrFactor"
                                    Case "TotalCostPerUnit", "TotalCostPerUnitEstCur"
                                        ' Per-unit total cost columns are inserted only when
                                        ' allowed and when their formula contains "=SumPD".
                                        If ColumnDef.Allowed = 1 AndAlso ColumnDef.Formula.Contains("=SumPD") Then ' TotalCostPerUnit
                                            columnIdToInsert.Add(pos + incPos, ColumnDef.ColumnId)
                                            incPos += 1
                                        End If
                                    Case Else
                                        ' Insérer le champ s'il est permis
                                        If ColumnDef.Allowed = 1 AndAlso ColumnDef.HardColumnName <> "TotalCostPerUnit" Then
                                            columnIdToInsert.Add(pos + incPos, ColumnDef.ColumnId)
                                            incPos += 1
                                        End If
                                End Select
                            Case Else
                                ' Insertion des champs standards nécessaires au Set of fields
                                For Each DefaultColumn In ColumnArray
                                    ' A column from another table is inserted only if it matches a
                                    ' default column on table and hard name and that default has a
                                    ' position above zero.
                                    If ColumnDef.FromWhichTable = DefaultColumn.FromWhichTable AndAlso
                                       ColumnDef.HardColumnName = DefaultColumn.HardColumnName AndAlso
                                       DefaultColumn.PositionOfField > 0 Then
                                        ' The -0.5 keeps default keys off the integer incPos keys.
                                        ' In set block 0, a default at position 3 gets key 2.5 and
                                        ' sorts between the second (2) and third (3) incPos
                                        ' columns. SortedList.Add throws on a duplicate key, which
                                        ' ends in the Catch below.
                                        columnIdToInsert.Add(pos + DefaultColumn.PositionOfField - 0.5, ColumnDef.ColumnId)
                                    End If
                                Next
                        End Select
                    End If
                Next

                If columnIdToInsert.Count > 0 Then
                    ' Values come out in ascending key order, so the grid receives the columns
                    ' grouped by set in tick order.
                    _grid.ColumnsInsert(columnIdToInsert.Values.ToArray)
                End If
            Else
                ' The ids go straight to the grid in the order the rows were ticked.
                If List.Count > 0 Then _grid.ColumnsInsert(List.ToArray)
            End If
            ' The dialog closes whether or not anything was inserted.
            Close()

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub lstColumns_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView1.ItemCheck
        ' Keys are taken from the row text, which matches the keys used in btnOK_Click.
        Dim s As String = ListView1.Items(e.Index).Text

        ' NewValue is the state about to be applied; the item's Checked property still holds the
        ' old one when this runs.
        If e.NewValue = CheckState.Checked Then
            ' The Contains check keeps a key from being added twice, for example when a row
            ' rebuilt by a search is ticked again.
            If Not OrderedSelectedList.Contains(s) Then
                OrderedSelectedList.Add(s)
            End If
        Else
            If OrderedSelectedList.Contains(s) Then
                ' Il est plus coché
                OrderedSelectedList.Remove(s)
            End If
        End If

        btnOK.Enabled = OrderedSelectedList.Count > 0
    End Sub

#End Region

#Region "Routines de tri"

    Private m_SortingColumn As ColumnHeader

    ' Evènement de clic sur colonne
    Private Sub ListView1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListView1.ColumnClick

        ' Remembered so that Load sorts on the same column.
        SortColumn = e.Column
        ColumnClick(ListView1, SortColumn)

    End Sub

    ''' <summary>
    ''' Headers carry the sort direction as a two-character prefix, "&gt;&gt;" for ascending and
    ''' "&lt;&lt;" for descending. A second click on the same column flips the direction; a new
    ''' column starts ascending.
    ''' </summary>
    Private Sub ColumnClick(ByRef Lv As ListView, column As Integer)

        ' Ajout des flèches de sens de tri
        Dim new_sorting_column As ColumnHeader = Lv.Columns(column)

        ' Déterminer le sens du trie
        Dim sort_order As SortOrder
        ' Column 0 showing ">>Name": a click on it again gives Descending and the header becomes
        ' "<<Name"; a later click on column 1 gives Ascending, strips column 0 back to "Name" and
        ' marks column 1 with ">>".
        If m_SortingColumn Is Nothing Then

            ' Nouvelle colonne, trie ascendant
            sort_order = SortOrder.Ascending
        Else

            ' Voir si c'est la même colonne
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Même colonne, sens inverse
                If m_SortingColumn.Text.StartsWith(">>") Then
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' Nouvelle colonne, tri ascendant
                sort_order = SortOrder.Ascending
            End If

            ' Enlever toute flèche de classement préexistante
            m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)

        End If

        ' Classer les données
        m_SortingColumn = new_sorting_column

        ' Ajouter un flèche à la colonne
        If (sort_order = SortOrder.Ascending And Not m_SortingColumn.Text.StartsWith(">")) Then
            ' The old header must already have lost its prefix, or the prefix would double on the
            ' next toggle.
            m_SortingColumn.Text = ">>" & m_SortingColumn.Text
        ElseIf (sort_order = SortOrder.Descending And Not m_SortingColumn.Text.StartsWith("<")) Then
            m_SortingColumn.Text = "<<" & m_SortingColumn.Text
        End If

        ' Créer une instance du comparateur

        ' Trier
        Dim Comparing As New ListViewComparer(column, sort_order)
        ' Assigning the sorter and then calling Sort reorders the rows by the chosen column.
        Lv.ListViewItemSorter = Comparing

        ' Rem Trier
        Lv.Sort()

        ' Mettre des couleurs
        Dim Change As Boolean
        ' Sorting moves the rows, so the stripes are repainted; row 0 gets the window colour and
        ' every odd row AliceBlue.
        For I = 0 To Lv.Items.Count - 1
            If Change Then
                Lv.Items(I).BackColor = Color.AliceBlue
            Else
                Lv.Items(I).BackColor = SystemColors.Window
            End If
            Change = Not Change
        Next
    End Sub

    ''' <summary>
    ''' Runs after Load so the selection is made once the form is shown; if the list is empty the
    ''' timer keeps ticking and selects the first row once one exists.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        If ListView1.Items.Count > 0 Then
            ' Curseur sur la première cellule
            ListView1.Items(0).Selected = True
            ListView1.Items(0).Focused = True
            ListView1.Focus()
            Timer1.Stop()
        End If

    End Sub

#End Region

#Region "  ***Optimisation de la recherche***   "

    ' Sélectionne tout le texte dans la zone de recherche
    Private Sub TxbSearch_GotFocus(sender As Object, e As EventArgs) Handles TxbSearch.GotFocus
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub

    ' Touche F3 pour recherche d'occurence suivante
    Private Sub TxbSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles TxbSearch.KeyDown, ListView1.KeyDown, btnInfo1.KeyDown
        ' F3 works from the search box, the list and the info button alike; moving NextResearch
        ' past the current match makes the rerun find the next one.
        Select Case e.KeyCode
            Case Keys.F3
                NextResearch += 1
                TxbSearch_TextChanged(sender, e)
                ' Keeps the found row highlighted while focus is outside the list.
                ListView1.HideSelection = False
        End Select
    End Sub

    Private Sub TxbSearch_MouseClick(sender As Object, e As MouseEventArgs) Handles TxbSearch.MouseClick
        TxbSearch.Select(0, TxbSearch.TextLength)
    End Sub

    'Lancement de la recherche dans le listview à la saisie de la première lettre
    Private Sub TxbSearch_TextChanged(sender As Object, e As EventArgs) Handles TxbSearch.TextChanged
        ' Rebuilds the list with only the rows whose key or value contains the search text, before
        ' the match is sought.
        Me.WantedElement()

        ' The rebuilt list can be shorter than before, so a start index past its end wraps to 0.
        If NextResearch >= ListView1.Items.Count Then NextResearch = 0
        Dim N As Integer = ReturnRow(ListView1, TxbSearch.Text)
        If N <> -1 Then
            ListView1.Items(N).Selected = True
            ListView1.Items(N).Focused = True
            ListView1.TopItem = ListView1.Items(N)
            NextResearch = N
        Else
            ' Wrap-around: a failed scan from a later row retries once from row 0. The retry
            ' cannot recurse again because NextResearch is then 0.
            If NextResearch <> 0 Then
                NextResearch = 0
                TxbSearch_TextChanged(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans ListView1 from NextResearch, joining each row's subitems with leading spaces and
    ''' matching case-insensitively. It returns the first matching index, or -1 after a beep.
    ''' </summary>
    Public Function ReturnRow(Lview As ListView, TxtSearch As String) As Integer
        Dim I As Integer
        Dim D As Integer
        D = NextResearch
        For I = D To ListView1.Items.Count - 1 Step 1
            Dim ligne As String = ""
            For J = 0 To ListView1.Items(I).SubItems.Count - 1 Step 1
                ligne = ligne & " " & ListView1.Items(I).SubItems(J).Text
            Next
            If ligne.ToUpper.Contains(TxtSearch.ToUpper) Then
                Return I
            End If
        Next
        ' Sounds on every failed scan, including one that the wrap-around in TxbSearch_TextChanged
        ' then retries.
        My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        Return -1
    End Function

    'Affichage des messages "Info" de la zone de recherche
    Private Sub btnInfo1_MouseHover(sender As Object, e As EventArgs) Handles btnInfo1.MouseHover
        Dim PntLoc As Point
        ' Places the info label to the left of the button with a 3-pixel gap and 16 pixels below
        ' its top edge.
        PntLoc.X = btnInfo1.Location.X - lblText1.Width - 3
        PntLoc.Y = btnInfo1.Location.Y + 16
        lblText1.Location = PntLoc
        lblText1.Visible = True
    End Sub

    Private Sub btnInfo1_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo1.MouseLeave
        lblText1.Visible = False
    End Sub

    Private Sub btnInfo1_Click(sender As Object, e As EventArgs) Handles btnInfo1.Click
        NextResearch = 0 ' Remet à zéro l'appel de la recherche
        Me.WantedElement()
    End Sub

    'Code remplacé par la routine Private Sub TxbSearch_TextChanged(sender As Object, e As EventArgs) Handles TxbSearch.TextChanged
    Private Sub remplissage()
        ' Paints alternating stripes, then turns rows matching the search text LightSteelBlue and
        ' beeps when none match; it changes colours only, not which rows are listed.
        Dim findOneCell As Boolean
        'Coloration des lignes du Listview
        Me.ListView1.HideSelection = True
        Dim Change As Boolean
        For I = 0 To ListView1.Items.Count - 1
            If Change Then
                ListView1.Items(I).BackColor = Color.AliceBlue
            Else
                ListView1.Items(I).BackColor = SystemColors.Window
            End If
            Change = Not Change
        Next
        'Colore en bleu les cellules qui répondent au critère de recherche du TextBox
        For I = 0 To ListView1.Items.Count - 1
            Dim ligne As String = ""
            For J = 0 To ListView1.Items(I).SubItems.Count - 1
                ligne = ligne & " " & ListView1.Items(I).SubItems(J).Text
            Next
            If ligne.ToUpper.Contains(TxbSearch.Text.ToUpper) Then
                ListView1.Items(I).BackColor = Color.LightSteelBlue
                findOneCell = True
            End If
        Next
        If findOneCell = False Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from ListByName, keeping entries whose key or value contains the search
    ''' text, case-insensitively; empty text keeps every entry.
    ''' </summary>
    Private Sub WantedElement()
        Dim findOneCell As Boolean

        ' Rebuilt rows start unticked, but OrderedSelectedList keeps earlier ticks, so they are
        ' still inserted on OK.
        ListView1.Items.Clear()

        For I = 0 To ListByName.Count - 1
            If ListByName.Keys(I).ToUpper.Contains(TxbSearch.Text.ToUpper) _
            Or ListByName.Values(I).ToUpper.Contains(TxbSearch.Text.ToUpper) Then
                Dim ItmLV As ListViewItem
                Dim S As String                             ' Nom du champ ou laisse colonne
                Dim Temp As String                          ' Nom de la formule avec préfixe de code
                Dim Prefixe As String
                Dim PosSlash As Integer

                ItmLV = ListView1.Items.Add(ListByName.Keys(I))
                S = ListByName.Keys(I)

                PosSlash = S.IndexOf("/")
                Temp = Mid(S, PosSlash + 2, S.Length)
                ItmLV.SubItems.Add(Temp.Trim)

                Prefixe = If(PosSlash > 0, Mid(S, 1, PosSlash), "")
                ItmLV.SubItems.Add(Prefixe.Trim)

                ' Builds the rows the same way as Load, so both must change together if the column
                ' layout changes.
                ItmLV.SubItems.Add(ListByName.Values(I))
                findOneCell = True
            End If
        Next

        'Remplissage de la couleur du ListView en bleu des lignes limites
        Dim Change As Boolean
        ' Repaints the stripes on the rebuilt rows, starting with the window colour at row 0.
        For I = 0 To ListView1.Items.Count - 1
            If Change Then
                ListView1.Items(I).BackColor = Color.AliceBlue
            Else
                ListView1.Items(I).BackColor = SystemColors.Window
            End If
            Change = Not Change
        Next

        ' A beep here means the filter left the list empty.
        If findOneCell = False Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
        End If
    End Sub

#End Region

#Region "La boite s'adapte à la résolution de l'écran"

    Private Sub frmInsertColumns_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        AdjustResize()
    End Sub

    Private Sub AdjustColumn(lw As ListView, LgCol() As Integer)
        Dim Siz As Point

        Siz = CType(lw.Size, Point)
        For i As Integer = 0 To lw.Columns.Count - 1
            ' Each column gets a percentage of the list's width: at 500 pixels the four columns
            ' become 155, 125, 90 and 120. The array needs one entry per list column.
            lw.Columns(i).Width = CInt(LgCol(i) / 100.0 * Siz.X)
        Next
    End Sub

    Private Sub AdjustResize()
        ' The percentages add up to 98 and follow the order of the four columns filled in Load.
        AdjustColumn(ListView1, New Integer() {31, 25, 18, 24})
    End Sub
#End Region

    Private Sub frmInsertColumns_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' Opens the "Adding_columns" help topic for this dialog.
        clHelp.GetHelp(Me, "Adding_columns", "")
        ' Marks the request handled so it is not passed on to parent controls.
        hlpevent.Handled = True

    End Sub
End Class
