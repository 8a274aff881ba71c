Namespace Quick_Devis.NET
<Serializable()> _
Public Class clReportSettingsOverhead

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Name:  clReportSettingsOverhead default Constructor
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New()

    End Sub

    Friend ReportSettings() As Byte
    Friend Report() As Byte
    Friend NativeSheets() As String
    Friend HiddenSheets() As String

    Public Sub Serialize(ByVal filename As String)

        ' Create a FileStream to write the file out to disk"
        Dim fs As New System.IO.FileStream(filename, System.IO.FileMode.Create)
        Try
            ' Construct a BinaryFormatter and use it to serialize the data to the stream.
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            formatter.Serialize(fs, Me)

        Finally
            fs.Close()
        End Try
    End Sub

    Public Shared Function Deserialize(ByVal filename As String) As clReportSettingsOverhead
        Dim DesesrializedClass As clReportSettingsOverhead = Nothing
        If System.IO.File.Exists(filename) Then
            ' Create a file to read from.
            Dim fs As New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Try
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                DesesrializedClass = formatter.Deserialize(fs)
            Catch
            Finally
                fs.Close()
            End Try
        End If
        Return DesesrializedClass
    End Function

End Class

<Serializable()> _
Public Class clReportSettingsPivot
    Friend ReportSettings() As Byte
    Friend PivotTemplate As QDAPI.PivotTemplate

    Public Sub Serialize(ByVal filename As String)

        ' Create a FileStream to write the file out to disk"
        Dim fs As New System.IO.FileStream(filename, System.IO.FileMode.Create)
        Try
            ' Construct a BinaryFormatter and use it to serialize the data to the stream.
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            formatter.Serialize(fs, Me)

        Finally
            fs.Close()
        End Try
    End Sub

    Public Shared Function Deserialize(ByVal filename As String, ByVal estimate As QDAPI.Estimate) As clReportSettingsPivot
        Dim DesesrializedClass As clReportSettingsPivot = Nothing
        If System.IO.File.Exists(filename) Then
            ' Create a file to read from.
            Dim fs As New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Try
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                DesesrializedClass = formatter.Deserialize(fs)

                ' Ajoute car les setting de la rubrique n'a pas d'influence sur la currency 
                ' qui reste la monnaie d'image ( pas possible de le changer)
                If estimate IsNot Nothing Then
                    For Each column In estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.DetailView, False, "").Values
                        If DesesrializedClass.PivotTemplate.SelectedFields.ContainsKey(column.ColumnId) Then
                            DesesrializedClass.PivotTemplate.SelectedFields(column.ColumnId).Currency = estimate.GetMasterCurrency
                            DesesrializedClass.PivotTemplate.SelectedFields(column.ColumnId).TimeUnit = column.UnitOfTheList
                            DesesrializedClass.PivotTemplate.SelectedFields(column.ColumnId).Period = column.Period
                        End If
                    Next
                End If

            Catch
            Finally
                fs.Close()
            End Try
        End If
        Return DesesrializedClass
    End Function

End Class
End Namespace
