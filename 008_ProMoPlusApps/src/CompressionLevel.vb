''' <summary>
''' Level asked of ZipUtility.NewZip for the packages ProMo+ publishes; it is passed as NewZip's
''' last argument, whose default is 4.
''' </summary>
Public Enum CompressionLevel
    Ultra = 4
End Enum
