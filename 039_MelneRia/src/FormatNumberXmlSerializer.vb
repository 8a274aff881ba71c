' Builds a fixed list of custom number formats for the fr-FR culture, each entry pairing a display
' name, a spreadsheet number-format code and a resource key. Initialize fills the list, writes it
' with XmlSerializer to a per-culture file built from the shared path template, then reads that
' same file back. If the read succeeds, the in-memory list is replaced by the deserialized
' entries. Deserialize can also be called on its own to load a culture's list, and it returns
' Nothing when the file is absent or cannot be read.
Imports SpreadsheetGear
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' This class represent a collection of NumberSpecial class for each culture. Each culture can have a collection of NumberSpecial.
''' </summary>
<Serializable>
Public Class NumberSpecialCollection

    ''' <summary>
    ''' Culture code passed into the file path template; Initialize sets it to fr-FR before writing.
    ''' </summary>
    Public CultureName As String

    ''' <summary>
    ''' Created by the field initializer, so the list exists after either constructor runs,
    ''' including when XmlSerializer builds an instance on read.
    ''' </summary>
    Public NumberSpecials As New List(Of NumberSpecial)

    ''' <summary>
    ''' Path template in the application's base directory; {0} takes the culture code, so fr-FR
    ''' gives FormatNumberSpecial_fr-FR.xml.
    ''' </summary>
    Private Shared ReadOnly C_NUMBER_SPECIAL_FILE As String = System.AppDomain.CurrentDomain.BaseDirectory & "FormatNumberSpecial_{0}.xml"

    Public Sub Initialize()

        'Custom number formats
        CultureName = "fr-FR"
        ' Arguments are display name, format code and resource key; the code 00000 pads to five
        ' digits, so 7501 shows as 07501.
        NumberSpecials.Add(New NumberSpecial("Code postal", "00000", "FORMATCELLS_NUMBERSPECIAL_CODEPOSTAL"))
        ' Bracketed conditions such as [>=3000000000000] pick which semicolon-separated section
        ' applies, so large and smaller values get different digit grouping.
        NumberSpecials.Add(New NumberSpecial("Numéro de sécurité sociale", "[>=3000000000000]#"" ""##"" ""##"" ""##"" ""###"" ""###"" | ""##;#"" ""##"" ""##"" ""##"" ""###"" ""###", "FORMATCELLS_NUMBERSPECIAL_NUMEROSOCIALE"))
        NumberSpecials.Add(New NumberSpecial("Numéro de téléphone", "0#"" ""##"" ""##"" ""##"" ""##", "FORMATCELLS_NUMBERSPECIAL_NUMEROTELEPHONE"))
        NumberSpecials.Add(New NumberSpecial("Numéro de téléphone (Belgique)", "0##-000"" ""00"" ""00", "FORMATCELLS_NUMBERSPECIAL_NUMEROTELEPHONE1"))
        NumberSpecials.Add(New NumberSpecial("Numéro de téléphone (Canada)", "[>=10000000000]#-###-###-###;[>=10000000](###)"" ""###-####;000-0000", "FORMATCELLS_NUMBERSPECIAL_NUMEROTELEPHONE2"))
        NumberSpecials.Add(New NumberSpecial("Numéro de téléphone (Luxembourg)", "##"" ""00"" ""00", "FORMATCELLS_NUMBERSPECIAL_NUMEROTELEPHONE3"))
        NumberSpecials.Add(New NumberSpecial("Numéro de téléphone (Maroc)", "#"" ""00"" ""00"" ""00", "FORMATCELLS_NUMBERSPECIAL_NUMEROTELEPHONE4"))
        NumberSpecials.Add(New NumberSpecial("Numéro de téléphone (Suisse)", "0##""/""000"" ""00"" ""00", "FORMATCELLS_NUMBERSPECIAL_NUMEROTELEPHONE5"))

        ' The write comes first, so each call to Initialize overwrites the file with these
        ' hard-coded entries before reading it.
        Serialize(Me, CultureName)

        'Deserialize
        Dim c As NumberSpecialCollection = Deserialize(CultureName)
        ' Nothing means the file was missing or unreadable; the entries added above are then kept
        ' unchanged.
        If c IsNot Nothing Then
            ' Cleared first so the read-back entries replace the eight added above instead of
            ' doubling them.
            NumberSpecials.Clear()
            For Each numberSpecial As NumberSpecial In c.NumberSpecials
                NumberSpecials.Add(numberSpecial)
            Next
        End If

    End Sub

    Private Shared Sub Serialize(ByVal col As NumberSpecialCollection, ByVal cultName As String)

        ' Create an XmlSerializer for the NumberSpecialCollection type.
        Dim serializer As New XmlSerializer(GetType(NumberSpecialCollection))

        ' Create the TextWriter for serialization.
        Dim writer As StreamWriter
        ' StreamWriter creates or overwrites the file; an I/O error here is not caught and reaches
        ' the caller.
        writer = New StreamWriter(String.Format(C_NUMBER_SPECIAL_FILE, cultName))

        ' Serialize the  object.
        serializer.Serialize(writer, col)
        ' Closing flushes the XML to disk.
        writer.Close()

    End Sub

    Public Shared Function Deserialize(ByVal cultName As String) As NumberSpecialCollection

        ' Checking first lets a missing file return Nothing without raising an exception.
        If File.Exists(String.Format(C_NUMBER_SPECIAL_FILE, cultName)) Then

            Dim filestream As StreamReader = Nothing
            Try

                ' Create an XmlSerializer for the NumberSpecialCollection type.
                Dim serializer As New XmlSerializer(GetType(NumberSpecialCollection))

                'Create the TextReader for deserialization
                filestream = New StreamReader(String.Format(C_NUMBER_SPECIAL_FILE, cultName))

                'Deserialize
                Dim objEmp As NumberSpecialCollection = CType(serializer.Deserialize(filestream), NumberSpecialCollection)

                filestream.Close()
                Return objEmp

            Catch ex2 As Exception
                ' Any read or parse error is swallowed: the reader is closed if it was opened, and
                ' Nothing is returned, the same as for a missing file.
                Try
                    filestream.Close()
                Catch
                End Try
                Return Nothing
            End Try

        End If

        Return Nothing

    End Function

End Class

''' <summary>
''' Represent a number format in LorsaTro
''' </summary>
<Serializable>
Public Class NumberSpecial

    ''' <summary>
    ''' Public fields are what XmlSerializer writes and reads as elements.
    ''' </summary>
    Public FormatName As String
    Public Format As String
    Public ResourceName As String

    Public Sub New(ByVal formatName As String, ByVal format As String, ByVal resourceName As String)
        Me.FormatName = formatName
        Me.Format = format
        Me.ResourceName = resourceName
    End Sub

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create instances on read.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the display name wherever the object is turned into text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return FormatName
    End Function

End Class
