Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.CSharp.Syntax

Namespace CodeAnalysis
Partial Class RoslynCsHelper

    ''' <summary>
    ''' The dotted text of a C# name, without trivia: "System.Collections.Generic" for a using
    ''' directive, "List&lt;string&gt;" for a generic name, "global::System" for an alias-qualified
    ''' name. Nothing gives an empty string.
    ''' </summary>
    Public Shared Function GetIdentifierName(ByVal name As NameSyntax) As String
        If name Is Nothing Then Return String.Empty

        Dim qualified As QualifiedNameSyntax = TryCast(name, QualifiedNameSyntax)
        If qualified IsNot Nothing Then
            Return GetIdentifierName(qualified.Left) & "." & GetIdentifierName(qualified.Right)
        End If

        Dim aliasQualified As AliasQualifiedNameSyntax = TryCast(name, AliasQualifiedNameSyntax)
        If aliasQualified IsNot Nothing Then
            Return aliasQualified.Alias.Identifier.Text & "::" & GetIdentifierName(aliasQualified.Name)
        End If

        Dim generic As GenericNameSyntax = TryCast(name, GenericNameSyntax)
        If generic IsNot Nothing Then
            Dim arguments As New List(Of String)
            For Each argument As TypeSyntax In generic.TypeArgumentList.Arguments
                arguments.Add(argument.ToString().Trim())
            Next
            Return String.Format("{0}<{1}>", generic.Identifier.Text, String.Join(", ", arguments))
        End If

        Dim simple As SimpleNameSyntax = TryCast(name, SimpleNameSyntax)
        If simple IsNot Nothing Then
            Return simple.Identifier.Text
        End If

        Return name.ToString().Trim()
    End Function

End Class
End Namespace
