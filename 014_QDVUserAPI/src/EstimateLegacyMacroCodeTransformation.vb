' Rewrites VB.NET macro source in which the statement Es.CurrentWBS.Estimate = Es.CurrentEstimate
' stands alone on a line. IsTranformationRequired decides whether to run by scanning the last
' compile's errors for text mentioning QDAPI.Estimate. TransformFileCode then replaces each
' matching line with a commented block that calls Es.RefreshAll().
Imports System.CodeDom.Compiler

Friend Class EstimateLegacyMacroCodeTransformation
    Inherits MacroCodeTransformation

#Region "Constant"

    ''' <summary>
    ''' Stored already whitespace-normalized, so each source line, normalized the same way, can be
    ''' compared to it directly.
    ''' </summary>
    Private Shared ReadOnly WRONG_LINE As String = MacroCodeTransformation.NormalizeWhitespaces("Es.CurrentWBS.Estimate = Es.CurrentEstimate")

#End Region

#Region "Public methods"

    Public Overrides Function IsTranformationRequired(ByVal macroFolder As String,
                                                      ByVal codeFiles As IEnumerable(Of String),
                                                      ByVal linkedLibraries As Dictionary(Of String, String),
                                                      ByVal macroLanguage As String,
                                                      ByVal lastCompilerErrors As CompilerErrorCollection) As Boolean
        ' Returns True on the first error whose text contains the substring; an empty collection
        ' gives False.
        For Each err As CompilerError In lastCompilerErrors
            If err.ErrorText.Contains("QDAPI.Estimate") Then
                Return True
            End If
        Next err
        Return False
    End Function

#End Region

#Region "Private methods"

    'Transforms the Es.CurrentWBS.Estimate = Es.CurrentEstimate --> Es.RefreshAll
    Protected Overrides Function TransformFileCode(ByVal code As String, ByVal macroLanguage As String) As String
        Dim changed As Boolean = False
        If macroLanguage = "VB.NET" Then
            If Not code Is Nothing Then
                ' CRLF is converted before lone CR, so a CRLF pair becomes one LF rather than two;
                ' for example "a" CRLF "b" CR "c" splits into three lines.
                code = code.Replace(vbCrLf, vbLf)
                code = code.Replace(vbCr, vbLf)
                Dim lines() As String = code.Split(New String() {vbLf}, StringSplitOptions.None)
                For i As Integer = 0 To lines.Length - 1
                    ' The third argument True makes the comparison case-insensitive, so
                    ' differences in casing or spacing still match.
                    If String.Compare(MacroCodeTransformation.NormalizeWhitespaces(lines(i)), WRONG_LINE, True) = 0 Then
                        Dim fix As String = "' **** This is automatically fixed code. The original code was:"
                        fix &= vbCrLf & "'   " & lines(i)
                        fix &= vbCrLf & "Es.RefreshAll()"
                        fix &= vbCrLf & "' **** End of fixed code"
                        lines(i) = fix
                        changed = True
                    End If
                Next i
                If changed Then
                    ' Rejoins with CRLF, so the returned text uses CRLF everywhere, even where the
                    ' input used LF or CR alone.
                    code = String.Join(vbCrLf, lines)
                End If
            End If
        End If
        ' Nothing is returned for another language, for Nothing code, or when no line matched,
        ' never the unchanged text.
        If changed Then
            Return code
        Else
            Return Nothing
        End If
    End Function

#End Region
End Class
