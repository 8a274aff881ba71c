' Fills a list view with find-references results from Roslyn and reports which row the user
' double-clicks. There are two FillReferences overloads. One takes a node list whose first node is
' the definition. The other takes ReferencedSymbol results and gives each definition a bold header
' row followed by its sorted locations. Every row's Tag holds a SyntaxErrorInFile with the file
' name, position and range, and a double-click passes that object on through SymbolResultSelected.
' The bold font is created once on first use and disposed with the control.
#Region "QDV Editor: SymbolResultsList"
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.FindSymbols
Imports System.ComponentModel
Imports System.Windows.Forms

Friend Class SymbolResultsList

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Class SymbolResultEventArgs
        Inherits EventArgs

        Public Property SymbolInfo As ISyntaxErrorInFile
    End Class

    Public Event SymbolResultSelected As EventHandler(Of SymbolResultEventArgs)

    ''' <summary>
    ''' Created from the first bold header item's font and reused by all later headers. It is
    ''' released in the Disposed handler.
    ''' </summary>
    Private _boldFont As Drawing.Font

    Private Sub SymbolResultsList_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        If _boldFont IsNot Nothing Then
            _boldFont.Dispose()
            _boldFont = Nothing
        End If
    End Sub

    Public Sub Clear()
        ListView1.Items.Clear()
    End Sub

    Public Sub AppendSymbol(ByVal node As SyntaxNode, ByVal macroId As String)

        Dim lineSpan As FileLinePositionSpan = node.SyntaxTree.GetLineSpan(node.Span)

        Dim lineNo As Integer = lineSpan.StartLinePosition.Line

        Dim fileName As String = IO.Path.GetFileName(lineSpan.Path)
        ' Only the displayed name loses the "<macroId>." prefix. For example, "M1" turns
        ' "M1.Module.vb" into "Module.vb". The FileName stored in the tag further down keeps the
        ' full name.
        If Not String.IsNullOrEmpty(macroId) Then
            Dim macroIdDot As String = $"{macroId}."
            If fileName.StartsWith(macroIdDot) Then
                fileName = fileName.Substring(macroIdDot.Length)
            End If
        End If

        Dim syntaxErrorInFile As New SyntaxErrorInFile()
        ' The arguments are start column, start line, end column and end line, all zero-based as
        ' Roslyn reports them.
        Dim range As New Veldevik.Common.Range(lineSpan.StartLinePosition.Character,
                             lineNo, lineSpan.EndLinePosition.Character, lineSpan.EndLinePosition.Line)

        syntaxErrorInFile.Description = node.SyntaxTree.GetText().Lines(lineNo).ToString().Trim()
        syntaxErrorInFile.Position = New Point(lineSpan.StartLinePosition.Character, lineNo)
        syntaxErrorInFile.Range = range
        syntaxErrorInFile.FileName = IO.Path.GetFileName(lineSpan.Path)

        Dim s = $"{fileName} - ({syntaxErrorInFile.Position.Y}, {syntaxErrorInFile.Position.X}): {syntaxErrorInFile.Description}"
        Dim errorDescription = $"    {s}"
        Dim item = New ListViewItem(errorDescription)
        item.ToolTipText = s

        item.Tag = syntaxErrorInFile
        ListView1.Items.Add(item)
        ' A width of -2 makes WinForms resize the column to fit both its header and its contents
        ' after each row is added.
        ColumnHeader1.Width = -2
        ListView1.ShowItemToolTips = False

    End Sub

    ''' <summary>
    ''' Same row layout as the node overload. Locations that are not in source, such as metadata,
    ''' are skipped because they have no file line span or source text.
    ''' </summary>
    Public Sub AppendSymbol(refLocation As ReferenceLocation, ByVal macroId As String)
        If Not refLocation.Location.IsInSource Then
            Return
        End If
        Dim lineSpan As FileLinePositionSpan = refLocation.Location.GetLineSpan()

        Dim lineNo As Integer = lineSpan.StartLinePosition.Line

        Dim fileName As String = IO.Path.GetFileName(lineSpan.Path)
        If Not String.IsNullOrEmpty(macroId) Then
            Dim macroIdDot As String = $"{macroId}."
            If fileName.StartsWith(macroIdDot) Then
                fileName = fileName.Substring(macroIdDot.Length)
            End If
        End If

        Dim syntaxErrorInFile As New SyntaxErrorInFile()
        Dim range As New Veldevik.Common.Range(lineSpan.StartLinePosition.Character,
                             lineNo, lineSpan.EndLinePosition.Character, lineSpan.EndLinePosition.Line)

        syntaxErrorInFile.Description = refLocation.Location.SourceTree.GetText().Lines(lineNo).ToString().Trim()
        syntaxErrorInFile.Position = New Point(lineSpan.StartLinePosition.Character, lineNo)
        syntaxErrorInFile.Range = range
        syntaxErrorInFile.FileName = IO.Path.GetFileName(lineSpan.Path)

        Dim s = $"{fileName} - ({syntaxErrorInFile.Position.Y}, {syntaxErrorInFile.Position.X}): {syntaxErrorInFile.Description}"
        Dim errorDescription = $"    {s}"
        Dim item = New ListViewItem(errorDescription)
        item.ToolTipText = s

        item.Tag = syntaxErrorInFile
        ListView1.Items.Add(item)
        ColumnHeader1.Width = -2
        ListView1.ShowItemToolTips = False

    End Sub

    ''' <summary>
    ''' Header row for node-based results. It shows the node's trimmed source line followed by the
    ''' localized reference count text. Unlike the symbol header, it uses the normal font and has no
    ''' indent or file prefix.
    ''' </summary>
    Private Sub AppendReferencedSymbol(ByVal node As SyntaxNode, refsCount As Integer, ByVal macroId As String)

        Dim lineSpan As FileLinePositionSpan = node.SyntaxTree.GetLineSpan(node.Span)

        Dim lineNo As Integer = lineSpan.StartLinePosition.Line

        Dim fileName As String = IO.Path.GetFileName(lineSpan.Path)
        If Not String.IsNullOrEmpty(macroId) Then
            Dim macroIdDot As String = $"{macroId}."
            If fileName.StartsWith(macroIdDot) Then
                fileName = fileName.Substring(macroIdDot.Length)
            End If
        End If

        Dim syntaxErrorInFile As New SyntaxErrorInFile()
        Dim range As New Veldevik.Common.Range(lineSpan.StartLinePosition.Character,
                             lineNo, lineSpan.EndLinePosition.Character, lineSpan.EndLinePosition.Line)

        syntaxErrorInFile.Description = node.SyntaxTree.GetText().Lines(lineNo).ToString().Trim()
        syntaxErrorInFile.Position = New Point(lineSpan.StartLinePosition.Character, lineNo)
        syntaxErrorInFile.Range = range
        syntaxErrorInFile.FileName = IO.Path.GetFileName(lineSpan.Path)
        ' The count text is read from this control's resources under "NrOfReferences", and
        ' refsCount fills its {0} placeholder.
        Dim componentResourceManager = New ComponentResourceManager(GetType(SymbolResultsList))
        Dim refs As String = String.Format(componentResourceManager.GetString("NrOfReferences"), refsCount)

        Dim s = $"{syntaxErrorInFile.Description} {refs}"
        Dim errorDescription = s
        Dim item = New ListViewItem(errorDescription)
        item.ToolTipText = s

        item.Tag = syntaxErrorInFile
        ListView1.Items.Add(item)
        ColumnHeader1.Width = -2
        ListView1.ShowItemToolTips = False

    End Sub

    ''' <summary>
    ''' Bold header row for a symbol definition. The symbol is shown in the short error-message
    ''' display format: the Visual Basic format for Visual Basic symbols, and the C# format for any
    ''' other language. The reference count text follows it.
    ''' </summary>
    Private Sub AppendReferencedSymbol(ByVal symbol As Microsoft.CodeAnalysis.ISymbol, refsCount As Integer, ByVal macroId As String)

        ' Only the first declaration location supplies the row's position, even when the symbol is
        ' declared in several places.
        Dim loc = symbol.Locations.FirstOrDefault()
        Dim syntaxErrorInFile As New SyntaxErrorInFile()

        Dim errorDescription As String = Nothing
        Select Case symbol.Language
            Case LanguageNames.VisualBasic
                errorDescription = String.Format("{0}", symbol.ToDisplayString(SymbolDisplayFormat.VisualBasicShortErrorMessageFormat))
            Case Else
                errorDescription = String.Format("{0}", symbol.ToDisplayString(SymbolDisplayFormat.CSharpShortErrorMessageFormat))
        End Select

        ' Position, range and file name are set only for a source location. A symbol from metadata
        ' gets only a description, so its tag has no file.
        If loc.IsInSource Then
            Dim lineSpan As FileLinePositionSpan = loc.GetLineSpan()
            Dim lineNo As Integer = lineSpan.StartLinePosition.Line

            Dim fileName As String = IO.Path.GetFileName(lineSpan.Path)
            If Not String.IsNullOrEmpty(macroId) Then
                Dim macroIdDot As String = $"{macroId}."
                If fileName.StartsWith(macroIdDot) Then
                    fileName = fileName.Substring(macroIdDot.Length)
                End If
            End If

            Dim range As Veldevik.Common.Range = Nothing
            range = New Veldevik.Common.Range(lineSpan.StartLinePosition.Character,
                                              lineNo, lineSpan.EndLinePosition.Character, lineSpan.EndLinePosition.Line)


            syntaxErrorInFile.Description = errorDescription
            syntaxErrorInFile.Position = New Point(lineSpan.StartLinePosition.Character, lineNo)
            syntaxErrorInFile.Range = range

            syntaxErrorInFile.FileName = IO.Path.GetFileName(lineSpan.Path)
        Else
            syntaxErrorInFile.Description = errorDescription
        End If
        Dim componentResourceManager = New ComponentResourceManager(GetType(SymbolResultsList))
        Dim refs As String = String.Format(componentResourceManager.GetString("NrOfReferences"), refsCount)

        Dim s = $"{syntaxErrorInFile.Description} {refs}"
        errorDescription = s
        Dim item = New ListViewItem(errorDescription)
        item.ToolTipText = s

        item.Tag = syntaxErrorInFile
        If _boldFont Is Nothing Then
            _boldFont = New Drawing.Font(item.Font, Drawing.FontStyle.Bold)
        End If
        item.Font = _boldFont
        ListView1.Items.Add(item)
        ColumnHeader1.Width = -2
        ListView1.ShowItemToolTips = False

    End Sub

    ''' <summary>
    ''' The first node is treated as the definition and the rest as its references, so the header
    ''' count is nodes.Count - 1. For example, [A, A, B, C] becomes [A, B, C], the header shows 2,
    ''' and rows for B and C follow. An empty list only clears the view.
    ''' </summary>
    Public Sub FillReferences(refs As IList(Of SyntaxNode), ByVal macroId As String)
        Clear()
        If refs.Count = 0 Then
            Return
        End If
        Dim nodes As New List(Of SyntaxNode)(refs)
        ' Removes a second entry that is the same node object as the first, so the definition is
        ' not counted as its own reference.
        If nodes.Count > 1 AndAlso nodes(0) Is nodes(1) Then
            nodes.RemoveAt(1)
        End If

        AppendReferencedSymbol(nodes(0), nodes.Count - 1, macroId)
        If nodes.Count > 1 Then
            For i As Integer = 1 To nodes.Count - 1
                ' For [A, A, A], one copy was removed above and the copy left at index 1 is
                ' skipped here, so only the header row appears, with count 1.
                If i = 1 AndAlso nodes(i) Is nodes(0) Then
                    Continue For
                End If
                AppendSymbol(nodes(i), macroId)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Each symbol's header count is its total number of locations, including any outside source,
    ''' even though AppendSymbol shows no row for those.
    ''' </summary>
    Public Sub FillReferences(refs As IList(Of ReferencedSymbol), ByVal macroId As String)
        Clear()
        For Each referencedSymbol In refs
            AppendReferencedSymbol(referencedSymbol.Definition, referencedSymbol.Locations.Count, macroId)
            ' The sort key is the lowercase file name plus the line padded to eight digits, so
            ' text order matches line order. For example, "main.vb|00000009" sorts before
            ' "main.vb|00000010". Locations outside source get an empty key and sort first.
            Dim list = New List(Of ReferenceLocation)(referencedSymbol.Locations.OrderBy(Function(refLocation) As String
                                                                                             If Not refLocation.Location.IsInSource Then
                                                                                                 Return ""
                                                                                             End If
                                                                                             Dim lineSpan As FileLinePositionSpan = refLocation.Location.GetLineSpan()
                                                                                             Dim lineNo As Integer = lineSpan.StartLinePosition.Line

                                                                                             Dim fileName As String = IO.Path.GetFileName(lineSpan.Path).ToLower()
                                                                                             Return $"{fileName}|{lineNo:00000000}"
                                                                                         End Function))
            For Each refLocation In list
                AppendSymbol(refLocation, macroId)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Raises SymbolResultSelected with the tag of the first selected row. If no row is selected,
    ''' indexing SelectedItems throws, and the empty Catch means nothing is raised.
    ''' </summary>
    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.SelectedItems(0) Is Nothing Then
                Return
            End If
            Dim errorInFile As ISyntaxErrorInFile = TryCast(ListView1.SelectedItems(0).Tag, ISyntaxErrorInFile)

            Dim resEvent As New SymbolResultEventArgs()
            resEvent.SymbolInfo = errorInFile
            RaiseEvent SymbolResultSelected(Me, resEvent)

        Catch ex As Exception
        End Try
    End Sub

End Class
#End Region
