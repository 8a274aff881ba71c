' The form lets the user choose which assembly and COM type-library references are active. A timer
' started on load defers the list building to RefreshTheList. It fills three checked lists: DLL
' assemblies from the runtime directory, startup-path assemblies not already in the first list,
' and registered type libraries. Items found in ListOfReferences or ComReferences are pre-checked
' and recorded in InitialCheckedList. On OK the current checks are compared with that snapshot,
' and only when they differ are both collections rebuilt and _WasChanged set.
Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices
Imports Ixdaza.DynamicCompilation

Friend Class frmReferences
    ''' <summary>
    ''' Set to True only in ButtonOK_Click, and only when the selection differs from the one shown
    ''' at load.
    ''' </summary>
    Friend _WasChanged As Boolean = False
    ''' <summary>
    ''' Keys are lowercase, trimmed file names without extension, and values are empty strings. It
    ''' must be assigned before the timer fires, because RefreshTheList calls ContainsKey on it.
    ''' </summary>
    Friend ListOfReferences As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Holds what was checked when the lists were filled: assembly names in their original case
    ''' plus COM UniqueKeys. ButtonOK_Click compares the new selection against it.
    ''' </summary>
    Dim InitialCheckedList As New List(Of String)


#Region "Initialization"

    ''' <summary>
    ''' Keyed by TypeLibInfo.UniqueKey. It is read to pre-check COM items and is replaced on OK when
    ''' the selection changed.
    ''' </summary>
    Friend Property ComReferences As New Dictionary(Of String, TypeLibInfo)

    Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FormFontAndScaleFixer.FixFont(Me)
        FormFontAndScaleFixer.FixDpiScale(Me)

        _WasChanged = False
    End Sub


    Private Sub frmReferences_FormClosing(sender As Object, e As FormClosingEventArgs) _
    Handles Me.FormClosing
    End Sub
#End Region


#Region "Routines"


    Private Sub frmReferences_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A 100 ms one-shot delay lets the form appear before the directory scans and type-library
        ' enumeration run in Timer1_Tick.
        Timer1.Interval = 100
        Timer1.Enabled = True

        ' One click toggles the check box instead of first selecting the row.
        CheckedListBox1.CheckOnClick = True
        CheckedListBox2.CheckOnClick = True
        CheckedListBox3.CheckOnClick = True
    End Sub


    Private Sub RefreshTheList()
        Me.CheckedListBox1.Items.Clear()
        Me.CheckedListBox2.Items.Clear()
        InitialCheckedList.Clear()


        Dim sRuntimeDir = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory
        Dim sStartupPath = LorsaTro.Common.CommonUtility.ApplicationStartupPath()

        Dim DirInfoRuntime = New System.IO.DirectoryInfo(sRuntimeDir)
        Dim CurrentFile As FileInfo
        ' Only files that yield assembly metadata are listed. The lookup key is the lowercase,
        ' trimmed name, so "System.Xml.dll" is looked up as "system.xml".
        For Each CurrentFile In DirInfoRuntime.GetFiles("*.DLL")
            If IsFileAnAssembly(CurrentFile.FullName) Then
                If ListOfReferences.ContainsKey(Path.GetFileNameWithoutExtension(CurrentFile.FullName).ToLower.Trim) Then
                    Me.CheckedListBox1.Items.Add(Path.GetFileNameWithoutExtension(CurrentFile.FullName), True)
                    InitialCheckedList.Add(Path.GetFileNameWithoutExtension(CurrentFile.FullName))
                Else
                    Me.CheckedListBox1.Items.Add(Path.GetFileNameWithoutExtension(CurrentFile.FullName))
                End If
            End If
        Next


        Dim DirInfoStartup = New System.IO.DirectoryInfo(sStartupPath)
        Dim CurrentFile2 As FileInfo
        ' A startup-path DLL whose name matches a runtime-directory item, ignoring case, is
        ' skipped, so each name appears only once.
        For Each CurrentFile2 In DirInfoStartup.GetFiles("*.DLL")
            If IsFileAnAssembly(CurrentFile2.FullName) Then
                Dim Has As Boolean = False
                For i As Integer = 0 To Me.CheckedListBox1.Items.Count - 1
                    If Path.GetFileNameWithoutExtension(CurrentFile2.FullName).ToLower.Trim = Me.CheckedListBox1.Items(i).ToString.ToLower.Trim Then
                        Has = True
                        Exit For
                    End If
                Next
                If Not Has Then
                    If ListOfReferences.ContainsKey(Path.GetFileNameWithoutExtension(CurrentFile2.FullName).ToLower.Trim) Then
                        Me.CheckedListBox2.Items.Add(Path.GetFileNameWithoutExtension(CurrentFile2.FullName), True) ' We are checked
                        InitialCheckedList.Add(Path.GetFileNameWithoutExtension(CurrentFile2.FullName))
                    Else
                        Me.CheckedListBox2.Items.Add(Path.GetFileNameWithoutExtension(CurrentFile2.FullName))
                    End If

                End If
            End If
        Next

        Me.CheckedListBox3.Items.Clear()
        ' COM entries are stored as TypeLibInfo objects rather than strings, and they are matched
        ' by UniqueKey.
        For Each ComInfo In TypeLibInfo.GetAllRegisteredTypeLibs
            If Me.ComReferences.ContainsKey(ComInfo.UniqueKey) Then
                Me.CheckedListBox3.Items.Add(ComInfo, True)
                InitialCheckedList.Add(ComInfo.UniqueKey)
            Else
                Me.CheckedListBox3.Items.Add(ComInfo)
            End If
        Next
    End Sub

    Private Function IsFileAnAssembly(FileToTest As String) As Boolean
        Try
            ' Any exception from reading the assembly name, such as for a native DLL or an
            ' unreadable file, is treated as "not an assembly".
            AssemblyName.GetAssemblyName(FileToTest)
            ' The file is an assembly
            Return True
        Catch ex As Exception
            ' The file is not an assembly
            Return False
        End Try
    End Function

#End Region


#Region "Button Click events"

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

#End Region

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the refresh runs once. The tabs and buttons stay unusable until the
        ' lists are filled.
        Timer1.Enabled = False

        RefreshTheList()


        TabControl1.Visible = True
        ButtonOK.Enabled = True
        ButtonCancel.Enabled = True
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click

        ' Built in the same shape as InitialCheckedList: display names for assemblies and
        ' UniqueKey for COM entries.
        Dim checkedList As New List(Of String)

        For i As Integer = 0 To Me.CheckedListBox1.Items.Count - 1
            If Me.CheckedListBox1.GetItemChecked(i) Then
                checkedList.Add(Me.CheckedListBox1.Items(i).ToString)
            End If
        Next

        For i As Integer = 0 To Me.CheckedListBox2.Items.Count - 1
            If Me.CheckedListBox2.GetItemChecked(i) Then
                checkedList.Add(Me.CheckedListBox2.Items(i).ToString)
            End If
        Next

        For i As Integer = 0 To Me.CheckedListBox3.Items.Count - 1
            If Me.CheckedListBox3.GetItemChecked(i) Then
                Dim comReference = TryCast(Me.CheckedListBox3.Items(i), TypeLibInfo)
                If comReference IsNot Nothing Then
                    checkedList.Add(comReference.UniqueKey)
                End If
            End If
        Next

        ' A different count already means a change, and it also keeps the index loop below within
        ' both lists.
        Dim HasDiff As Boolean = False
        ' Both lists are sorted and then compared position by position, so the same names in
        ' another order do not count as a change.
        If checkedList.Count <> InitialCheckedList.Count Then
            HasDiff = True
        End If

        If HasDiff = False Then
            checkedList.Sort(StringComparer.Ordinal)
            InitialCheckedList.Sort(StringComparer.Ordinal)
            For i As Integer = 0 To checkedList.Count - 1
                ' The comparison is ordinal and case-sensitive. Unchecking one name and checking
                ' another keeps the count equal but makes an entry differ here.
                If InitialCheckedList(i).Trim <> checkedList(i).Trim Then
                    HasDiff = True
                    Exit For
                End If
            Next
        End If

        If HasDiff Then
            _WasChanged = True

            ' Rebuilt from scratch, so any previous key not checked in the lists is dropped. Names
            ' are lowercased to match the lookup in RefreshTheList.
            ListOfReferences.Clear()

            ' Add the checked References in the list
            For i As Integer = 0 To Me.CheckedListBox1.Items.Count - 1
                If Me.CheckedListBox1.GetItemChecked(i) Then
                    ListOfReferences.Add(Me.CheckedListBox1.Items(i).ToString.ToLower.Trim, "")
                End If
            Next

            For i As Integer = 0 To Me.CheckedListBox2.Items.Count - 1
                If Me.CheckedListBox2.GetItemChecked(i) Then
                    ListOfReferences.Add(Me.CheckedListBox2.Items(i).ToString.ToLower.Trim, "")
                End If
            Next

            ' Only COM items that are checked and are TypeLibInfo objects survive, keyed the same
            ' way RefreshTheList reads them.
            Me.ComReferences.Clear()
            For i As Integer = 0 To Me.CheckedListBox3.Items.Count - 1
                If Me.CheckedListBox3.GetItemChecked(i) Then
                    Dim comReference = TryCast(Me.CheckedListBox3.Items(i), TypeLibInfo)
                    If comReference IsNot Nothing Then
                        Me.ComReferences.Add(comReference.UniqueKey, comReference)
                    End If
                End If
            Next
        End If

        ' The form closes whether or not anything changed, and no DialogResult is set here.
        Me.Close()
    End Sub

End Class
