Imports System.IO

Namespace Ixdaza.CommonApi.BlobManagement

    ''' <summary>
    ''' The memo of a WBS task (column BoQDataMemo of the table BoQ): its rows of text with their
    ''' formatting. The memo holds its rows in BoQTaskBuffer; each row is itself an image whose
    ''' fields give the texts and the formatting of the row. A new memo holds one empty row, and
    ''' the fields of the memo are those of that row.
    ''' </summary>
    Public Class BoQTaskImage

        Public Item As String = ""
        Public Quantity As String = ""
        Public Description As String = ""
        Public Unit As String = ""
        Public BackColor As Color = Color.Empty
        Public ForeColor As Color = Color.Empty
        Public Halign As ColumnHalign
        Public Valign As ColumnValign
        Public Orientation As Integer
        Public WrapText As Boolean
        Public FontBold As Boolean
        Public FontItalic As Boolean
        Public FontStrikeThrough As Boolean
        Public FontUnderlined As Boolean
        Public FontName As String = "Calibri"
        Public FontSize As Integer = 11

        ''' <summary>The rows of the memo (a row has no rows of its own).</summary>
        Public BoQTaskBuffer() As BoQTaskImage

        Public Sub New()
            BoQTaskBuffer = {New BoQTaskImage(True)}
        End Sub

        Private Sub New(asRow As Boolean)
        End Sub

        ''' <summary>Gives the memo that many rows (new rows are empty, rows beyond are dropped).</summary>
        Public Sub SetSize(ByVal Count As Integer)
            Dim old = If(BoQTaskBuffer, New BoQTaskImage() {})
            Dim rows(Math.Max(Count, 0) - 1) As BoQTaskImage
            For i As Integer = 0 To rows.Length - 1
                rows(i) = If(i < old.Length AndAlso old(i) IsNot Nothing, old(i), New BoQTaskImage(True))
            Next
            BoQTaskBuffer = rows
        End Sub

        Private Const Signature As Integer = &H51544B32 ' "QTK2"

        Public Function ToBytes() As Byte()
            Using ms As New MemoryStream, w As New BinaryWriter(ms)
                w.Write(Signature)
                Dim rows = If(BoQTaskBuffer, New BoQTaskImage() {})
                w.Write(rows.Length)
                For Each r In rows
                    If r Is Nothing Then r = New BoQTaskImage(True)
                    w.Write(If(r.Item, "")) : w.Write(If(r.Quantity, "")) : w.Write(If(r.Description, "")) : w.Write(If(r.Unit, ""))
                    w.Write(r.BackColor.ToArgb()) : w.Write(r.BackColor.IsEmpty) : w.Write(r.ForeColor.ToArgb()) : w.Write(r.ForeColor.IsEmpty)
                    w.Write(CInt(r.Halign)) : w.Write(CInt(r.Valign)) : w.Write(r.Orientation) : w.Write(r.WrapText)
                    w.Write(r.FontBold) : w.Write(r.FontItalic) : w.Write(r.FontStrikeThrough) : w.Write(r.FontUnderlined)
                    w.Write(If(r.FontName, "")) : w.Write(r.FontSize)
                Next
                w.Flush()
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>Reads a memo; bytes that are no memo give a memo of one row holding them as text.</summary>
        Public Shared Function FromBytes(ByVal Bytes As Byte()) As BoQTaskImage
            Dim result As New BoQTaskImage
            If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return result
            Try
                Using ms As New MemoryStream(Bytes), rd As New BinaryReader(ms)
                    If rd.ReadInt32() <> Signature Then Throw New InvalidDataException()
                    Dim n As Integer = rd.ReadInt32()
                    result.SetSize(n)
                    For Each r In result.BoQTaskBuffer
                        r.Item = rd.ReadString() : r.Quantity = rd.ReadString() : r.Description = rd.ReadString() : r.Unit = rd.ReadString()
                        Dim back As Integer = rd.ReadInt32() : Dim backEmpty As Boolean = rd.ReadBoolean()
                        Dim fore As Integer = rd.ReadInt32() : Dim foreEmpty As Boolean = rd.ReadBoolean()
                        r.BackColor = If(backEmpty, Color.Empty, Color.FromArgb(back))
                        r.ForeColor = If(foreEmpty, Color.Empty, Color.FromArgb(fore))
                        r.Halign = CType(rd.ReadInt32(), ColumnHalign) : r.Valign = CType(rd.ReadInt32(), ColumnValign)
                        r.Orientation = rd.ReadInt32() : r.WrapText = rd.ReadBoolean()
                        r.FontBold = rd.ReadBoolean() : r.FontItalic = rd.ReadBoolean() : r.FontStrikeThrough = rd.ReadBoolean() : r.FontUnderlined = rd.ReadBoolean()
                        r.FontName = rd.ReadString() : r.FontSize = rd.ReadInt32()
                    Next
                End Using
                If result.BoQTaskBuffer.Length > 0 Then result.CopyRowFields(result.BoQTaskBuffer(0))
            Catch ex As Exception When TypeOf ex Is InvalidDataException OrElse TypeOf ex Is EndOfStreamException
                result.SetSize(1)
                result.BoQTaskBuffer(0).Description = Text.Encoding.UTF8.GetString(Bytes)
                result.Description = result.BoQTaskBuffer(0).Description
            End Try
            Return result
        End Function

        Private Sub CopyRowFields(row As BoQTaskImage)
            For Each f In GetType(BoQTaskImage).GetFields()
                If f.Name <> NameOf(BoQTaskBuffer) Then f.SetValue(Me, f.GetValue(row))
            Next
        End Sub

    End Class

End Namespace
