Namespace QDAPI

    ''' <summary>
    ''' An error of the API, with its number. An error may wrap another one (InnerException);
    ''' ContainsErrorNumber looks through the whole chain.
    ''' </summary>
    Public Class QDAPIException
        Inherits Exception

        Public ReadOnly Property ErrorNumber As Integer
        ''' <summary>Where the error occurred, when it concerns a row of the minutes.</summary>
        Public Property TaskIndex As String = ""
        Public Property LineNumber As Integer = -1
        Public Property RowID As Long = -1

        Public Sub New(ByVal ErrorNumber As Integer)
            Me.New(ErrorNumber, "Error " & ErrorNumber & " of the API.")
        End Sub

        Public Sub New(ByVal ErrorNumber As Integer, ByVal Message As String)
            MyBase.New(Message)
            Me.ErrorNumber = ErrorNumber
        End Sub

        Public Sub New(ByVal ErrorNumber As Integer, ByVal InnerException As Exception)
            MyBase.New("Error " & ErrorNumber & " of the API: " & If(InnerException Is Nothing, "", InnerException.Message), InnerException)
            Me.ErrorNumber = ErrorNumber
        End Sub

        Public Sub New(ByVal ErrorNumber As Integer, ByVal Message As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
            Me.ErrorNumber = ErrorNumber
        End Sub

        Public Function ContainsErrorNumber(ByVal Number As Integer) As Boolean
            Dim ex As Exception = Me
            While ex IsNot Nothing
                If TypeOf ex Is QDAPIException AndAlso DirectCast(ex, QDAPIException).ErrorNumber = Number Then Return True
                ex = ex.InnerException
            End While
            Return False
        End Function
    End Class

    ''' <summary>A description of an estimate for the programs working on it (the converter): written as XML.</summary>
    <Serializable>
    Public Class EstimateDTO
        Public Class TaskDTO
            Public HexIndex As String = ""
            Public Guid As String = ""
            Public Label As String = ""
            Public Description As String = ""
            Public Unit As String = ""
            Public Quantity As Double
            Public IsAMinute As Boolean
            Public IsAnOption As Boolean
        End Class

        Public FullPathOnDisk As String = ""
        Public Title As String = ""
        Public Currency As String = ""
        Public Version As Integer
        Public CreationDate As Date
        Public Tasks As New List(Of TaskDTO)
        Public GlobalVariables As New List(Of String)
    End Class

    Public Module ApiConstants
        Public Const SlaveID_Column As Integer = 3
    End Module

End Namespace


