' Tests the server's user database. Each test deletes and recreates the SQLite file beside the
' test binaries, then imports users from a semicolon-separated CSV or records a group from a
' worksheet, and reads back groups, users and counts. NewDatabase has to come first in every test
' because all helpers work on the same file, so rows from an earlier test would otherwise remain.
' ImportCsv writes the CSV where GetUsersInfo reads it and maps its three columns before parsing.
' When a refusal shows a dialog, a timer from JalleRiaTests closes it so the call can return.
Imports System.IO
Imports Common4Server

Public Class Common4ServerTests

    ''' <summary>
    ''' Path of serverdata.s3db in the folder of the test binaries, the same folder NewDatabase
    ''' clears.
    ''' </summary>
    Private Shared Function Db() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "serverdata.s3db")
    End Function

    Private Shared Sub NewDatabase()
        ' The leading * also matches any file whose name only ends in serverdata.s3db, so every
        ' such copy is removed before CreateUserDatabase is asked to make a new one.
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*serverdata.s3db")
            File.Delete(f)
        Next
        Assert.True(CommonFunctions.CreateUserDatabase())
    End Sub

    Private Shared Function ImportCsv(lines As String) As Dictionary(Of String, CommonFunctions.UserData)
        Dim fd As New CommonFunctions.FileDescriptor With {.FileName = "UsersTest.csv"}
        ' The operating path and the descriptor's FileName are joined by plain concatenation, and
        ' GetUsersInfo reads the file from there.
        File.WriteAllText(CommonFunctions.GetOperatingPath() & fd.FileName, lines)
        ' Fields maps a CSV column index to its meaning: with this mapping, "jdoe;John Doe;Sales"
        ' gives login jdoe, name John Doe, group Sales.
        fd.Fields(0) = CommonFunctions.FileDescriptor.MappedField.ID
        fd.Fields(1) = CommonFunctions.FileDescriptor.MappedField.Name
        fd.Fields(2) = CommonFunctions.FileDescriptor.MappedField.Group
        Dim err As String = ""
        Dim users = CommonFunctions.GetUsersInfo(fd, err)
        ' An error string that is not empty stops the test before a partly filled dictionary is
        ' used.
        Assert.Equal("", err)
        Return users
    End Function

    <Fact>
    Public Sub ImportsUsersIntoANewDatabaseWithOneQuotaPerGroup()
        NewDatabase()
        ' The value read back is the third argument, "tcp", not the number 8080.
        Assert.Equal("", CommonFunctions.WriteToSettingsTable("Port", 8080, "tcp"))
        Assert.Equal("tcp", CommonFunctions.GetTextFromSettingsTable("Port"))
        ' Four lines, but two share login jdoe, so the dictionary keeps three users. Sales and
        ' sales differ only in case and end up as one group SALES holding JDOE and ASMITH, so
        ' groups and logins are stored upper-cased. IT then counts one user, BOB, which shows that
        ' the second jdoe line did not move jdoe to IT.
        Dim users = ImportCsv("jdoe;John Doe;Sales" & vbCrLf & "asmith;Ann Smith;sales" & vbCrLf & "bob;Bob;IT" & vbCrLf & "jdoe;Again;IT" & vbCrLf)
        Assert.Equal(3, users.Count)
        ' With 0 as the second argument all three users are written; the next test passes 2 and
        ' only two are kept.
        Assert.Equal("", CommonFunctions.UpdateUsersDatabase(users, 0))
        Dim groups = CommonFunctions.GetGroupsList()
        ' The group's quota is the number of users imported into it: two for SALES.
        Assert.Equal(2, groups.Single(Function(g) g.GroupName = "SALES").MaxNumberOfUsers)
        Dim read = CommonFunctions.ReadUsersDatabase()
        Assert.Equal({"ASMITH", "JDOE"}, read("SALES").Select(Function(u) u.Login).OrderBy(Function(s) s).ToArray())
        Assert.Equal(1, CommonFunctions.GetNumberOfUserForGroup("IT"))
    End Sub

    <Fact>
    Public Sub LicenceLimitCutsTheImport()
        NewDatabase()
        ' Three users in group G with a limit of 2: the update still reports no error, and the
        ' database keeps two of them, though which two is not asserted.
        Dim users = ImportCsv("a;A;G" & vbCrLf & "b;B;G" & vbCrLf & "c;C;G" & vbCrLf)
        Assert.Equal("", CommonFunctions.UpdateUsersDatabase(users, 2))
        ' Given a group name, ReadUsersDatabase still returns a dictionary keyed by group.
        Assert.Equal(2, CommonFunctions.ReadUsersDatabase("G")("G").Count)
    End Sub

    <Fact>
    Public Sub RecordingAGroupRefusesUsersPastItsSeats()
        NewDatabase()
        ' Team is created with two seats and is afterwards addressed as TEAM. Called again later
        ' with "TEAM" as the third argument, the same group gets three seats, which
        ' RecordAFullGroup then accepts.
        Assert.True(CommonFunctions.AddEditOrDeleteUsersGroup("Team", 2, "", False))
        Dim sheet = SpreadsheetGear.Factory.GetWorkbook().Worksheets(0)
        ' Rows 3 to 5 hold the group in column 2 and the login in column 3: three users for a
        ' group of two seats.
        For i = 0 To 2
            sheet.Cells(3 + i, 2).Value = "TEAM"
            sheet.Cells(3 + i, 3).Value = "user" & i
        Next
        ' The refusal shows a dialog, and the timer closes it so RecordAFullGroup can return. It
        ' is stopped right after so that it closes nothing in later steps.
        Dim t = JalleRiaTests.CloseDialogsSoon()
        Assert.False(CommonFunctions.RecordAFullGroup(sheet, "TEAM"))
        t.Stop()
        ' The null-conditional makes the check pass whether ReadUsersDatabase returns Nothing or
        ' an empty dictionary. Either way the refused group has no users recorded, not even the
        ' first two.
        Assert.Null(CommonFunctions.ReadUsersDatabase("TEAM")?.Values.FirstOrDefault())
        Assert.True(CommonFunctions.AddEditOrDeleteUsersGroup("TEAM", 3, "TEAM", False))
        Assert.True(CommonFunctions.RecordAFullGroup(sheet, "TEAM"))
        Assert.Equal(3, CommonFunctions.ReadUsersDatabase("TEAM")("TEAM").Count)
        ' the same login in another group is refused
        Assert.True(CommonFunctions.AddEditOrDeleteUsersGroup("OTHER", 5, "", False))
        Dim other = SpreadsheetGear.Factory.GetWorkbook().Worksheets(0)
        ' One user in OTHER, which has five seats, is accepted.
        other.Cells(3, 2).Value = "OTHER" : other.Cells(3, 3).Value = "x"
        Assert.True(CommonFunctions.RecordAFullGroup(other, "OTHER"))
        ' USER1 was recorded in TEAM by the loop as user1. Although OTHER has seats to spare, the
        ' whole record is refused.
        other.Cells(4, 2).Value = "OTHER" : other.Cells(4, 3).Value = "USER1"
        t = JalleRiaTests.CloseDialogsSoon()
        Assert.False(CommonFunctions.RecordAFullGroup(other, "OTHER"))
        t.Stop()
    End Sub

End Class
