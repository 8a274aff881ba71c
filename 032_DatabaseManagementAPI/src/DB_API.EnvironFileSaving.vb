' Stores a file's bytes in the Environ table under a progress statement number and an upper-cased
' ID, and creates that table when it is missing. SaveFileToEnvironTable checks the source file,
' loads any matching row through a data adapter, adds a row if none matched, fills it and writes
' it back, then sets IsDirty. GetPath and GetCount are small path and row-count helpers.
Imports QDAPI
imports MelneRia
imports System.Drawing
imports System.Data.Common
Imports Database_Management_API.SQL2XML
Imports NLog
Imports SpreadsheetGear
Imports LorsaTro.Data

Partial Public Class DB_API
#Region "Private Functions"

#Region "File saving routines"
	Private Sub SaveFileToEnvironTable(ByVal recordName As String, ByVal sourceLocation As String, ByVal displayName As String, ByVal progressStatement As Integer)
		' display name is the name under which we save file to the table

		recordName = UCase(recordName.Trim())

		If sourceLocation = "" Then
			Throw New QDAPIException(QDAPIError.TargetFileCanNotBeFound)
		Else
			Try
				' Any exception from the existence check is reported as the same not-found error
				' as a missing file.
				If Not System.IO.File.Exists(sourceLocation) Then
					Throw New QDAPIException(QDAPIError.TargetFileCanNotBeFound)
				End If
			Catch ex As Exception
				Throw New QDAPIException(QDAPIError.TargetFileCanNotBeFound)
			End Try
		End If


		' Create a new command
		Using myAccessCommand As DbCommand = ConnectionManager.CreateCommand("SELECT RowID, ProgressStatementItBelongs, ID, FileName, BinaryData FROM Environ WHERE ProgressStatementItBelongs = " & progressStatement & " AND UPPER(ID) = '" & UCase(CommonFunctions.String2SQL(recordName, True)) & "'")
			Using myAccessAdapter As DbDataAdapter = ConnectionManager.CreateDataAdapter(myAccessCommand)
				Using myAccessCommandBuilder As DbCommandBuilder = ConnectionManager.CreateCommandBuilder(myAccessAdapter)
					' Create new data set
					Using myDataSet As New DataSet
						myAccessAdapter.Fill(myDataSet, "Environ")
						' When no row matches, an empty row is added and filled below; otherwise
						' the first row found is overwritten. The command builder supplies the
						' INSERT or UPDATE that Update runs.
						If myDataSet.Tables("Environ").Rows.Count = 0 Then ' have to create a record
							myDataSet.Tables("Environ").Rows.Add()
						End If

						' we need to read file to array of bytes
                        Dim fileContents() As Byte
						    Try
							    fileContents = QDAPI.Common.SingleAPI().MyBlobManager.FileToByteArray(sourceLocation)
						Catch ex As Exception
							Throw New QDAPIException(QDAPIError.FailedToReadFile,ex)
						End Try

						myDataSet.Tables("Environ").Rows(0)("ProgressStatementItBelongs") = progressStatement
						myDataSet.Tables("Environ").Rows(0)("BinaryData") = fileContents
						myDataSet.Tables("Environ").Rows(0)("ID") = recordName

						' An empty display name falls back to the full source path.
						If Not displayName = "" Then
							myDataSet.Tables("Environ").Rows(0)("FileName") = displayName
						Else
							myDataSet.Tables("Environ").Rows(0)("FileName") = sourceLocation
						End If

						' and save all this
						myAccessAdapter.Update(myDataSet, "Environ")
						IsDirty = True
					End Using 'myDataSet
				End Using 'myAccessCommandBuilder
			End Using 'myAccessAdapter
		End Using 'myAccessCommand

	End Sub

#End Region 'File saving routines

	''' <summary>
	''' Returns the text up to and including the last backslash, so "C:\a\b.txt" gives "C:\a\". If
	''' there is no backslash, or it is the first character, "XXX" is returned.
	''' </summary>
	Private Function GetPath(ByVal FullPathPassed As String) As String
		Dim rez As String = "XXX"
		Dim i As Integer = InStrRev(FullPathPassed, "\")
		If i > 1 Then
			rez = Left(FullPathPassed, i)
		End If
		Return rez
	End Function

	''' <summary>
	''' SqlCondition must start with the FROM clause, because it is appended straight after SELECT
	''' COUNT(*).
	''' </summary>
	Private Function GetCount(ByVal SqlCondition As String) As Integer
		Dim rez = 0
		Using myAccessCommand As DbCommand = ConnectionManager.CreateCommand("SELECT COUNT(*) " & SqlCondition)
			rez = myAccessCommand.ExecuteScalar()
		End Using
		Return rez
	End Function
#End Region 'Private Functions

	Public Sub AddMacroSupportIfNeeded()
		If Not ConnectionManager.TableExists("Environ") Then
			' The key and blob column types come from ConnectionManager.SQLDataType, so the DDL
			' suits the connected database.
			ConnectionManager.ExecuteNonQuery(String.Format("CREATE TABLE Environ (
                RowID {0} PRIMARY KEY,
                ID nchar(60) DEFAULT '' NOT NULL ,
                ProgressStatementItBelongs tinyint DEFAULT 0 NOT NULL ,
                FileName nvarchar(260) DEFAULT '' NOT NULL ,
                BinaryData {1}
                );
            CREATE UNIQUE INDEX IX_Environ_ID ON Environ (ProgressStatementItBelongs, ID);", ConnectionManager.SQLDataType("int primary key"), ConnectionManager.SQLDataType("blob")))
		End If
	End Sub

End Class
