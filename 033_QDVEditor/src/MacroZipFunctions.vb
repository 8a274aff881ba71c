''' <summary>
''' Packing of macro files into a macro package (.QDVMACRO, a zip), with the zip component the
''' macro project also extracts packages with.
''' </summary>
Friend Module MacroZipFunctions

    ''' <summary>
    ''' Packs the files matching FilesToCompress (a file name or a wildcard pattern, e.g.
    ''' "...\MACRO1234.*.*") into a new archive DestinationZipArchive; TempDirectory is the working
    ''' folder of the zip component. Returns 0 when the archive was written, 1 when no file matched,
    ''' 2 on an error.
    ''' </summary>
    Public Function CompressFiles2(FilesToCompress As String, DestinationZipArchive As String, TempDirectory As String) As Integer
        Dim Zip As Chilkat.Zip = Nothing
        Try
            Zip = New Chilkat.Zip()
            If Not String.IsNullOrEmpty(TempDirectory) Then Zip.TempDir = TempDirectory
            If Not Zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE") Then
                Debug.Print(Zip.LastErrorText)
                Return 2
            End If
            If Not Zip.NewZip(DestinationZipArchive) Then
                Debug.Print(Zip.LastErrorText)
                Return 2
            End If
            If Not Zip.AppendFiles(FilesToCompress, False) Then
                Debug.Print(Zip.LastErrorText)
                Return 1
            End If
            If Not Zip.WriteZipAndClose() Then
                Debug.Print(Zip.LastErrorText)
                Return 2
            End If
            Return 0
        Catch ex As Exception
            Debug.Print(ex.Message)
            Return 2
        Finally
            If Zip IsNot Nothing Then Zip.Dispose()
        End Try
    End Function

End Module
