''' <summary>
''' Holds an article row as an ID plus a field map, and combines several macro code transformations
''' into one that runs each child in list order. The composite's TransformCode calls every child
''' even after one reports a change, because it joins results with Or rather than OrElse, and
''' returns True if any child did.
''' </summary>
<System.Obsolete("Use Qdv.UserApi.IArticleInfo instead.")>
Public Class QdvArticleInfo
    Implements Ixdaza.UserApi.IArticleInfo

    Public ReadOnly Property RowID As Long Implements Ixdaza.UserApi.IArticleInfo.RowID
    ''' <summary>
    ''' The initializer's empty dictionary is replaced by the constructor argument, which is stored
    ''' by reference.
    ''' </summary>
    Public ReadOnly Property Fields As IDictionary(Of String, Object) = New Dictionary(Of String, Object) Implements Ixdaza.UserApi.IArticleInfo.Fields

    Friend Sub New(rowId As Long, ByVal fields As IDictionary(Of String, Object))
        Me._RowID = rowId
        Me._Fields = fields
    End Sub


End Class

Friend Class CompositeMacroCodeTransformation
    Inherits MacroCodeTransformation


#Region "Properties"

    ''' <summary>
    ''' The property is read-only but the list is not; callers add children before TransformCode
    ''' runs.
    ''' </summary>
    Public ReadOnly Property Transformations As IList(Of MacroCodeTransformation) = New List(Of MacroCodeTransformation)

#End Region

#Region "TransformCode"

    Public Overrides Function TransformCode(macroFolder As String, codeFiles As System.Collections.Generic.IEnumerable(Of String), linkedLibraries As System.Collections.Generic.Dictionary(Of String, String), macroLanguage As String, lastCompilerErrors As System.CodeDom.Compiler.CompilerErrorCollection) As Boolean
        Dim res As Boolean = False
        For Each transf As MacroCodeTransformation In Me.Transformations
            res = res Or transf.TransformCode(macroFolder, codeFiles, linkedLibraries, macroLanguage, lastCompilerErrors)
        Next
        Return res
    End Function

    Public Overrides Function IsTranformationRequired(macroFolder As String, _
                                                      codeFiles As System.Collections.Generic.IEnumerable(Of String), _
                                                      linkedLibraries As System.Collections.Generic.Dictionary(Of String, String), _
                                                      macroLanguage As String, _
                                                      lastCompilerErrors As System.CodeDom.Compiler.CompilerErrorCollection) As Boolean
        ' Always True, so callers never skip the composite; the children's own
        ' IsTranformationRequired is not consulted here.
        Return True
    End Function



#End Region

#Region "TransformFileCode"
    ''' <summary>
    ''' Per-file work belongs to the children, so this returns Nothing.
    ''' </summary>
    Protected Overrides Function TransformFileCode(code As String, macroLanguage As String) As String
        Return Nothing
    End Function
#End Region


End Class
