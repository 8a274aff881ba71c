' Tests ConnectionManager against two providers: a SQLite file in the temp folder, and the
' WebServices provider talking to a local ApiServer started for each test. Each test creates a
' table with ExecuteNonQuery, inserts through CreateCommand and AddParameter, then reads back by
' scalar, reader or data table, or checks that a bad query raises DatabaseNotAccessibleException.
' Each ApiServer gets its own new folder under temp and ends with its Using block. The last test
' runs the licence check with no licence.
Imports System.IO
Imports LorsaTro.Data

Public Class DataLayerTests

    <Fact>
    Public Sub ConnectionManagerReadsBackWhatItWroteInASQLiteFile()
        ' A GUID in "N" format gives a new file name on every run, so the table never exists
        ' before CREATE TABLE.
        Dim file = Path.Combine(Path.GetTempPath(), "cm_" & Guid.NewGuid().ToString("N") & ".s3db")
        Dim cm As New ConnectionManager(EProvider.SQLite, file)
        cm.ExecuteNonQuery("CREATE TABLE Articles (Ref TEXT, Price REAL)")
        ' The command comes back from cm with its parameters bound by AddParameter and is executed
        ' directly, not through cm.
        Dim cmd = cm.CreateCommand("INSERT INTO Articles (Ref, Price) VALUES (@r, @p)")
        cm.AddParameter(cmd, "@r", DbType.String, "A1")
        cm.AddParameter(cmd, "@p", DbType.Double, 12.5)
        cmd.ExecuteNonQuery()
        Assert.True(cm.TableExists("Articles"))
        ' ExecuteScalar returns an Object, and CDbl turns the REAL column back into 12.5.
        Assert.Equal(12.5, CDbl(cm.ExecuteScalar("SELECT Price FROM Articles WHERE Ref = 'A1'")))
        Assert.Equal(1, cm.GetDataTable("SELECT * FROM Articles").Rows.Count)
    End Sub

    <Fact>
    Public Sub WebServicesProviderRunsQueriesOnTheLocalApi()
        Using api As New LorsaTroServerApi.ApiServer(Path.Combine(Path.GetTempPath(), "lorsatro-api-" & Guid.NewGuid().ToString("N")))
            api.Start()
            ' Address, database name, user and password, with False for Windows authentication;
            ' the last test passes True with empty credentials.
            Dim cm As New ConnectionManager(EProvider.WebServices, api.Address, "TestDb", "user", "pwd", False)
            cm.ExecuteNonQuery("CREATE TABLE T (Name TEXT, Qty INTEGER)")
            Dim cmd = cm.CreateCommand("INSERT INTO T (Name, Qty) VALUES (@n, @q)")
            cm.AddParameter(cmd, "@n", DbType.String, "bolt")
            cm.AddParameter(cmd, "@q", DbType.Int32, 7)
            ' The command's ExecuteNonQuery returns the affected row count, 1 for one inserted
            ' row.
            Assert.Equal(1, cmd.ExecuteNonQuery())
            Using r = cm.ExecuteReader("SELECT Name, Qty FROM T")
                Assert.True(r.Read())
                Assert.Equal("bolt", r.GetString(0))
                Assert.Equal(7, r.GetInt32(1))
            End Using
            ' Invalid SQL sent through the WebServices provider surfaces as
            ' DatabaseNotAccessibleException; the next test shows the same for a scalar query on a
            ' missing table.
            Assert.Throws(Of DatabaseNotAccessibleException)(Sub() cm.ExecuteNonQuery("SELECT FROM nowhere"))
        End Using
    End Sub

    <Fact>
    Public Sub WebServicesProviderReportsAFailedScalarQuery()
        Using api As New LorsaTroServerApi.ApiServer(Path.Combine(Path.GetTempPath(), "lorsatro-api-" & Guid.NewGuid().ToString("N")))
            api.Start()
            Dim cm As New ConnectionManager(EProvider.WebServices, api.Address, "TestDb", "user", "pwd", False)
            Assert.Throws(Of DatabaseNotAccessibleException)(Sub() cm.ExecuteScalar("SELECT Qty FROM nowhere"))
        End Using
    End Sub

    <Fact>
    Public Sub WebServicesProviderReachesTheDatabaseWithWindowsAuthentication()
        Using api As New LorsaTroServerApi.ApiServer(Path.Combine(Path.GetTempPath(), "lorsatro-api-" & Guid.NewGuid().ToString("N")))
            api.Start()
            ' With Windows authentication and empty user and password the database is still
            ' reached: the first statement leaves TestDb.db in the server's DataDirectory.
            Dim cm As New ConnectionManager(EProvider.WebServices, api.Address, "TestDb", "", "", True)
            cm.ExecuteNonQuery("CREATE TABLE T (Name TEXT)")
            Assert.True(File.Exists(Path.Combine(api.DataDirectory, "TestDb.db")))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutALicenceTheCheckAnswersManage()
        Dim edition As LorsaTro.Common.LicenseVersion.QDV7Versions
        Dim free As LorsaTro.Common.LicenseVersion.FreeLicense
        Dim unlock As Boolean = True, idPath As Boolean = True, extended As String = ""
        ' Nothing as the first argument stands for no licence. CheckLicense writes its answers
        ' into edition, free, unlock, idPath and extended; unlock starts True, so the later False
        ' proves it was written.
        Dim answer = LorsaTro.Common.LicenseVersion.CheckLicense(Nothing, edition, free, unlock, idPath, Path.GetTempPath(), extended)
        Assert.Equal(LorsaTro.Common.LicenseVersion.LicenseReturn.Manage, answer)
        Assert.Equal(LorsaTro.Common.LicenseVersion.QDV7Versions.NoLicense, edition)
        Assert.False(unlock)
        Assert.False(LorsaTro.Common.LicenseVersion.ProgrammingAllowed())
    End Sub

End Class
