Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports Ixdaza.CommonApi.BlobManagement

Namespace QDAPI

    ''' <summary>Turns the images kept in blobs into bytes and back; files and compression of byte arrays.</summary>
    Public Class BlobManager

        ''' <summary>The memo of a WBS task from its blob (an image of one empty row when there is none).</summary>
        Public Shared Function GetBoqTaskImage(ByVal DataMemo As Byte()) As BoQTaskImage
            Return BoQTaskImage.FromBytes(DataMemo)
        End Function

        ''' <summary>The blob of an image (a task memo, or any object that serializes to XML).</summary>
        Public Shared Function GetBytesImage(ByVal Image As Object) As Byte()
            If Image Is Nothing Then Return Nothing
            If TypeOf Image Is BoQTaskImage Then Return DirectCast(Image, BoQTaskImage).ToBytes()
            If TypeOf Image Is Byte() Then Return DirectCast(Image, Byte())
            Using ms As New MemoryStream
                Dim serializer As New Xml.Serialization.XmlSerializer(Image.GetType())
                serializer.Serialize(ms, Image)
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>Bytes kept in a text (base 64); an empty or invalid text gives no bytes.</summary>
        Public Shared Function StrToByteArray(ByVal Text As String) As Byte()
            If String.IsNullOrEmpty(Text) Then Return New Byte() {}
            Try
                Return Convert.FromBase64String(Text)
            Catch ex As FormatException
                Return New Byte() {}
            End Try
        End Function

        Public Shared Function ByteArrayToStr(ByVal Bytes As Byte()) As String
            If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return ""
            Return Convert.ToBase64String(Bytes)
        End Function

        Public Function FileToByteArray(ByVal FileName As String) As Byte()
            Return File.ReadAllBytes(FileName)
        End Function

        Public Sub ByteArrayToFile(ByVal Bytes As Byte(), ByVal FileName As String)
            Dim dir = Path.GetDirectoryName(FileName)
            If dir <> "" AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            File.WriteAllBytes(FileName, If(Bytes, New Byte() {}))
        End Sub

        ''' <summary>Compresses bytes (deflate).</summary>
        Public Shared Function Deflate(ByVal Bytes As Byte()) As Byte()
            If Bytes Is Nothing Then Return Nothing
            Using ms As New MemoryStream
                Using ds As New DeflateStream(ms, CompressionLevel.Optimal, True)
                    ds.Write(Bytes, 0, Bytes.Length)
                End Using
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>Inflates bytes compressed by Deflate; bytes that are not compressed are returned as they are.</summary>
        Public Shared Function Inflate(ByVal Bytes As Byte()) As Byte()
            If Bytes Is Nothing Then Return Nothing
            Try
                Using input As New MemoryStream(Bytes), ds As New DeflateStream(input, CompressionMode.Decompress), output As New MemoryStream
                    ds.CopyTo(output)
                    Return output.ToArray()
                End Using
            Catch ex As InvalidDataException
                Return Bytes
            End Try
        End Function

    End Class

    ''' <summary>The Gantt tasks a row of the minutes is assigned to, with their share.</summary>
    <Serializable>
    Public Class GanttImage
        <Serializable>
        Public Class GanttImg
            Public Key As String = ""
            Public TaskID As String = ""
            Public Percent As Double
        End Class

        Public Tasks As New List(Of GanttImg)
    End Class

    ''' <summary>The WBS rows a selection was made of.</summary>
    <Serializable>
    Public Class WBSImage
        Public HexIndexes As New List(Of String)
    End Class

    ''' <summary>The buffers (copied rows) of the glossary of an estimate.</summary>
    Public Class BufferImage
        Public Class BuffImage
            Public BufferID As Integer
            ''' <summary>The task index (minutes) or the index of the root item (WBS) the buffer is kept under.</summary>
            Public TaskIndex As String = ""
            ''' <summary>The description of the first row (of the root item).</summary>
            Public BufferDescription As String = ""
            ''' <summary>The reference of the first row (the item number of the root item).</summary>
            Public BufferReference As String = ""
            Public NumberOfRows As Integer
        End Class

        Public Buffers As New List(Of BuffImage)
    End Class

    ''' <summary>
    ''' The comments and formulas of the fields of a row of the minutes, kept in the field
    ''' NewFreeTextField. A comment of a cell may hold a formula: "=formula" followed by the comment
    ''' after a new line.
    ''' </summary>
    Public Class Comments

        Public ReadOnly Property MyComments As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property MyFormulas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Property IsChanged As Boolean

        Public Sub AddFormula(ByVal Field As String, ByVal Formula As String)
            MyFormulas(Field) = Formula
            IsChanged = True
        End Sub

        Public Sub RemoveFormula(ByVal Field As String)
            If MyFormulas.Remove(Field) Then IsChanged = True
        End Sub

        Public Sub AddComment(ByVal Field As String, ByVal Comment As String)
            MyComments(Field) = Comment
            IsChanged = True
        End Sub

        Public Sub RemoveComment(ByVal Field As String)
            If MyComments.Remove(Field) Then IsChanged = True
        End Sub

        ''' <summary>Shows the comment of a field in the comment of a cell.</summary>
        Public Sub DisplayComment(ByVal Field As String, ByVal Cell As SpreadsheetGear.IRange)
            If Not MyComments.ContainsKey(Field) Then Return
            If Cell.Comment IsNot Nothing Then Cell.Comment.Delete()
            Cell.AddComment(MyComments(Field))
        End Sub

        ''' <summary>The text kept in NewFreeTextField: one line per entry, "C" or "F", tab, field, tab, text.</summary>
        Public ReadOnly Property Serialize As String
            Get
                Dim sb As New StringBuilder
                For Each kvp In MyComments
                    sb.Append("C" & vbTab & kvp.Key & vbTab & Escape(kvp.Value) & vbLf)
                Next
                For Each kvp In MyFormulas
                    sb.Append("F" & vbTab & kvp.Key & vbTab & Escape(kvp.Value) & vbLf)
                Next
                Return sb.ToString()
            End Get
        End Property

        Public Shared Function DeSerialize(ByVal Text As String) As Comments
            Dim result As New Comments
            If String.IsNullOrEmpty(Text) Then Return result
            For Each line In Text.Split(ControlChars.Lf)
                Dim parts = line.Split(ControlChars.Tab)
                If parts.Length < 3 Then Continue For
                If parts(0) = "C" Then result.MyComments(parts(1)) = Unescape(parts(2))
                If parts(0) = "F" Then result.MyFormulas(parts(1)) = Unescape(parts(2))
            Next
            Return result
        End Function

        Friend Shared Function Escape(s As String) As String
            Return If(s, "").Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n").Replace(vbCr, "\r")
        End Function

        Friend Shared Function Unescape(s As String) As String
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    Select Case s(i + 1)
                        Case "t"c : sb.Append(vbTab)
                        Case "n"c : sb.Append(vbLf)
                        Case "r"c : sb.Append(vbCr)
                        Case Else : sb.Append(s(i + 1))
                    End Select
                    i += 2
                Else
                    sb.Append(s(i))
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        ''' <summary>Splits the text of a cell comment into its formula ("=..." on the first line) and its comment.</summary>
        Public Shared Sub EvaluateComment(ByVal Text As String, ByRef Formula As String, ByRef Comment As String)
            Formula = ""
            Comment = If(Text, "")
            If Comment.StartsWith("=") Then
                Dim nl As Integer = Comment.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf})
                If nl < 0 Then
                    Formula = Comment
                    Comment = ""
                Else
                    Formula = Comment.Substring(0, nl)
                    Comment = Comment.Substring(nl).TrimStart(ControlChars.Cr, ControlChars.Lf)
                End If
            End If
        End Sub

        ''' <summary>Removes the formula of a field from the given rows of an estimate.</summary>
        Public Shared Sub RemoveFormula(ByVal Rows As IEnumerable(Of Estimate.TaskReference), ByVal estimate As Estimate, ByVal ColumnId As String)
            For Each r In Rows
                RemoveFormula(r.Taskindex, r.Linenumber, estimate, ColumnId)
            Next
        End Sub

        Public Shared Sub RemoveFormula(ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal estimate As Estimate, ByVal ColumnId As String)
            Dim text = estimate.Scalar("SELECT NewFreeTextField FROM Minutes WHERE ProgressStatementItBelongs = @p AND TaskIndex = @t AND LineNumber = @l",
                                       Estimate.P("@p", estimate.ProgressStatement), Estimate.P("@t", TaskIndex), Estimate.P("@l", LineNumber))
            Dim c = DeSerialize(If(text Is Nothing OrElse TypeOf text Is DBNull, "", CStr(text)))
            c.RemoveFormula(ColumnId)
            If c.IsChanged Then
                estimate.ExecSql("UPDATE Minutes SET NewFreeTextField = @v WHERE ProgressStatementItBelongs = @p AND TaskIndex = @t AND LineNumber = @l",
                                 Estimate.P("@v", c.Serialize), Estimate.P("@p", estimate.ProgressStatement), Estimate.P("@t", TaskIndex), Estimate.P("@l", LineNumber))
            End If
        End Sub

    End Class

End Namespace
