Imports System.Xml.Serialization
Imports System.IO
Imports ProMoPlus.Common

Public Class PMAppsSettingsLoader
	''' <summary>
	''' Serialization goes to a temporary file first, and that file is copied over fileName only
	''' once it is complete. A failure partway through therefore leaves the previous settings file
	''' intact. Errors are reported, not thrown.
	''' </summary>
	Public Shared Sub Serialize(us As PMAppsSettings, fileName As String)
		Try
			' Write our settings data into a file using serialization. 
			Dim SerializerObj As New XmlSerializer(GetType(PMAppsSettings))
			'Fix the bug of can't save settings in Vista
			Dim tmpFilePath As String = Path.GetTempFileName()

			' To write to a file, you create a StreamWriter object.
			Dim WriteFileStream As New FileStream(tmpFilePath, FileMode.Create)
			Dim myWriter As New StreamWriter(WriteFileStream)
			Try
				' Serialize the settings object to the file.
				SerializerObj.Serialize(myWriter, us)
				myWriter.Close()
				File.Copy(tmpFilePath, fileName, True)
			Finally
				myWriter.Close()
				CommonUtility.SafeDeleteFile(tmpFilePath, False)
			End Try
		Catch ex As Exception
			CommonUtility.HandleGeneralError(ex, True, "An error occurred in PM user settings saving.")
		End Try
	End Sub

	''' <summary>
	''' Never returns Nothing: a missing or unreadable file yields a new PMAppsSettings with default
	''' values.
	''' </summary>
	Public Shared Function Deserialize(settingsFile As String) As PMAppsSettings
		Dim us As PMAppsSettings = Nothing
		If File.Exists(settingsFile) Then
			Dim myReader As StreamReader = Nothing
			Try

				' Create an instance of the XmlSerializer.
				Dim SerializerObj As New XmlSerializer(GetType(PMAppsSettings))

				' Open the file containing the data that you want to deserialize.
				Dim ReadFileStream As New FileStream(settingsFile, FileMode.Open, FileAccess.Read)
				myReader = New StreamReader(ReadFileStream)

				' Call the Deserialize method and cast to the object type.
				us = DirectCast(SerializerObj.Deserialize(myReader), PMAppsSettings)
				myReader.Close()

			Catch ex As Exception
				Try
					CommonUtility.HandleGeneralError(ex, True, "")
					myReader.Close()
				Catch
				End Try
			End Try
		End If
		us = If(us, New PMAppsSettings)
		Return us
	End Function
End Class

''' <summary>
''' XmlSerializer writes these public fields by name, so renaming one makes its value in existing
''' settings files load as the default.
''' </summary>
<Serializable()> _
Public Class PMAppsSettings
	Public LastPMappName As String = ""
	Public AutoStartPMappNextTime As Boolean
End Class
