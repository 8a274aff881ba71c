' Lets the user pick extended-function files (*.qdvfunction) from the Extended Functions folder
' tree by checking them in a list view. The constructor fixes the folder paths and copies the
' incoming selection into a lower-cased, trimmed lookup list. The Load handler only starts a
' timer, and its first tick builds the columns, fills the list from the top folder and then,
' through the recursive DirSearch, from every subfolder. Each row gets its icon and texts from the
' parent form via FillIconAndInfo. Button3 runs Apply, which rebuilds the public selection from
' the checked rows and sets Changed, so callers read both after the form closes.
Imports System.ComponentModel
Imports System.IO

Public Class frmSelectExtendedFunctions
    Private FunctionFolder As String = ""
    Private InstallationPath As String = ""

    ''' <summary>
    ''' Exposed to the caller; holds the passed list until Apply replaces it with a new list of
    ''' paths relative to the Extended Functions folder.
    ''' </summary>
    Public _ListOfSelectedFeatures As List(Of String) = Nothing
    ''' <summary>
    ''' Lower-cased, trimmed copy used only to match files on disk against the initial selection.
    ''' </summary>
    Private _LocalListOfFeatures As List(Of String) = Nothing
    Public Changed As Boolean = False
    Private _MyParentForm As MainForm = Nothing
    ''' <summary>
    ''' Counts the icons added by FillIconAndInfo.
    ''' </summary>
    Private GlobalImageIndex As Integer = 0

    Public Sub New(PassedList As List(Of String), ByRef MyParentForm As MainForm)
        InitializeComponent()

        'Ici on prépare le répertoire où se trouvent les macros
        If System.Diagnostics.Debugger.IsAttached() = True Then
            If Environment.UserName = "devuser1" Then
                FunctionFolder = "C:\Pro\7.00 sources files\Shared\QDV\Extended Functions\" 'A ADAPTER SI NECESSAIRE
                InstallationPath = "C:\Pro\7.00 sources files\Shared\QDV\"
            ElseIf Environment.UserName = "devuser2" Then
                FunctionFolder = "D:\QDV7\Extended Functions\" 'A ADAPTER SI NECESSAIRE
                InstallationPath = "D:\QDV7\"
            Else
                FunctionFolder = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Extended Functions\" 'Folder when the application is installed
                InstallationPath = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\"
            End If
        Else
            FunctionFolder = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\Extended Functions\" 'Folder when the application is installed
            InstallationPath = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\"
        End If
        _MyParentForm = MyParentForm
        _ListOfSelectedFeatures = PassedList
        _LocalListOfFeatures = New List(Of String)
        ' A Nothing list leaves the lookup empty, so no row starts checked.
        If IsNothing(_ListOfSelectedFeatures) = False Then
            For Each TheEntry In _ListOfSelectedFeatures
                _LocalListOfFeatures.Add(TheEntry.ToLower.Trim)
            Next
        End If
    End Sub

    Private Sub frmAddExtendedFunction_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Filling is deferred to the timer so the form can appear before the folder scan runs.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled at once so the list is built only on the first tick.
        Timer1.Enabled = False

        With ListView1
            .View = View.Details
            .LabelEdit = True
            .AllowColumnReorder = True
            .CheckBoxes = True
            .FullRowSelect = True
            .GridLines = True
            .SmallImageList = ImageList1
            .Sorting = SortOrder.Ascending
            .GridLines = False
            .HeaderStyle = ColumnHeaderStyle.Nonclickable
            ListView1.Columns.Add("Description", 550, HorizontalAlignment.Left)
            ListView1.Columns.Add("Publisher", 150, HorizontalAlignment.Center)
            ListView1.Columns.Add("Category", 150, HorizontalAlignment.Center)
            ListView1.Columns.Add("Full Filename", 500, HorizontalAlignment.Left)

            Dim TheIcons As New ImageList
            Dim SortOrderIcons As New ImageList
            Dim TheItem As ListViewItem
            ' Files directly in the folder get the category General; subfolders are handled by
            ' DirSearch below.
            For Each FileFound As String In Directory.GetFiles(FunctionFolder, "*.qdvfunction")
                TheItem = New ListViewItem("", 0)
                TheItem.Checked = False
                TheItem.SubItems.Add("")
                TheItem.SubItems.Add("General")
                TheItem.SubItems.Add(FileFound.ToString)
                FillIconAndInfo(TheItem, FileFound.ToString)
                ' Mid drops the InstallationPath & "Extended Functions\" prefix to get a relative
                ' path: with InstallationPath "C:\App\" the prefix is 26 characters, so
                ' "c:\app\extended functions\tools\x.qdvfunction" becomes "tools\x.qdvfunction",
                ' which is then looked up in the lower-cased selection.
                If _LocalListOfFeatures.Contains(Mid(FileFound.ToString.ToLower.Trim, Len(InstallationPath & "Extended Functions\") + 1)) = True Then
                    TheItem.Checked = True
                End If
                .Items.Add(TheItem)
            Next
            .ShowItemToolTips = True

            DirSearch(FunctionFolder)
        End With
    End Sub

    ''' <summary>
    ''' Walks subfolders depth-first; each file's category is the name of the folder that directly
    ''' contains it, and the same relative-path match decides its check box.
    ''' </summary>
    Public Sub DirSearch(ByVal sDir As String)
        For Each d In Directory.GetDirectories(sDir)
            For Each f In Directory.GetFiles(d, "*.qdvfunction")
                Dim TheItem As New ListViewItem("", 0)
                TheItem.Checked = False
                TheItem.SubItems.Add("")
                TheItem.SubItems.Add(Path.GetFileNameWithoutExtension(d.ToString))
                TheItem.SubItems.Add(f.ToString)
                FillIconAndInfo(TheItem, f.ToString)
                If _LocalListOfFeatures.Contains(Mid(f.ToString.ToLower.Trim, Len(InstallationPath & "Extended Functions\") + 1)) = True Then
                    TheItem.Checked = True
                End If
                ListView1.Items.Add(TheItem)
            Next
            ' Recursing after a folder's own files are added means deeper folders are added later,
            ' though the list view sorts rows by their text.
            DirSearch(d)
        Next
    End Sub

    Public Sub FillIconAndInfo(ByRef Item As ListViewItem, TheFile As String)
        ' If the parent form returns Nothing, the row keeps image index 0 and empty description
        ' and publisher texts.
        Dim MacroInfo As MainForm.MacroInfo = _MyParentForm.GetInfoAboutExtendedFeaturesFile(TheFile)
        If IsNothing(MacroInfo) = False Then
            ' The small image is preferred and the large one is used only when no small image
            ' exists; either way the new icon is the last entry in ImageList1.
            If IsNothing(MacroInfo.SmallImage) = False Then
                ImageList1.Images.Add(_MyParentForm.ByteArrayToImage(MacroInfo.SmallImage))
                Item.ImageIndex = ImageList1.Images.Count - 1
                GlobalImageIndex += 1
            ElseIf IsNothing(MacroInfo.LargeImage) = False Then
                ImageList1.Images.Add(_MyParentForm.ByteArrayToImage(MacroInfo.LargeImage))
                Item.ImageIndex = ImageList1.Images.Count - 1
                GlobalImageIndex += 1
            End If
            ' Description, comment (shown as the tooltip) and publisher are each resolved to the
            ' user's interface language.
            Item.Text = QDAPI.LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(MacroInfo.Description, _MyParentForm.MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
            Item.ToolTipText = QDAPI.LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(MacroInfo.Comment, _MyParentForm.MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
            Item.SubItems(1).Text = QDAPI.LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(MacroInfo.Publisher, _MyParentForm.MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
        End If
    End Sub

    ''' <summary>
    ''' Closes without Apply, so Changed stays False and _ListOfSelectedFeatures still refers to the
    ''' list that was passed in.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Apply()
        Close()
    End Sub

    Private Sub Apply()
        ' A new list is created, so the list object originally passed in is not modified; the
        ' caller must read _ListOfSelectedFeatures back.
        _ListOfSelectedFeatures = New List(Of String)
        For Each TheItem As ListViewItem In ListView1.CheckedItems
            ' Column 3 holds the full file name; stripping the same prefix gives the stored
            ' relative path, which is trimmed but not lower-cased.
            _ListOfSelectedFeatures.Add(Mid(TheItem.SubItems(3).Text.Trim, Len(InstallationPath & "Extended Functions\") + 1))
        Next
        ' Set whenever Apply runs, even if the checked set equals the original selection.
        Changed = True
    End Sub
End Class
