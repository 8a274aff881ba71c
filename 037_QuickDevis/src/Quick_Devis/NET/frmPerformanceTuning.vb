' Lets a user choose where the per-user file cache lives and how many files it may hold, then
' stores both choices as local-machine registry values. On load the form lists a default profile
' entry plus one entry per ready drive whose root starts with a letter and colon. It works out
' from the current cache directory whether the default, a drive entry or a custom folder is in
' use, and fills the file-count combo from a stepped series mirrored in SizeFiles. The OK handler
' turns the selections back into a count and a location, asks the user to confirm risky choices,
' test-writes the target through TryWrite and writes the registry values. Users who are not
' administrators can view the settings but not change them.
Namespace Quick_Devis.NET
Public Class frmPerformanceTuning

  ''' <summary>
  ''' Cache directory in effect when the form opened; Form1_Load matches it against the list entries
  ''' to preselect the current choice.
  ''' </summary>
  Dim CurrentCacheDir As String = ""
  ''' <summary>
  ''' Current maximum file count, read once when the form is created; 9999 means the cache is never
  ''' emptied.
  ''' </summary>
  Dim SizeOfCache As Integer = QDAPI.Common.GetMaxNumberOfFileInCache
  ''' <summary>
  ''' Maps each combo index to its file count: only slots 0 to 24 are filled (25 up to 5000), and
  ''' the rest stay zero, so a lookup of any other count finds no match.
  ''' </summary>
  Dim SizeFiles(1000) As Integer

  Dim MyAPI As QDAPI.Common
  Sub New(ByVal MyAPI As QDAPI.Common)
    ' Cet appel est requis par le Concepteur Windows Form.
    Me.MyAPI = MyAPI
    ' Read before InitializeComponent so the value is already there when the Load handler compares
    ' it.
    CurrentCacheDir = MyAPI.GetCacheDir
    InitializeComponent()

    ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
  End Sub
  Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    ' Only ready drives with a root of the form "X:" are listed, so UNC-style roots are skipped.
    Dim Drives() As IO.DriveInfo = IO.DriveInfo.GetDrives()
    ListBox1.Items.Clear()
    ListBox1.Enabled = False

    ' Index 0 always stands for the default profile location; every other entry starts with its
    ' drive letter, which the selection code and ButtonOK_Click read back with Left(..., 1).
    ListBox1.Items.Add(MyAPI.GetUserLocalProfilePath() & " (Default)")
    Dim driveInfo As IO.DriveInfo
    For Each driveInfo In Drives
      If (driveInfo.IsReady = True) Then
        If driveInfo.DriveType = IO.DriveType.Fixed Then
          ' Each branch uses the same test: the first two characters, upper-cased, must be a
          ' letter A to Z (ASCII 65 to 90) followed by a colon.
          Dim MyDriveName As String = Microsoft.VisualBasic.Left(driveInfo.RootDirectory.ToString, 2).ToUpper
          If Microsoft.VisualBasic.Right(MyDriveName, 1) = ":" Then
            Dim TheLetter As Integer = Asc(Microsoft.VisualBasic.Left(MyDriveName, 1))
            If TheLetter >= 65 And TheLetter <= 90 Then
              ListBox1.Items.Add(driveInfo.RootDirectory.ToString & "QDV7_CACHE\<USER_NAME>\ [FIXED] (Free Space=" & FormatBytes(driveInfo.AvailableFreeSpace) & ")")
            End If
          End If
        ElseIf driveInfo.DriveType = IO.DriveType.Network Then
          Dim MyDriveName As String = Microsoft.VisualBasic.Left(driveInfo.RootDirectory.ToString, 2).ToUpper
          If Microsoft.VisualBasic.Right(MyDriveName, 1) = ":" Then
            Dim TheLetter As Integer = Asc(Microsoft.VisualBasic.Left(MyDriveName, 1))
            If TheLetter >= 65 And TheLetter <= 90 Then
              ListBox1.Items.Add(driveInfo.RootDirectory.ToString & "QDV7_CACHE\<USER_NAME>\ [NETWORKED] (Free Space=" & FormatBytes(driveInfo.AvailableFreeSpace) & ")") 'Other drive types
            End If
          End If
        ElseIf driveInfo.DriveType = IO.DriveType.Removable Then
          Dim MyDriveName As String = Microsoft.VisualBasic.Left(driveInfo.RootDirectory.ToString, 2).ToUpper
          If Microsoft.VisualBasic.Right(MyDriveName, 1) = ":" Then
            Dim TheLetter As Integer = Asc(Microsoft.VisualBasic.Left(MyDriveName, 1))
            If TheLetter >= 65 And TheLetter <= 90 Then
              ListBox1.Items.Add(driveInfo.RootDirectory.ToString & "QDV7_CACHE\<USER_NAME>\ [REMOVABLE] (Free Space=" & FormatBytes(driveInfo.AvailableFreeSpace) & ")") 'Other drive types
            End If
          End If
        ElseIf driveInfo.DriveType = IO.DriveType.Ram Then
          Dim MyDriveName As String = Microsoft.VisualBasic.Left(driveInfo.RootDirectory.ToString, 2).ToUpper
          If Microsoft.VisualBasic.Right(MyDriveName, 1) = ":" Then
            Dim TheLetter As Integer = Asc(Microsoft.VisualBasic.Left(MyDriveName, 1))
            If TheLetter >= 65 And TheLetter <= 90 Then
              ListBox1.Items.Add(driveInfo.RootDirectory.ToString & "QDV7_CACHE\<USER_NAME>\ [RAM DISK] (Free Space=" & FormatBytes(driveInfo.AvailableFreeSpace) & ")") 'Other drive types
            End If
          End If
        ElseIf driveInfo.DriveType = IO.DriveType.NoRootDirectory Then
          Dim MyDriveName As String = Microsoft.VisualBasic.Left(driveInfo.RootDirectory.ToString, 2).ToUpper
          If Microsoft.VisualBasic.Right(MyDriveName, 1) = ":" Then
            Dim TheLetter As Integer = Asc(Microsoft.VisualBasic.Left(MyDriveName, 1))
            If TheLetter >= 65 And TheLetter <= 90 Then
              ListBox1.Items.Add(driveInfo.RootDirectory.ToString & "QDV7_CACHE\<USER_NAME>\ [NO ROOT DIRECTORY] (Free Space=" & FormatBytes(driveInfo.AvailableFreeSpace) & ")") 'Other drive types
            End If
          End If
        ElseIf driveInfo.DriveType = IO.DriveType.Unknown Then
          Dim MyDriveName As String = Microsoft.VisualBasic.Left(driveInfo.RootDirectory.ToString, 2).ToUpper
          If Microsoft.VisualBasic.Right(MyDriveName, 1) = ":" Then
            Dim TheLetter As Integer = Asc(Microsoft.VisualBasic.Left(MyDriveName, 1))
            If TheLetter >= 65 And TheLetter <= 90 Then
              ListBox1.Items.Add(driveInfo.RootDirectory.ToString & "QDV7_CACHE\<USER_NAME>\ [UNKNOWN] (Free Space=" & FormatBytes(driveInfo.AvailableFreeSpace) & ")") 'Other drive types
            End If
          End If
        End If
      End If
    Next

    ' The default cache is the profile path plus "cache\", compared without regard to case or
    ' outer spaces.
    If CurrentCacheDir.ToUpper.Trim = (MyAPI.GetUserLocalProfilePath & "cache\").ToUpper.Trim Then
      ListBox1.SelectedIndex = 0
      ListBox1.Enabled = True
      Button1.Enabled = False
      TextBox1.Enabled = False
      CheckBox1.Checked = False
    Else
      Dim CurrentDriveLetter = Microsoft.VisualBasic.Left(CurrentCacheDir, 1).ToUpper
      ' Checks that characters 2 to 14 are ":\QDV7_CACHE\", i.e. the cache sits directly under a
      ' drive root; anything else is treated as a custom folder.
      If Mid(CurrentCacheDir.ToUpper, 2, 13) <> ":\QDV7_CACHE\".ToUpper Then
        ListBox1.SelectedIndex = 0
        CheckBox1.Checked = True
        Button1.Enabled = True
        TextBox1.Enabled = True
        ListBox1.Enabled = False
        If InStr(CurrentCacheDir, "\QDV7_CACHE\") > 1 Then
          ' Keeps the part before the cache folder name, e.g. "D:\Work\QDV7_CACHE\bob\" gives
          ' "D:\Work"; a match at position 1 or none leaves the box empty.
          TextBox1.Text = Microsoft.VisualBasic.Left(CurrentCacheDir, InStr(CurrentCacheDir, "\QDV7_CACHE\") - 1)
        Else
          TextBox1.Text = ""
        End If
      Else
        ' Starts at 1 to skip the default entry; if no drive letter matches, the selection stays
        ' unset and the check below falls back to index 0.
        For i = 1 To ListBox1.Items.Count - 1
          If Microsoft.VisualBasic.Left(ListBox1.Items.Item(i).ToString, 1).ToUpper = CurrentDriveLetter Then
            ListBox1.SelectedIndex = i
            Exit For
          End If
        Next
        CheckBox1.Checked = False
        Button1.Enabled = False
        TextBox1.Enabled = False
        ListBox1.Enabled = True
      End If
    End If

    If ListBox1.SelectedIndex < 0 Then ListBox1.SelectedIndex = 0
    ComboBox1.Items.Clear()
    ' Step grows with the value: 25 up to 100, then 50 to 500, 100 to 1000, 250 to 2000, 500 to
    ' 3000 and 1000 to 5000. This yields 25 counts at indexes 0 to 24, so the "never empty" entry
    ' lands at index 25.
    Dim iStep As Integer = 25
    Dim iVal As Integer = 25
    Dim p As Integer = 0
    Do While iVal <= 5000
      ComboBox1.Items.Add(String.Format(My.Resources.Resources.MaxCacheFilesPerUser, iVal.ToString))
      SizeFiles(p) = iVal
      p = p + 1
      If iVal >= 3000 Then
        iStep = 1000
      ElseIf iVal >= 2000 Then
        iStep = 500
      ElseIf iVal >= 1000 Then
        iStep = 250
      ElseIf iVal >= 500 Then
        iStep = 100
      ElseIf iVal >= 100 Then
        iStep = 50
      Else
      End If
      iVal = iVal + iStep
    Loop
    ComboBox1.Items.Add(My.Resources.Resources.NeverEmptyCache)
    If SizeOfCache = 9999 Then
      ' Index 25 is the "never empty" entry added just above.
      ComboBox1.SelectedIndex = 25
    ElseIf SizeOfCache < 25 Or SizeOfCache > 5000 Then
      ' Index 5 is 200 files, the fallback for out-of-range stored values.
      ComboBox1.SelectedIndex = 5
    Else
      ' A stored value in range but not in the series, such as 130, matches nothing and leaves the
      ' combo unselected, so ButtonOK_Click keeps SizeOfCache.
      For i = 0 To 1000
        If SizeFiles(i) = SizeOfCache Then
          ComboBox1.SelectedIndex = i
          Exit For
        End If
      Next
    End If

    ' Non-administrators get a read-only view: OK is hidden and all inputs are disabled, which
    ' also overrides the enabling done earlier in this handler.
    If QDAPI.CommonFunctions.CurrentUserIsAdmin = False Then
      ButtonOK.Visible = False
      Label5.Visible = True
      ListBox1.Enabled = False
      ComboBox1.Enabled = False
      Button1.Enabled = False
      TextBox1.Enabled = False
      CheckBox1.Enabled = False
    Else
      ComboBox1.Enabled = True
      Label5.Visible = False
    End If

  End Sub
  Private Function FormatBytes(ByVal num_bytes As Double) As String
    ' If the number is 999 or less of a particular suffix, do not
    ' divide down. If you have 1023 bytes and divide by 1024, you
    ' get 0.999 KB. Better to go ahead and display 1023 bytes.

    If num_bytes <= 999 Then
      Return Format$(num_bytes, "0") & " bytes"
    End If

    ' For larger numbers, round to three significant figures.
    Const meg As Double = 1024 * 1024
    Const gig As Double = 1024 * meg
    Const tera As Double = 1024 * gig
    Const peta As Double = 1024 * tera
    Const exa As Double = 1024 * peta
    Const zetta As Double = 1024 * exa
    Const yotta As Double = 1024 * zetta

    ' Each threshold is 999 of the unit, e.g. 1022976 = 999 × 1024; 1,500,000 bytes exceeds it and
    ' becomes 1500000 / 1048576 ≈ 1.43 MB.
    If num_bytes <= 1022976 Then        ' 999 KB
      Return ThreeNonZeroDigits(num_bytes / 1024) & " KB"
    ElseIf num_bytes <= 1047527424 Then ' 999 MB
      Return ThreeNonZeroDigits(num_bytes / meg) & " MB"
    ElseIf num_bytes <= 1072668082176 Then
      Return ThreeNonZeroDigits(num_bytes / gig) & " GB"
    ElseIf num_bytes <= 1098412116148224 Then
      Return ThreeNonZeroDigits(num_bytes / tera) & " TB"
    ElseIf num_bytes <= 1.1247740069357814E+18 Then
      Return ThreeNonZeroDigits(num_bytes / peta) & " PB"
    ElseIf num_bytes <= 1.1517685831022401E+21 Then
      Return ThreeNonZeroDigits(num_bytes / exa) & " EB"
    ElseIf num_bytes <= 1.1794110290966939E+24 Then
      Return ThreeNonZeroDigits(num_bytes / zetta) & " ZB"
    Else
      Return ThreeNonZeroDigits(num_bytes / yotta) & " YB"
    End If
  End Function

  ' Display a value with up to 3 significant digits.
  Private Function ThreeNonZeroDigits(ByVal value As Double) As String
    ' Keeps about three significant figures: 123.6 gives "124", 14.25 gives "14.3" and 1.434 gives
    ' "1.43".
    If value >= 100 Then
      ' No digits after the decimal.
      Return Format$(CInt(value))
    ElseIf value >= 10 Then
      ' One digit after the decimal.
      Return Format$(value, "0.0")
    Else
      ' Two digits after the decimal.
      Return Format$(value, "0.00")
    End If
  End Function

  Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
    Dim NbreFiles As Integer = 0
    ' Turns the combo selection back into a count: index 25 means 9999, and no selection keeps the
    ' current value.
    If ComboBox1.SelectedIndex = 25 Then
      NbreFiles = 9999
    ElseIf ComboBox1.SelectedIndex < 0 Then
      NbreFiles = SizeOfCache
    Else
      NbreFiles = SizeFiles(ComboBox1.SelectedIndex)
      If NbreFiles < 25 Then NbreFiles = 250
      If NbreFiles = 9999 Then NbreFiles = 9999
      If NbreFiles > 5000 Then NbreFiles = 250
    End If
    ' Lowering the limit asks for confirmation first; answering anything but Yes leaves the form
    ' open with nothing written.
    If NbreFiles < SizeOfCache Then
      If MsgBox(My.Resources.Resources.NumberOfFilesReduced & vbCrLf & vbCrLf & My.Resources.Resources.ContinueAnyway2, MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, My.Resources.Resources.ReduceCacheSize, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
        Exit Sub
      End If
    End If
    Try
      If CheckBox1.Checked = True Then
        Dim MyNewPath As String = TextBox1.Text.Trim
        ' Removes one trailing backslash, e.g. "D:\Work\" becomes "D:\Work", so TryWrite can
        ' append "\Tryout.tmp".
        If Microsoft.VisualBasic.Right(" " & MyNewPath, 1) = "\" Then MyNewPath = Microsoft.VisualBasic.Left(MyNewPath, Microsoft.VisualBasic.Len(MyNewPath) - 1)
        ' The location is stored only after a test write succeeds; on failure TryWrite has already
        ' shown a message and the form stays open.
        If TryWrite(MyNewPath) = True Then
          LorsaTro.Common.CommonUtility.AccessRegistry.WriteAKeyToLocalMachine("CachePosition", MyNewPath, LorsaTro.Common.CommonUtility.AccessRegistry.DataType.String)
        Else
          Exit Sub
        End If
      Else
        If ListBox1.SelectedIndex > 0 Then
          ' Any drive entry not tagged [FIXED] needs an extra Yes from the user before it is used.
          If InStr(ListBox1.SelectedItem.ToString.ToUpper, "[FIXED]") = 0 Then
            If MsgBox(My.Resources.Resources.NonFixedDriveIsNotRecommended & vbCrLf & vbCrLf & My.Resources.Resources.ContinueWithSettings, MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, My.Resources.Resources.Warning, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then Exit Sub
          End If
          ' Only the drive letter is tested and stored; TryWrite treats a one-character value as a
          ' drive root.
          If TryWrite(Microsoft.VisualBasic.Left(ListBox1.SelectedItem.ToString, 1).ToUpper) = True Then
            LorsaTro.Common.CommonUtility.AccessRegistry.WriteAKeyToLocalMachine("CachePosition", Microsoft.VisualBasic.Left(ListBox1.SelectedItem.ToString, 1).ToUpper, LorsaTro.Common.CommonUtility.AccessRegistry.DataType.String)
          Else
            Exit Sub
          End If
        Else
          ' The default location is written as "DEFAULT" without a test write.
          LorsaTro.Common.CommonUtility.AccessRegistry.WriteAKeyToLocalMachine("CachePosition", "DEFAULT", LorsaTro.Common.CommonUtility.AccessRegistry.DataType.String)
        End If
      End If
      ' The file count is written only after the location succeeded, so an early exit above writes
      ' neither value.
      LorsaTro.Common.CommonUtility.AccessRegistry.WriteAKeyToLocalMachine("CacheMaxFiles", NbreFiles, LorsaTro.Common.CommonUtility.AccessRegistry.DataType.Number)
      MsgBox(My.Resources.Resources.NewSettingsNextTime, MsgBoxStyle.Exclamation, My.Resources.Resources.ChangeDone, CType(0, MsgBoxResult))
    Catch ex As Exception
      ' Any exception from the registry writes is reported, and the form stays open for another
      ' attempt.
      MsgBox(My.Resources.Resources.CannotWriteToLocalMachine & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
      Exit Sub
    End Try
    ' The form is disposed only on full success; each early exit leaves it open.
    Me.Dispose()
  End Sub
  Private Function TryWrite(Where As String) As Boolean
    ' Blank, "." and ".." are rejected before any file is touched.
    If Trim(Where) = "" Or Trim(Where) = "." Or Trim(Where) = ".." Then
      MsgBox(String.Format("Cannot write to location: {0}!", Where), MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
      Return False
    End If
    Dim MyFile As String = ""
    ' A single letter such as "D" becomes "D:\Tryout.tmp"; any other value is treated as a folder
    ' path.
    If Len(Where) = 1 Then
      MyFile = Where & ":\Tryout.tmp"
    Else
      MyFile = Where & "\" & "Tryout.tmp"
    End If
    Try
      ' Creates or overwrites the probe file, then deletes it; any failure on the way, including
      ' the delete, counts as not writable.
      Dim MyStreamWriter As New IO.StreamWriter(MyFile, False)
      MyStreamWriter.WriteLine("Dummy")
      MyStreamWriter.Close()
      IO.File.Delete(MyFile)
    Catch ex As Exception
      MsgBox(String.Format("Cannot write to location: {0}!", Where), MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
      Return False
    End Try
    Return True
  End Function

  Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
    Me.Dispose()
  End Sub

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    Dim myFolderDlg As New FolderBrowserDialog()
    myFolderDlg.ShowDialog()
    myFolderDlg.ShowNewFolderButton = True
    If myFolderDlg.SelectedPath <> "" Then
      TextBox1.Text = myFolderDlg.SelectedPath
    End If
  End Sub

  ''' <summary>
  ''' Switches between picking a listed drive and typing or browsing a custom folder, so only one of
  ''' the two inputs is active at a time.
  ''' </summary>
  Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
    If CheckBox1.Checked = True Then
      ListBox1.Enabled = False
      Button1.Enabled = True
      TextBox1.Enabled = True
    Else
      ListBox1.Enabled = True
      Button1.Enabled = False
      TextBox1.Enabled = False
    End If
  End Sub

  Private Sub frmPerformanceTunning_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
    MelneRia.clHelp.GetHelp(Me, "Configuration3", "")
    ' Marking the event handled stops default help handling after the custom help is shown.
    hlpevent.Handled = True
  End Sub
End Class
End Namespace
