' Shows the sample files for the module the form was built for and, when the user opens one,
' copies it to a temporary file for the caller to use. The constructor stores the module, then
' Load picks the sample folder, builds three columns and lists each category through AddFiles.
' Each row keeps its category text, file name and full path, and that path sits in a zero-width
' column. Open or double-click copies the selected file, sets TempFileName and DatabaseType, and
' closes with OK, while Cancel closes with Cancel. Clicking a header sorts rows through
' ListViewComparer and marks that header with a two-character prefix.
Imports System.ComponentModel
Imports System.IO

Public Class frmSamples
    ''' <summary>
    ''' Root folder that AddFiles adds category subfolders to. It is set in Load before any AddFiles
    ''' call.
    ''' </summary>
    Private SampleDirectory As String = ""

    ' The column user clicked the last time.
    Private SortingColumn As ColumnHeader = Nothing
    ''' <summary>
    ''' Set by the constructor before InitializeComponent. It decides which categories Load lists.
    ''' </summary>
    Private QDVModule As QDAPI.CommonFunctions.EQDVModule
    ''' <summary>
    ''' Full path of the copy made by CreateTemporaryFile. It is empty until a copy succeeds.
    ''' </summary>
    Private _TempFileName As String = ""
    Private _DatabaseType As String
    ' Return a temporary file 
    Public ReadOnly Property TempFileName As String
        Get
            Return _TempFileName
        End Get
    End Property
    ''' <summary>
    ''' Set to the row's category text when a file is opened, e.g. "base of sets".
    ''' </summary>
    Public Property DatabaseType As String
        Get
            Return _DatabaseType
        End Get
        Set(value As String)
            _DatabaseType = value
        End Set
    End Property
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Dispose()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        OpenSelectedFile()
    End Sub
    ' Open the selected file 
    Private Sub OpenSelectedFile()
        ' Nothing is selected, so the form stays open without a sound.
        If ListView1.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        Dim selectedItem As ListViewItem
        selectedItem = ListView1.SelectedItems(0)
        If (IsNothing(selectedItem)) Then
            Beep()
            Exit Sub
        End If
        ' Each category maps to a temp-file prefix. Estimate and frame-for-estimate files share
        ' "Estimate_". An unknown category beeps and leaves the form open without setting a
        ' result.
        Select Case selectedItem.Text
            Case "estimate"
                If CreateTemporaryFile(selectedItem.SubItems(2).Text, "Estimate_") Then
                End If
            Case "base of articles"
                If CreateTemporaryFile(selectedItem.SubItems(2).Text, "Articles_") Then
                End If
            Case "base of sets"
                If CreateTemporaryFile(selectedItem.SubItems(2).Text, "Sets_") Then
                End If
            Case "frame for estimates"
                If CreateTemporaryFile(selectedItem.SubItems(2).Text, "Estimate_") Then
                End If
            Case "frame for articles"
                If CreateTemporaryFile(selectedItem.SubItems(2).Text, "Articles_") Then
                End If
            Case "frame for sets"
                If CreateTemporaryFile(selectedItem.SubItems(2).Text, "Sets_") Then
                End If
            Case "management base"
                If CreateTemporaryFile(selectedItem.SubItems(2).Text, "Mgmt_") Then
                End If
            Case Else
                Beep()
                Exit Sub
        End Select
        ' Reached only for a known category. DatabaseType then holds the exact row text.
        DatabaseType = selectedItem.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    ' Createq a new temporary file 
    Private Function CreateTemporaryFile(SourceFile As String, filePrefix As String) As Boolean
        ' Cleared first so a failed or skipped copy leaves no path from an earlier call.
        _TempFileName = ""
        If File.Exists(SourceFile) Then
            Try

                ' The temp name keeps the source's extension, so a ".qdb" sample gives a ".qdb"
                ' copy whose name carries the given prefix.
                Dim TempFile As String = LorsaTro.Common.CommonUtility.GetQdvTempFileName(Path.GetExtension(SourceFile), "QDVTempFilesMain", filePrefix, False)
                ' Overwrite is on, so an existing file at that temp path is replaced.
                File.Copy(SourceFile, TempFile, True)
                _TempFileName = TempFile
                Return True
            Catch ex As Exception
                MsgBox(My.Resources.CannotCopySampleFile, MsgBoxStyle.Exclamation, My.Resources.CannotCopy, Nothing)
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    Private Sub Samples_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Under a debugger, or when run from a QDV_Main bin folder, samples come from a fixed
        ' install folder. Otherwise they come from the Samples folder under the startup path.
        If Debugger.IsAttached OrElse System.Windows.Forms.Application.ExecutablePath Like "*\QDV_Main\bin\*" Then
            SampleDirectory = "C:\Program Files\QDV 7\Samples"
        Else
            SampleDirectory = LorsaTro.Common.CommonUtility.ApplicationStartupPath() + "\Samples"

        End If

        ListView1.View = View.Details
        ListView1.SmallImageList = ImageList1
        ListView1.Columns.Add("Type", 150, HorizontalAlignment.Left)
        ' Width -2 sizes the Name column to fit its contents.
        ListView1.Columns.Add("Name", -2, HorizontalAlignment.Left)
        ' Width 0 hides the full path, but OpenSelectedFile still reads it as sub-item 2.
        ListView1.Columns.Add("Full Path", 0, HorizontalAlignment.Left)

        ' Lorsatro lists estimates, where Demo and Free licences use a separate folder, plus
        ' article and set bases. Converter lists the three frame folders and Configuration lists
        ' the management folder. Any other module lists nothing.
        Select Case QDVModule
            Case QDAPI.CommonFunctions.EQDVModule.Lorsatro
                Select Case LorsaTro.Common.LicenseVersion.WhichVersion()
                    Case LorsaTro.Common.LicenseVersion.QDV7Versions.Demo, LorsaTro.Common.LicenseVersion.QDV7Versions.Free

                        AddFiles("\Free_and_SMB_Estimates", "estimate", 2)

                    Case Else
                        AddFiles("\estimates", "estimate", 2)
                End Select
                AddFiles("\databases_of_articles", "base of articles", 0)
                AddFiles("\databases_of_sets", "base of sets", 1)
            Case QDAPI.CommonFunctions.EQDVModule.Converter
                AddFiles("\estimates_converter", "frame for estimates", 3)
                AddFiles("\articles_converter", "frame for articles", 3)
                AddFiles("\sets_converter", "frame for sets", 3)
            Case QDAPI.CommonFunctions.EQDVModule.Configuration
                AddFiles("\management", "management base", 4)
        End Select
        ListView1.AllowColumnReorder = False

        ListView1.CheckBoxes = False
        ListView1.FullRowSelect = True
        ListView1.GridLines = False
        ListView1.OwnerDraw = False
        ListView1.Sorting = SortOrder.None
    End Sub


    ''' <summary>
    ''' The IconIndex picks both the row icon and the file pattern. A missing folder adds no rows.
    ''' </summary>
    Private Sub AddFiles(Directory As String, ItemType As String, IconIndex As Integer)
        If Not System.IO.Directory.Exists(SampleDirectory + Directory) Then
            Exit Sub

        End If

        Dim dinfo As New DirectoryInfo(SampleDirectory + Directory)
        Dim Files As FileInfo() = Nothing
        Dim file As FileInfo
        ' Index 2 finds .qdv, 0 finds .qdb, 1 finds .grp and 3 finds any .xls* file. Any other
        ' index, such as 4, leaves Files as Nothing.
        Select Case IconIndex
            Case 2
                Files = dinfo.GetFiles("*.qdv")
            Case 0
                Files = dinfo.GetFiles("*.qdb")
            Case 1
                Files = dinfo.GetFiles("*.grp")
            Case 3
                Files = dinfo.GetFiles("*.xls*")

        End Select

        ' Stops here when the icon index matched no pattern.
        If Files Is Nothing Then
            Exit Sub
        End If

        For Each file In Files
            ' The row text is the category that OpenSelectedFile later matches. The name and full
            ' path follow as sub-items 1 and 2.
            Dim lvi As New ListViewItem(ItemType, IconIndex)
            lvi.SubItems.Add(Path.GetFileNameWithoutExtension(file.Name))
            lvi.SubItems.Add(file.FullName)
            ListView1.Items.Add(lvi)
        Next


    End Sub

    ' The ListView's column was clicked. 
    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        ' Get the new sorting column. 
        Dim new_sorting_column As ColumnHeader = ListView1.Columns(e.Column)

        ' Figure out the new sorting order. 
        Dim sort_order As System.Windows.Forms.SortOrder
        ' Only the first click on any header takes this path. After it, SortingColumn always
        ' carries a two-character prefix that Substring(2) strips below.
        If SortingColumn Is Nothing Then
            ' New column. Sort ascending. 
            sort_order = SortOrder.Ascending
        Else
            ' See if this is the same column. 
            If new_sorting_column.Equals(SortingColumn) Then
                ' Same column. Switch the sort order. 
                If SortingColumn.Text.StartsWith("> ") Then
                    ' A header shown as "> Name" is ascending now, so a second click turns it to
                    ' descending. A third click makes it ascending again.
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending. 
                sort_order = SortOrder.Ascending
            End If

            ' Remove the old sort indicator. 
            SortingColumn.Text =
                SortingColumn.Text.Substring(2)
        End If

        ' Display the new sort order. 
        SortingColumn = new_sorting_column
        ' The prefix is added after the old one was removed, so text such as "Name" becomes ">
        ' Name" rather than "> > Name".
        If sort_order = SortOrder.Ascending Then
            SortingColumn.Text = "> " & SortingColumn.Text
        Else
            SortingColumn.Text = "< " & SortingColumn.Text
        End If

        ' Create a comparer. 
        ListView1.ListViewItemSorter = New ListViewComparer(e.Column, sort_order)

        ' Sort. 
        ListView1.Sort()
    End Sub
    ' Double Click the file to open it 
    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        OpenSelectedFile()
    End Sub

    ''' <summary>
    ''' Sorts rows by the text of one column. Descending order swaps the arguments instead of
    ''' negating the result.
    ''' </summary>
    Public Class ListViewComparer
        Implements IComparer

        ''' <summary>
        ''' Index of the sub-item to compare, where 0 is the row text.
        ''' </summary>
        Private m_ColumnNumber As Integer
        Private m_SortOrder As SortOrder

        Public Sub New(ByVal column_number As Integer, ByVal sort_order As SortOrder)
            m_ColumnNumber = column_number
            m_SortOrder = sort_order
        End Sub

        ' Compare the items in the appropriate column 
        ' for objects x and y.
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
            Implements IComparer.Compare
            Dim item_x As ListViewItem = DirectCast(x, ListViewItem)
            Dim item_y As ListViewItem = DirectCast(y, ListViewItem)

            ' Get the sub - item values. 
            Dim string_x As String
            ' A row with fewer sub-items than the column index compares as an empty string, so it
            ' sorts first when ascending.
            If item_x.SubItems.Count <= m_ColumnNumber Then
                string_x = ""
            Else
                string_x = item_x.SubItems(m_ColumnNumber).Text
            End If

            Dim string_y As String
            If item_y.SubItems.Count <= m_ColumnNumber Then
                string_y = ""
            Else
                string_y = item_y.SubItems(m_ColumnNumber).Text
            End If

            ' Compare them. 
            Dim result As Integer
            ' String.Compare uses the current culture and is case-sensitive.
            If m_SortOrder = SortOrder.Ascending Then
                result = String.Compare(string_x, string_y)
            Else
                result = String.Compare(string_y, string_x)
            End If

            Return result

        End Function
    End Class


    ''' <summary>
    ''' QDVModule must be stored here because Load reads it to choose which folders to list.
    ''' </summary>
    Public Sub New(QDVModule As QDAPI.CommonFunctions.EQDVModule)
        Me.QDVModule = QDVModule
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
