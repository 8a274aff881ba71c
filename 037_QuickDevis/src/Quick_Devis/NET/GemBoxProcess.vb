Imports System.Globalization
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports QDAPI
Imports QDAPI.Estimate
Imports QDAPI.MdlCommon
Imports MelneRia
Imports Ixdaza.DynamicCompilation
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess
    ''' <summary>
    ''' Default output extension for the generated quotation.
    ''' </summary>
    Private NaturalFileExtension As String = ".docx"
    Private LanguageOfDocument As String = "EN-US"
    Private GlobalVarsDictionary As Dictionary(Of String, String) = Nothing

    Private document As DocumentModel = Nothing
    Private ds As DocumentSettings = Nothing
    Private SomeWBSs As Boolean = False
    Private NbOfPatternWBS As Integer = 0  'Nb paragraphes "Exemple" à enlever en fin d'opération. C'est comme dans les textes WBS.

    Private SettingsFound As Boolean = False
    ''' <summary>
    ''' Fixed capacity of 10001 rows by 6 columns, indexed from PositionInAppendixesArray.
    ''' </summary>
    Private Appendixes(10000, 5) As String
    Private PositionInAppendixesArray As Integer = 0
    Private GlobalErrorWasMet As Boolean = False
    Private WarningMessageSortKeyDisplayed As Boolean = False
    Private GetTrackOfChaptersInAppendixes As Boolean = False
    ''' <summary>
    ''' Bookmark numbering starts at 1000 and counts up from there.
    ''' </summary>
    Private MyOwnBookmark As Integer = 1000 ' c'est mon propre compteur de bookmark dans Word
    Private MyOwnBookmarkText As String = ""
    Private estimate As Estimate
    Private VarcolsMinutes As Dictionary(Of String, QDAPI.ColumnDefiner)
    Private MinutesSheet As SpreadsheetGear.IWorksheet
    Private MinutesOfWBSSheet As SpreadsheetGear.IWorksheet
    Private MinutesValues As SpreadsheetGear.Advanced.Cells.IValues
    Private MinutesofWBSValues As SpreadsheetGear.Advanced.Cells.IValues
    Private DescriptionField As String = ""
    Private GlobalVariablesTable As DataTable = Nothing
    Private UnitField As String = ""
    Private MessageMissingAppendixPosted As Boolean = False
    Private PositionOfAppendixPathFieldWBSColumn As Integer = 0 ' finds out the column index of AppendixPathField
    Private PositionOfAppendixTitleFieldWBSColumn As Integer = 0 ' finds out the column index of AppendixTitleField
    Private BookmarkTable() As String = Nothing
    Private ColLocDescr As Integer = 0
    ''' <summary>
    ''' Nine slots, index 0 to 8, one per heading level 1 to 9.
    ''' </summary>
    Private SharedTableOfSourceHeadings(8) As Style
    Private ClGemBoxInAPI As New clGemBoxForSets

    ''' <summary>
    ''' This must be excecuted first before calling the below variables
    ''' </summary>
    ''' <param name="frm_estimate"></param>
    ''' <remarks></remarks>
    Friend Sub InitializeGemBox(ByVal frm_estimate As frmEstimate)
        ' GemBox.Document needs its license set before any document model is created or loaded, so
        ' this runs first.
        ComponentInfo.SetLicense("GEMBOX-DOCUMENT-LICENSE-KEY")

        Me.frmEstimate = frm_estimate
        estimate = Me.frmEstimate.MatchingEstimate

    End Sub
    ''' <summary>
    ''' Adds the missing "toc 1" to "toc 9" paragraph styles, all based on Normal. Styles the
    ''' document already defines are kept unchanged.
    ''' </summary>
    Private Sub FillTocStyles(styleCollection As StyleCollection)
        ' Set up 'toc *' styles.
        Dim tocParentStyle As ParagraphStyle = CType(styleCollection.GetOrAdd(StyleTemplateType.Normal), ParagraphStyle)

        For index As Integer = 1 To 9
            ' The invariant culture keeps the style name as plain digits whatever the current
            ' culture is.
            Dim tocStyleName As String = "toc " + index.ToString(CultureInfo.InvariantCulture)
            If styleCollection.Contains(tocStyleName) Then _
                Continue For

            Dim tocStyle = New ParagraphStyle(tocStyleName)
            tocStyle.BaseStyle = tocParentStyle
            tocStyle.ParagraphFormat.SpaceAfter = 5.0
            ' Each level is indented 11 points more than the one above, so "toc 1" gets 0 and "toc
            ' 3" gets 22.
            tocStyle.ParagraphFormat.LeftIndentation = 11.0 * (index - 1)
            styleCollection.Add(tocStyle)
        Next index
    End Sub
    ''' <summary>
    ''' Finds the estimate sheet columns whose header in row index 7 matches the appendix path and
    ''' title field names. Case and surrounding spaces are ignored, and the first match wins. A
    ''' field that is not found leaves its position value unchanged.
    ''' </summary>
    Private Sub GetPositionOfWBSAppendixesColumns()
        Dim MainSheet As SpreadsheetGear.Advanced.Cells.IValues = frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets.Item(1)

        Dim FieldsFound As Boolean = False

        If ds.AppendixPathFieldWBS <> "" Then
            FieldsFound = False
            For ColumnIT As Integer = 0 To 255
                If Not IsNothing(MainSheet.Item(7, ColumnIT)) Then
                    If UCase(Trim(MainSheet.Item(7, ColumnIT).Text)) = UCase(Trim(ds.AppendixPathFieldWBS)) Then
                        PositionOfAppendixPathFieldWBSColumn = ColumnIT ' This is the index of the relevant column.
                        FieldsFound = True
                        Exit For
                    End If
                End If
            Next
            If FieldsFound = False Then
                ' One flag covers both fields, so at most one missing-field message is shown per
                ' instance.
                If MessageMissingAppendixPosted = False Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.TemplateReferencesMissing,
                                                      ds.AppendixPathFieldWBS), Microsoft.VisualBasic.MsgBoxStyle.Exclamation, "", 0)
                    MessageMissingAppendixPosted = True
                End If
            End If
        End If

        If ds.AppendixTitleFieldWBS <> "" Then
            FieldsFound = False
            For ColumnIT As Integer = 0 To 255
                If Not IsNothing(MainSheet.Item(7, ColumnIT)) Then
                    If UCase(Trim(MainSheet.Item(7, ColumnIT).Text)) = UCase(Trim(ds.AppendixTitleFieldWBS)) Then
                        PositionOfAppendixTitleFieldWBSColumn = ColumnIT ' This is the index of the relevant column.
                        FieldsFound = True
                        Exit For
                    End If

                End If
            Next
            If FieldsFound = False Then
                If MessageMissingAppendixPosted = False Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.TemplateReferencesMissing,
                                                      ds.AppendixTitleFieldWBS), Microsoft.VisualBasic.MsgBoxStyle.Exclamation, "", 0)
                    MessageMissingAppendixPosted = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This function only works if Independent Settings are not used to compute the ListStyle of a Section
    ''' </summary>
    ''' <param name="Section">Section containing the sought-for Block in its Blocks property</param>
    ''' <param name="BeforeBlock">Index of the Block for which the ListStyle is requested (therefore also it is the ceiling of the indexes of Blocks before the one for which the value of ListStyle is sought;
    ''' indexes of blocks for which ListStyle is sought are less than BeforeBlock </param>
    ''' <returns>ListStyle to be applied to a Paragraph that will be inserted before the Block whose index is BeforeBlock. Nothing if not found</returns>
    ''' <remarks>Only works for Styles (and ListStyles) that cannot be applied through Independent Settings</remarks>
    Private Function GetNumberingRule(ByVal Section As Section, ByVal BeforeBlock As Integer, ByVal HeadingDepth As Integer, ByRef ReturnedStartOfNumbers As Integer) As ListStyle
        ' Heading levels outside 1 to 9 return Nothing with a start level of 0.
        If HeadingDepth < 1 Or HeadingDepth > 9 Then
            ReturnedStartOfNumbers = 0
            Return Nothing
        End If

        Dim lls As ListStyle = Nothing
        Dim tmpLs() As Style = New Style(8) {}
        Dim SecIT As Section
        Dim Bl, NbHead As Integer

        For it As Integer = 0 To 8
            tmpLs(it) = Nothing
        Next
        ' Each level is looked up as "Heading n" and then "heading n". If neither name resolves,
        ' that slot stays Nothing and no paragraph is matched to that level.
        Try
            tmpLs(0) = document.Styles("Heading 1")
        Catch
            Try
                tmpLs(0) = document.Styles("heading 1")
            Catch
            End Try
        End Try
        Try
            tmpLs(1) = document.Styles("Heading 2")
        Catch
            Try
                tmpLs(1) = document.Styles("heading 2")
            Catch
            End Try
        End Try
        Try
            tmpLs(2) = document.Styles("Heading 3")
        Catch
            Try
                tmpLs(2) = document.Styles("heading 3")
            Catch
            End Try
        End Try
        Try
            tmpLs(3) = document.Styles("Heading 4")
        Catch
            Try
                tmpLs(3) = document.Styles("heading 4")
            Catch
            End Try
        End Try
        Try
            tmpLs(4) = document.Styles("Heading 5")
        Catch
            Try
                tmpLs(4) = document.Styles("heading 5")
            Catch
            End Try
        End Try
        Try
            tmpLs(5) = document.Styles("Heading 6")
        Catch
            Try
                tmpLs(5) = document.Styles("heading 6")
            Catch
            End Try
        End Try
        Try
            tmpLs(6) = document.Styles("Heading 7")
        Catch
            Try
                tmpLs(6) = document.Styles("heading 7")
            Catch
            End Try
        End Try
        Try
            tmpLs(7) = document.Styles("Heading 8")
        Catch
            Try
                tmpLs(7) = document.Styles("heading 8")
            Catch
            End Try
        End Try
        Try
            tmpLs(8) = document.Styles("Heading 9")
        Catch
            Try
                tmpLs(8) = document.Styles("heading 9")
            Catch
            End Try
        End Try


        SecIT = Section
        NbHead = 100
        ' Scans backwards through every earlier block, not only up to the first heading. The
        ' strict "<" means the result comes from the shallowest heading level at or under
        ' HeadingDepth, and among equal levels the one nearest BeforeBlock. For example, with
        ' blocks H1, H2, H2 before BeforeBlock and HeadingDepth 2, the result is the H1 list style
        ' with start level 1.
        For Bl = BeforeBlock - 1 To 0 Step -1
            Dim CL As Block = SecIT.Blocks(Bl)

            If CL.ElementType = ElementType.Paragraph Then
                Dim CurrentParagraph As Paragraph = CType(CL, Paragraph)
                Dim ThisLevel As Integer = 100

                If Not IsNothing(CurrentParagraph.ParagraphFormat.Style) Then
                    ' Styles are compared by reference, so only paragraphs that use the document's
                    ' own heading style objects are counted.
                    If CurrentParagraph.ParagraphFormat.Style Is tmpLs(0) Then
                        ThisLevel = 1
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(1) Then
                        ThisLevel = 2
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(2) Then
                        ThisLevel = 3
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(3) Then
                        ThisLevel = 4
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(4) Then
                        ThisLevel = 5
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(5) Then
                        ThisLevel = 6
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(6) Then
                        ThisLevel = 7
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(7) Then
                        ThisLevel = 8
                    ElseIf CurrentParagraph.ParagraphFormat.Style Is tmpLs(8) Then
                        ThisLevel = 9
                    End If
                    If ThisLevel < NbHead And ThisLevel <= HeadingDepth Then
                        NbHead = ThisLevel

                        lls = CurrentParagraph.ListFormat.Style


                    End If

                End If

            End If
        Next

        ' This stays 100 when no qualifying heading precedes BeforeBlock, and the returned list
        ' style is then Nothing.
        ReturnedStartOfNumbers = NbHead
        Return lls
    End Function

    ''' <summary>
    ''' Reads the language of the document from the "General Settings" table of the first section.
    ''' </summary>
    ''' <returns>String containing the language of the Document (2 characters, or 5 characters with a dash in third position)
    ''' or default "EN-US".</returns>
    Private Function GetLanguageOfDocument() As String
        ' Only section 0 is searched. The first table whose first cell reads "General Settings"
        ' settles the result, even when it has no Language row.
        For Each TB As Tables.Table In document.Sections(0).GetChildElements(True, ElementType.Table)
            Dim FirstC As Tables.TableCell = TB.Rows(0).Cells(0)
            ' Untrimmed comparison, so spaces around the title prevent a match.
            If UCase(GetWholeTextInCell(FirstC)) = UCase("General Settings") Then
                ' Rows 0 and 1 are skipped, and the first "Language" row decides.
                For Item As Integer = 2 To TB.Rows.Count - 1
                    If UCase(Trim(GetWholeTextInCell(TB.Rows(Item).Cells(0)))) = UCase("Language") Then
                        Dim CC2 As String = Trim(UCase(GetWholeTextInCell(TB.Rows(Item).Cells(1))))
                        ' The value is returned upper-cased, so "fr" becomes "FR" and "fr-be"
                        ' becomes "FR-BE". Any other length, or a 5-character value without a dash
                        ' in third position, falls back to "EN-US".
                        If Len(CC2) = 2 Then
                            Return CC2
                        ElseIf Len(CC2) = 5 Then
                            If Mid(CC2, 3, 1) = "-" Then
                                Return CC2    'Could be.
                            Else
                                Return "EN-US"    ' UKNOWN
                            End If
                        Else
                            Return "EN-US"    ' UNKNOWN
                        End If
                    End If

                Next
                Return "EN-US"
            End If
        Next
        Return "EN-US"    ' Returns "EN-US" if not found
    End Function
End Class
End Namespace
