' Rewrites macro source files in place. TransformCode first asks the subclass, through
' IsTranformationRequired, whether any work is needed. It then reads each file, passes the text to
' TransformFileCode, and writes the file back only when the result is non-null and different. Any
' failure is rethrown with the file's name. Subclasses also get two helpers: one collapses
' whitespace, and one replaces the reference entries in the folder's properties XML by removing
' every existing reference row before appending one row per given reference.
Imports System.CodeDom.Compiler
Imports System.IO

Friend MustInherit Class MacroCodeTransformation

   ''' <summary>
   ''' These are the split characters: space, line feed, tab, carriage return, form feed and
   ''' vertical tab.
   ''' </summary>
   Private Shared ReadOnly whitespace As Char() = New Char() _
        {" "c, ChrW(10), ChrW(9), ChrW(13), ChrW(12), ChrW(11)}

   ''' <summary>
   ''' Returns True whenever a transformation was required, even if no file ended up changing; False
   ''' means no file was read or written.
   ''' </summary>
   Public Overridable Function TransformCode(macroFolder As String, codeFiles As IEnumerable(Of String), linkedLibraries As Dictionary(Of String, String), macroLanguage As String, lastCompilerErrors As CompilerErrorCollection) As Boolean
      If Me.IsTranformationRequired(macroFolder, codeFiles, linkedLibraries, macroLanguage, lastCompilerErrors) Then
         For Each codeFile As String In codeFiles
            ' ReSharper disable EmptyGeneralCatchClause
            Try
               Dim code = File.ReadAllText(codeFile)
               Dim transformedCode = Me.TransformFileCode(code, macroLanguage)
               ' A subclass returns Nothing to leave a file alone, and text equal to the original
               ' is not rewritten either.
               If Not (transformedCode Is Nothing OrElse transformedCode.Equals(code)) Then
                  File.WriteAllText(codeFile, transformedCode)
               End If
            Catch ex As Exception
               ' The first failing file stops the loop, and files processed before it keep their
               ' new content.
               Throw New InvalidOperationException(String.Format("Couldn't transform macro code in {0}.", codeFile), ex)
            End Try
            ' ReSharper restore EmptyGeneralCatchClause
         Next
         Return True
      End If
      Return False
   End Function

   Public MustOverride Function IsTranformationRequired(macroFolder As String, codeFiles As IEnumerable(Of String), linkedLibraries As Dictionary(Of String, String), macroLanguage As String, lastCompilerErrors As CompilerErrorCollection) As Boolean

   Protected Shared Function NormalizeWhitespaces(source As String) As String
      ' Runs of whitespace become a single space and the ends are trimmed. For example, "a" + tab
      ' + newline + "  b " becomes "a b", so code that differs only in layout compares equal.
      Return String.Join(" ", source.Split(whitespace, StringSplitOptions.RemoveEmptyEntries))
   End Function

   Protected Shared Sub SaveReferencesToPropertiesFile(macroFolder As String, references As IEnumerable(Of String))
      Dim propsFile As String = Nothing
      ' Only the top-level folder is searched. If several files match, the first one returned is
      ' used; if none match, nothing happens.
      Dim files As String() = Directory.GetFiles(macroFolder, "*.properties.xml", SearchOption.TopDirectoryOnly)
      If files.Length > 0 Then propsFile = files(0)

      If Not propsFile Is Nothing Then
         ' Clearing first keeps reference rows from piling up as duplicates over repeated saves.
         MacroCodeTransformation.ClearReferences(propsFile)
         MacroCodeTransformation.AddReferences(propsFile, references)
      End If
   End Sub

   Private Shared Sub ClearReferences(propsFile As String)
      If String.IsNullOrEmpty(propsFile) = False Then
         Try
            Dim doc As New Xml.XmlDocument()
            ' With no resolver, loading does not fetch external DTDs or entities named in the
            ' file.
            doc.XmlResolver = Nothing

            doc.Load(propsFile)

            ' Reference rows are the MacroData elements whose StartupClass holds the "<REFERENCE>"
            ' marker that AddReferences writes.
            Dim macroDataNodes As Xml.XmlNodeList = doc.SelectNodes("/NewDataSet/MacroData[StartupClass='<REFERENCE>']")
            ' copy list because iterator for macroDataNodes is broken
            Dim nodes As New List(Of Xml.XmlNode)
            For Each node As Xml.XmlNode In macroDataNodes
               nodes.Add(node)
            Next

            For Each node As Xml.XmlNode In nodes
               node.ParentNode.RemoveChild(node)
            Next
            ' A failure while loading or saving leaves the file as it was and is not reported, and
            ' the caller then runs AddReferences regardless.
            doc.Save(propsFile)
         Catch ex As Exception

         End Try
      End If
   End Sub

   Private Shared Sub AddReferences(propFile As String, references As IEnumerable(Of String))
      Try
         ' A missing file returns without error, before any parsing.
         If File.Exists(propFile) = False Then Return

         Dim doc As New Xml.XmlDocument()
         doc.XmlResolver = Nothing
         doc.Load(propFile)
         ' Each new row is appended under the NewDataSet root, with the reference text as
         ' _MacroName and version "0".
         Dim rootNode As Xml.XmlNode = doc.SelectSingleNode("/NewDataSet")
         For Each ref As String In references
            ' <MacroData>
            '  <StartupClass>myalias.dll</StartupClass>
            '  <_MacroName>DocumentFormat.OpenXml.dll</_MacroName>
            '  <MacroVersionNumber>0</MacroVersionNumber>
            '  <MacroComments />
            ' </MacroData>
            Dim elem As Xml.XmlNode = doc.CreateElement("MacroData")
            rootNode.AppendChild(elem)
            Dim newChild As Xml.XmlNode = doc.CreateElement("StartupClass")
            newChild.InnerText = "<REFERENCE>"
            elem.AppendChild(newChild)
            newChild = doc.CreateElement("_MacroName")
            newChild.InnerText = ref
            elem.AppendChild(newChild)
            newChild = doc.CreateElement("MacroVersionNumber")
            newChild.InnerText = "0"
            elem.AppendChild(newChild)
            newChild = doc.CreateElement("MacroComments")
            elem.AppendChild(newChild)
         Next
         ' The document is saved once, after all rows are added, and any failure is reported with
         ' the file's name.
         doc.Save(propFile)
      Catch ex As Exception
         Throw New InvalidOperationException(String.Format("Couldn't save references to {0}.", propFile), ex)
      End Try
   End Sub

   ''' <summary>
   ''' Implementations return the new source text; returning Nothing or the unchanged text leaves
   ''' the file untouched.
   ''' </summary>
   Protected MustOverride Function TransformFileCode(code As String, macroLanguage As String) As String

End Class
