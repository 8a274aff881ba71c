Imports System.Drawing.Printing

''' <summary>
''' The paper sizes of the installed printers, asked once per printer because asking the printer
''' driver is slow.
''' </summary>
Public NotInheritable Class PrinterCache

    Private Shared ReadOnly _paperSizes As New Dictionary(Of String, Dictionary(Of PaperKind, PaperSize))(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly _defaultPaperKinds As New Dictionary(Of String, PaperKind)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The paper sizes the printer offers, one per standard paper kind (custom sizes left out).
    ''' An unknown printer gives an empty list.
    ''' </summary>
    Public Shared Function GetPaperSizesReduced(printerName As String) As Dictionary(Of PaperKind, PaperSize)
        Dim key As String = If(printerName, "")
        SyncLock _paperSizes
            Dim sizes As Dictionary(Of PaperKind, PaperSize) = Nothing
            If _paperSizes.TryGetValue(key, sizes) Then Return sizes
            sizes = New Dictionary(Of PaperKind, PaperSize)
            Try
                Dim settings As New PrinterSettings With {.PrinterName = key}
                If settings.IsValid Then
                    For Each size As PaperSize In settings.PaperSizes
                        If size.Kind <> PaperKind.Custom AndAlso Not sizes.ContainsKey(size.Kind) Then sizes.Add(size.Kind, size)
                    Next
                End If
            Catch
                ' The printer cannot be asked: it offers nothing.
            End Try
            _paperSizes(key) = sizes
            Return sizes
        End SyncLock
    End Function

    ''' <summary>
    ''' The paper kind the printer uses by default; Custom when the printer is unknown.
    ''' </summary>
    Public Shared Function GetDefaultPaperKind(printerName As String) As PaperKind
        Dim key As String = If(printerName, "")
        SyncLock _defaultPaperKinds
            Dim kind As PaperKind
            If _defaultPaperKinds.TryGetValue(key, kind) Then Return kind
            kind = PaperKind.Custom
            Try
                Dim settings As New PrinterSettings With {.PrinterName = key}
                If settings.IsValid Then kind = settings.DefaultPageSettings.PaperSize.Kind
            Catch
            End Try
            _defaultPaperKinds(key) = kind
            Return kind
        End SyncLock
    End Function
End Class
