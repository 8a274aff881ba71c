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
                formatter.Binder = New ReportSettingsBinder(GetType(clReportSettingsOverhead))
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
                formatter.Binder = New ReportSettingsBinder(GetType(clReportSettingsPivot), GetType(QDAPI.PivotTemplate), GetType(QDAPI.PivotTemplate.FieldInfo), GetType(Dictionary(Of String, QDAPI.PivotTemplate.FieldInfo)), GetType(KeyValuePair(Of String, QDAPI.PivotTemplate.FieldInfo)), GetType(KeyValuePair(Of String, QDAPI.PivotTemplate.FieldInfo)()), GetType(Ixdaza.CommonApi.FieldFormat), GetType(Ixdaza.CommonApi.ColumnHalign), GetType(QDAPI.EPeriod), GetType(Color), GetType(System.IO.MemoryStream))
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
                DesesrializedClass = Nothing
            Finally
                fs.Close()
            End Try
        End If
        Return DesesrializedClass
    End Function

End Class

''' <summary>
''' Lets a report settings file hold only the types given, plus the core string comparers a
''' Dictionary keeps with its entries; any other type stops the reading.
''' </summary>
Friend NotInheritable Class ReportSettingsBinder
    Inherits System.Runtime.Serialization.SerializationBinder
    Private ReadOnly AllowedTypes() As Type
    Friend Sub New(ByVal ParamArray types() As Type)
        AllowedTypes = types
    End Sub
    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim FoundType As Type = Type.GetType(typeName & ", " & assemblyName, False)
        If FoundType IsNot Nothing Then
            If Array.IndexOf(AllowedTypes, FoundType) >= 0 Then Return FoundType
            If FoundType.Assembly Is GetType(String).Assembly AndAlso GetType(IEqualityComparer(Of String)).IsAssignableFrom(FoundType) Then Return FoundType
        End If
        Throw New System.Runtime.Serialization.SerializationException("Unexpected type in report settings file: " & typeName)
    End Function
End Class

End Namespace
