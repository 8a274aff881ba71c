' Builds C# starter files for macros in namespace QDV_Macro. The type name is the file name with
' spaces removed, so "My Form" becomes MyForm, and other characters are kept as given. GetFormCode
' and GetDesignerCode emit the two halves of one partial Form class: the form half's constructor
' calls InitializeComponent, and only the designer half defines it. Which user API namespace is
' imported depends on apiVersion.
Imports System.Text
Imports Ixdaza.Macro


Namespace CodeGeneration
Friend Class CsharpCodeTemplate
    Inherits CodeTemplate

    Public Sub New(apiVersion As UserApiVersion)
        MyBase.New(apiVersion)
    End Sub

    ''' <summary>
    ''' Each AppendLine ends its line with the environment newline; the class body is two empty
    ''' lines inside tab-indented braces.
    ''' </summary>
    Public Overrides Function GetClassCode(fileName As String) As String
        Dim stringBuilder As New StringBuilder
        stringBuilder.AppendLine("using System;")
        stringBuilder.AppendLine("using System.Windows.Forms;")
        stringBuilder.AppendLine("using System.Collections.Generic;")

        ' Only Api1 imports QDVUserAPI. Every other version, including ones added later, gets
        ' Ixdaza.UserApi.
        Select Case Me.apiVersion
            Case UserApiVersion.Api1
                stringBuilder.AppendLine("using QDVUserAPI;")
            Case Else
                stringBuilder.AppendLine("using Ixdaza.UserApi;")
        End Select
        stringBuilder.AppendLine("")

        stringBuilder.AppendLine("namespace QDV_Macro {")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine(vbTab & "public class " & fileName.Replace(" ", "") & " {")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine(vbTab & "}")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine("}")
        Return stringBuilder.ToString
    End Function

    ''' <summary>
    ''' Declares the components container, and a Dispose override that disposes it only when
    ''' disposing is true and it is not null, before calling base.Dispose. InitializeComponent only
    ''' creates the container. The Form base is repeated from the form half, which the C# partial
    ''' rules allow.
    ''' </summary>
    Public Overrides Function GetDesignerCode(fileName As String) As String
        Dim stringBuilder As New StringBuilder
        stringBuilder.AppendLine("using System.Drawing;")
        stringBuilder.AppendLine("using System.Windows.Forms;")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine("namespace QDV_Macro")
        stringBuilder.AppendLine("{")
        stringBuilder.AppendLine(vbTab & "partial class " & fileName.Replace(" ", "") & " : Form")
        stringBuilder.AppendLine(vbTab & "{")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine(vbTab & vbTab & "private System.ComponentModel.IContainer components = null;")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine(vbTab & vbTab & "protected override void Dispose(bool disposing)")
        stringBuilder.AppendLine(vbTab & vbTab & "{")
        stringBuilder.AppendLine(vbTab & vbTab & vbTab & "if (disposing && (components != null))")
        stringBuilder.AppendLine(vbTab & vbTab & vbTab & "{")
        stringBuilder.AppendLine(vbTab & vbTab & vbTab & vbTab & "components.Dispose();")
        stringBuilder.AppendLine(vbTab & vbTab & vbTab & "}")
        stringBuilder.AppendLine(vbTab & vbTab & vbTab & "base.Dispose(disposing);")
        stringBuilder.AppendLine(vbTab & vbTab & "}")
        stringBuilder.AppendLine(vbTab & vbTab)
        stringBuilder.AppendLine(vbTab & vbTab & "private void InitializeComponent()")
        stringBuilder.AppendLine(vbTab & vbTab & "{")
        stringBuilder.AppendLine(vbTab & vbTab)
        stringBuilder.AppendLine(vbTab & vbTab & vbTab & "this.components = new System.ComponentModel.Container();")
        stringBuilder.AppendLine(vbTab & vbTab & "}")
        stringBuilder.AppendLine(vbTab & "}")
        stringBuilder.AppendLine("}")
        Return stringBuilder.ToString
    End Function

    ''' <summary>
    ''' The constructor name must equal the class name, so both use the same space-stripped file
    ''' name. Its InitializeComponent call is what the CodeDom generator looks for when choosing the
    ''' constructor that receives event wiring.
    ''' </summary>
    Public Overrides Function GetFormCode(fileName As String) As String
        Dim stringBuilder As New StringBuilder
        stringBuilder.AppendLine("using System.Drawing;")
        stringBuilder.AppendLine("using System.Windows.Forms;")
        Select Case Me.apiVersion
            Case Ixdaza.Macro.UserApiVersion.Api1
                stringBuilder.AppendLine("using QDVUserAPI;")
            Case Else
                stringBuilder.AppendLine("using Ixdaza.UserApi;")
        End Select
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine("namespace QDV_Macro")
        stringBuilder.AppendLine("{")
        stringBuilder.AppendLine(vbTab & "public partial class " & fileName.Replace(" ", "") & ": Form")
        stringBuilder.AppendLine(vbTab & "{")
        stringBuilder.AppendLine("")
        stringBuilder.AppendLine(vbTab & vbTab & "public " & fileName.Replace(" ", "") & "()")
        stringBuilder.AppendLine(vbTab & vbTab & "{")
        stringBuilder.AppendLine(vbTab & vbTab & vbTab & "InitializeComponent();")
        stringBuilder.AppendLine(vbTab & vbTab & "}")
        stringBuilder.AppendLine(vbTab & "}")
        stringBuilder.AppendLine("}")
        Return stringBuilder.ToString
    End Function

    ''' <summary>
    ''' Always returns an empty string, so no module content is produced for C#.
    ''' </summary>
    Public Overrides Function GetModuleCode(fileName As String) As String
        Return ""
    End Function
End Class
End Namespace
