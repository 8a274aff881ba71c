' Builds a table of contents in a GemBox document and defines the heading record, option enums and
' bookmark/workbook structures the report process uses. FillToc walks the headings collection and,
' for each heading with text, adds to the toc one paragraph. That paragraph holds a bookmark
' hyperlink made of the heading text, a tab and a PageRef field aimed at the same bookmark. Each
' entry's paragraph style comes from AssignTOCstyles, which reuses or creates a "toc N" style in
' the same document. The toc field must already be set before FillToc runs.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports GemBox.Document

Namespace Quick_Devis.NET
Partial Class GemBoxProcess

    Partial Friend NotInheritable Class TocBuilder

        Private ReadOnly document As DocumentModel
        Private toc As TableOfEntries


        ''' <summary>
        ''' Headings whose Text is Nothing or empty are skipped, so they get no entry. Entries are
        ''' appended in the order the headings collection yields them.
        ''' </summary>
        Private Sub FillToc()
            For Each headingItem As Heading In headings
                If Not String.IsNullOrEmpty(headingItem.Text) Then
                    Dim pageField As Field = Nothing
                    ' InlineAssignHelper stores the new PageRef field in pageField while the
                    ' inline array is being built, which is why pageField is no longer Nothing
                    ' below.
                    Dim tocEntry As Hyperlink = New Hyperlink(Me.document, headingItem.BookmarkName, New Inline() {
                        New Run(Me.document, headingItem.Text),
                        New SpecialCharacter(Me.document, SpecialCharacterType.Tab),
                        InlineAssignHelper(pageField, New Field(Me.document, FieldType.PageRef, headingItem.BookmarkName))}) With {
                        .IsBookmarkLink = True
                    }
                    ' Gives the PageRef field a result text of "1", so the entry shows a number
                    ' until the field is recomputed.
                    Call pageField.ResultInlines.Add(New Run(Me.document, "1"))

                    ' Display TOC heading as specified in the field instruction.
                    Dim format As ParagraphFormat = New ParagraphFormat()
                    ' The level goes through an invariant-culture string and back to Integer. A
                    ' level of 2 yields 2 and the style "toc 2".
                    format.Style = AssignTOCstyles(CInt(headingItem.Level.ToString(CultureInfo.InvariantCulture)))

                    Dim renderTocEntry As Paragraph = New Paragraph(Me.document, tocEntry) With {
                        .ParagraphFormat = format
                    }

                    Call Me.toc.Entries.Add(renderTocEntry)
                    ' The default tab is added only when neither the paragraph's own format nor
                    ' its style defines tab stops, so styles that already have tabs keep them.
                    If renderTocEntry.ParagraphFormat.Tabs.Count = 0 AndAlso renderTocEntry.ParagraphFormat.Style.ParagraphFormat.Tabs.Count = 0 Then
                        ' A right-aligned stop at 450.8 with a dot leader pushes the page number
                        ' to the right margin, with dots after the heading text.
                        renderTocEntry.ParagraphFormat.Tabs.Add(New TabStop(450.8, TabStopAlignment.Right, TabStopLeader.Dot))
                    End If
                End If
            Next headingItem
        End Sub

        ''' <summary>
        ''' Returns the "toc N" paragraph style, creating it with an empty ParagraphFormat on first
        ''' use so later calls for the same level reuse it. Level 3 gives "toc 3". An existing style
        ''' of that name that is not a ParagraphStyle makes the CType cast throw.
        ''' </summary>
        Private Function AssignTOCstyles(TocLevel As Integer) As Style
            Dim ParaStyle As ParagraphStyle = Nothing
            Dim StyleName As String = "toc " & TocLevel.ToString(CultureInfo.InvariantCulture)
            If document.Styles.Contains(StyleName) Then
                ParaStyle = CType(document.Styles.Item(StyleName), ParagraphStyle)
            Else
                Dim newStyle = New ParagraphStyle(StyleName)
                Dim paraFormat As New ParagraphFormat
                newStyle.ParagraphFormat = paraFormat
                document.Styles.Add(newStyle)
                ParaStyle = CType(document.Styles.Item(StyleName), ParagraphStyle)
            End If
            Return ParaStyle
        End Function

        ''' <summary>
        ''' Assigns value to target and returns it, so an object can be both stored in a variable
        ''' and used inside a larger expression.
        ''' </summary>
        Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, value As T) As T
            target = value
            Return value
        End Function

    End Class

    ''' <summary>
    ''' Paragraph and Level can be set only through the constructor, while BookmarkName and Text
    ''' stay writable afterwards.
    ''' </summary>
    Friend NotInheritable Class Heading

        ' Paragraph that contains heading.
        Private m_Paragraph As Paragraph
        ' Name of the bookmark inside paragraph.
        Private m_BookmarkName As String
        ' Text of heading.
        Private m_Text As String

        ' Level of heading.
        Private m_Level As Integer

        Public Property Paragraph() As Paragraph
            Get
                Return Me.m_Paragraph
            End Get
            Private Set(ByVal value As Paragraph)
                Me.m_Paragraph = value
            End Set
        End Property
        Public Property BookmarkName() As String
            Get
                Return Me.m_BookmarkName
            End Get
            Set(ByVal value As String)
                Me.m_BookmarkName = value
            End Set
        End Property
        Public Property Text() As String
            Get
                Return Me.m_Text
            End Get
            Set(ByVal value As String)
                Me.m_Text = value
            End Set
        End Property

        Public Property Level() As Integer
            Get
                Return Me.m_Level
            End Get
            Private Set(value As Integer)
                Me.m_Level = value
            End Set
        End Property

        Public Sub New(ByVal paragraph As Paragraph, bookmarkName As String, text As String, level As Integer)
            Me.Paragraph = paragraph
            Me.BookmarkName = bookmarkName
            Me.Text = text
            Me.Level = level
        End Sub
    End Class

    'Cette enum équivalent au ComboBox de la colonne C1. Les deux doivent être propres à chaque projet
    Public Enum IncludeDocumentsValues
        ''' <summary>
        ''' The values are not contiguous: 2 is unused, so casts from stored numbers must match
        ''' these exact codes.
        ''' </summary>
        None = 0 'do not put any documents in the PDF file
        Wbs = 1 ' include the WBS
        Minutes = 3 ' include group minutes
        WbsAndMinutes = 4 ' include both, WBS and minutes
    End Enum

    Public Enum NumberInChapters
        None = 0
        Bullet = 1
        DecimalNumber = 2
        LowerLetter = 3
        LowerRoman = 4
        UpperLetter = 5
        UpperRoman = 6
    End Enum

    Public Enum OutputFormat
        None = 0
        WordDocx = 1
        WordDocm = 2
        Pdf = 3
        Xps = 4
    End Enum

    Public Enum ShouldExpandGroups
        FollowMainSettings = 0
        ExpandGroups = 1
        CollapseGroups = 2
    End Enum

    Public Enum SortAppenixes
        No = 0
        Ascending = 1
        Descending = 2
        ''' <summary>
        ''' None is an alias of No, so both compare equal and share the value 0.
        ''' </summary>
        None = No
    End Enum


    'Cette enum équivalent au ComboBox de la colonne C5. Les deux doivent être propres à chaque projet
    Public Enum IncludeMinutesValues
        No = 0
        All = 1
        Groups = 2
    End Enum

    Public Enum RequestedCalculation
        None = 0
        Costs = 1
        SellingPrices = 2
    End Enum

    Public Enum RemoveBorders
        None = 0
        All = 1
        InsideHorizontal = 2
        InsideVertical = 3
        InsideBoth = 4
    End Enum

    Public Enum ProceedWithBookmarks
        First = 0
        Last = 1
    End Enum

    Public Enum AreaOfWBS
        Core = 0
        Options = 1
    End Enum

    Public Structure BmkInsert
        Public VariableName As String
        Public VariableValue As String
        Public BookmarkName As String
        Public FullFileName As String
    End Structure

    ''' <summary>
    ''' Same bookmark and variable fields as BmkInsert, without a file name.
    ''' </summary>
    Public Structure BmkRemove
        Public VariableName As String
        Public VariableValue As String
        Public BookmarkName As String
    End Structure

    ''' <summary>
    ''' Pairs a workbook and name with a target bookmark, page-fit and row-height flags, and a
    ''' variable name/value pair.
    ''' </summary>
    Public Structure SourceWorkbooks
        Public Workbook As String
        Public Name As String
        Public BookmarkName As String
        Public FitToPage As Boolean
        Public AdjustRowHeight As Boolean
        Public VariableName As String
        Public VariableValue As String
    End Structure

End Class
End Namespace
