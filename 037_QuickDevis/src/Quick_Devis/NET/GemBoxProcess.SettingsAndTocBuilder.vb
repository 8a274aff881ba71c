Option Strict Off

Imports QDAPI
Imports GemBox.Document
Imports GemBox.Document.Tables
Imports System.Threading
Imports System.Globalization
Imports SpreadsheetGear


Namespace Quick_Devis.NET
Partial Friend Class GemBoxProcess


    ''' <summary>
    ''' The table must have at least one row; an empty table makes the index -1 and the lookup
    ''' throws. Only the last row is counted, so merged or ragged rows above it are not reflected.
    ''' </summary>
    Private Function GetColumnCountOfLastRow(ByVal MyTable As GemBox.Document.Tables.Table) As Integer
        Return MyTable.Rows(MyTable.Rows.Count - 1).Cells.Count
    End Function

    Private Function GetBlankSheet() As IWorksheet
        ' The workbook uses the application's culture so that number formats and separators follow
        ' the UI locale.
        Return SpreadsheetGear.Factory.GetWorkbook(New CultureInfo(My.Application.Culture.Name)).Worksheets(0)
    End Function

    ''' <summary>
    ''' Builds a scratch sheet whose first row carries one number format per minutes column, in the
    ''' same order as ds.PatternMinutes.Fields.
    ''' </summary>
    Private Function GetAndFormatMinutesSheet() As IWorksheet
        Dim sheet As IWorksheet = SpreadsheetGear.Factory.GetWorkbook(New CultureInfo(My.Application.Culture.Name)).Worksheets(0)
        With ds.PatternMinutes
            ' Fields and ColumnID are sized together by PatternForMinutes.RedimFields, so index i
            ' refers to the same column in both arrays.
            For i As Integer = 0 To .Fields.Count - 1
                Dim columnId As String = .ColumnID(i)
                ' Columns with no definer in VarcolsMinutes keep the sheet's default number
                ' format.
                If VarcolsMinutes.ContainsKey(columnId) Then
                    Dim column As QDAPI.ColumnDefiner = VarcolsMinutes(columnId)
                    sheet.Cells(0, i).NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(column.FieldFormat, column.NumberFormat)
                End If
            Next
        End With
        Return sheet
    End Function

    ''' <summary>
    ''' Same as GetAndFormatMinutesSheet, but columns follow FieldsOfMinutesOfWBS of the chosen WBS
    ''' pattern. IndexWBS must lie within ds.PatternWBS, and PatternWBS must have been sized first.
    ''' </summary>
    Private Function GetAndFormatWBSSheet(ByVal IndexWBS As Integer) As IWorksheet
        Dim sheet As IWorksheet = SpreadsheetGear.Factory.GetWorkbook(New CultureInfo(My.Application.Culture.Name)).Worksheets(0)
        With ds.PatternWBS(IndexWBS)
            ' FieldsOfMinutesOfWBS and ColumnIDForMinutesOfWBS are sized together by
            ' PatternForWBS.RedimFields, so index i matches in both.
            For i As Integer = 0 To .FieldsOfMinutesOfWBS.Count - 1
                Dim columnId As String = .ColumnIDForMinutesOfWBS(i)
                If VarcolsMinutes.ContainsKey(columnId) Then
                    Dim column As QDAPI.ColumnDefiner = VarcolsMinutes(columnId)
                    sheet.Cells(0, i).NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(column.FieldFormat, column.NumberFormat)
                End If
            Next
        End With
        Return sheet
    End Function

    ''' <summary>
    ''' Finds the column whose header in the eighth row (index 7) of the second worksheet names the
    ''' document language. For example, language " fr-ca " gives header "DESCRIPTION_FR_CA".
    ''' </summary>
    Private Function GetColumnWithDescriptionLocalized() As Integer
        Dim sheet As IWorksheet = Me.frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(1)
        Dim languageCode As String = UCase(Trim(ds.language))
        languageCode = languageCode.Replace("-", "_")
        Dim fieldName As Object = "DESCRIPTION_" & languageCode
        ' Only the first 255 columns are scanned.
        For col As Integer = 0 To 254
            If sheet.Range(7, col).Text = fieldName Then
                Return col
            End If
        Next
        ' A return of 0 comes both from a match in the first column and from no match at all.
        Return 0
    End Function

    ''' <summary>
    ''' Same lookup as GetColumnWithDescriptionLocalized, using the "UNIT_" header prefix.
    ''' </summary>
    Private Function GetColumnWithUnitLocalized() As Integer
        Dim sheet As IWorksheet = Me.frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(1)
        Dim languageCode As String = UCase(Trim(ds.language))
        languageCode = languageCode.Replace("-", "_")
        Dim fieldName As Object = "UNIT_" & languageCode
        For col As Integer = 0 To 254
            If sheet.Range(7, col).Text = fieldName Then
                Return col
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Returns the description of the first BoQ entry of the task only. It prefers the trimmed,
    ''' upper-cased document language and falls back to the neutral ("") variant when that text is
    ''' empty.
    ''' </summary>
    Private Function GetLocalizedDescription(ByVal Taskindex As String) As String
        Dim info As New QDAPI.Estimate.TaskInfo
        Dim mask As New QDAPI.Estimate.TaskMask
        ' Only DataMemo is switched on in the mask, and UseTaskMask makes GetTaskInfo honour it.
        ' This way only the memo holding the BoQ image is requested.
        mask.ReturnNone()
        mask.DataMemo = True
        info.TaskMaskObject = mask
        info.UseTaskMask = True
        estimate.GetTaskInfo(Taskindex, info)
        Dim description As String = ""
        Dim taskImage As Ixdaza.CommonApi.BlobManagement.BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(info.DataMemo)
        ' A task without a BoQ buffer yields an empty description.
        If taskImage.BoQTaskBuffer IsNot Nothing Then
            description = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Description, UCase(Trim(ds.language)))
            If description = "" Then
                description = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Description, "")
            End If
        End If
        Return description
    End Function

    ''' <summary>
    ''' Fills Descriptions and Units with one entry per BoQ buffer element, in buffer order, so both
    ''' arrays always have the same length. When the task has no buffer, each array holds a single
    ''' empty string. An empty buffer gives empty arrays.
    ''' </summary>
    Private Sub GetLocalizedDescriptionsAndUnits(ByVal Taskindex As String, ByVal WBSPattern As Integer, ByRef Descriptions() As String, ByRef Units() As String)
        Dim info As New QDAPI.Estimate.TaskInfo
        Dim mask As New QDAPI.Estimate.TaskMask
        mask.ReturnNone()
        mask.DataMemo = True
        info.TaskMaskObject = mask
        info.UseTaskMask = True
        estimate.GetTaskInfo(Taskindex, info)
        Dim descriptionList As New List(Of String)
        Dim unitList As New List(Of String)
        Dim taskImage As Ixdaza.CommonApi.BlobManagement.BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(info.DataMemo)
        If taskImage.BoQTaskBuffer IsNot Nothing Then
            For p As Integer = 0 To taskImage.BoQTaskBuffer.Length - 1
                ' When the WBS pattern has its own language columns, the neutral variant is stored
                ' here. Otherwise the document language is tried first, and the neutral variant is
                ' used when that text is empty. ds.language is passed as given, without the
                ' trimming and upper-casing used in GetLocalizedDescription.
                If ds.PatternWBS(WBSPattern).HasLanguageDescriptionCols Then
                    descriptionList.Add(QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Description, ""))
                ElseIf QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Description, ds.language) = "" Then
                    descriptionList.Add(QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Description, ""))
                Else
                    descriptionList.Add(QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Description, ds.language))
                End If
                If ds.PatternWBS(WBSPattern).HasLanguageUnitCols Then
                    unitList.Add(QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Unit, ""))
                ElseIf QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Unit, ds.language) = "" Then
                    unitList.Add(QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Unit, ""))
                Else
                    unitList.Add(QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(p).Unit, ds.language))
                End If
            Next
        Else
            descriptionList.Add("")
            unitList.Add("")
        End If
        Descriptions = descriptionList.ToArray()
        Units = unitList.ToArray()
    End Sub

    ''' <summary>
    ''' Chooses the VarcolsMinutes keys for description and unit. Both stay empty when the language
    ''' is empty, when its length is neither 2 nor 5, when the minutes pattern has its own language
    ''' columns, or when no matching key exists.
    ''' </summary>
    Private Sub InitializeGlobals()
        Dim lang As String = ds.language
        DescriptionField = ""
        UnitField = ""
        If lang <> "" Then
            Select Case lang.Length
                Case 2
                    ' With a two-letter language the key is the prefix plus the language as
                    ' stored, with no case change. For example, "fr" gives "DESCRIPTION_fr".
                    If VarcolsMinutes.ContainsKey("Description".ToUpper() & "_" & lang) And Not ds.PatternMinutes.HasLanguageDescriptionCols Then
                        DescriptionField = "Description".ToUpper() & "_" & lang
                    End If
                    If VarcolsMinutes.ContainsKey("Unit".ToUpper() & "_" & lang) And Not ds.PatternMinutes.HasLanguageUnitCols Then
                        UnitField = "Unit".ToUpper() & "_" & lang
                    End If
                Case 5
                    If Not ds.PatternMinutes.HasLanguageDescriptionCols Then
                        ' A five-character language first tries the full code with "-" turned into
                        ' "_", then falls back to its first two characters. For example, "en-GB"
                        ' tries "DESCRIPTION_en_GB" and then "DESCRIPTION_en".
                        If VarcolsMinutes.ContainsKey("Description".ToUpper() & "_" & lang.Replace("-", "_")) Then
                            DescriptionField = "Description".ToUpper() & "_" & lang.Replace("-", "_")
                        ElseIf VarcolsMinutes.ContainsKey("Description".ToUpper() & "_" & lang.Substring(0, 2)) Then
                            DescriptionField = "Description".ToUpper() & "_" & lang.Substring(0, 2)
                        End If
                    End If
                    If Not ds.PatternMinutes.HasLanguageUnitCols Then
                        If VarcolsMinutes.ContainsKey("Unit".ToUpper() & "_" & lang.Replace("-", "_")) Then
                            UnitField = "Unit".ToUpper() & "_" & lang.Replace("-", "_")
                        ElseIf VarcolsMinutes.ContainsKey("Unit".ToUpper() & "_" & lang.Substring(0, 2)) Then
                            UnitField = "Unit".ToUpper() & "_" & lang.Substring(0, 2)
                        End If
                    End If
            End Select
        End If
    End Sub

#Region "Document Settings structures"

    ''' <summary>
    ''' This is a value type. Assigning it copies the scalar fields, but the arrays and the Pattern
    ''' tables inside stay shared between the copies.
    ''' </summary>
    Public Structure DocumentSettings
        'Language of the document, used e.g. to read Taksindex of task in BoQ (language 0 if fields not localised)
        Dim language As String
        ''' <summary> for all tabs except documents stored in definitions </summary>
        Dim IncudeDocuments As IncludeDocumentsValues 'Replace KeepLabOleObject
        '''<summarry>Sets the number of the firt non-empty heading in the chapters</summary>
        Dim StartWithHeading As Integer
        Dim PicturesPathField As String 'Pas d'usage particulier 
        '''<summary>0=No, 1=At Branch level, 2=Markers wherever in WBS</summary>
        Dim InsertWBSChapters As Integer
        '''<summary>Sets the routine to include items in the WBS or not</summary>
        Dim IncludeItems As Boolean

        '2011-07-14 Modif pour éviter que les CR soient avant les tableaux au lieu des ToCs
        Dim AddCRBeforeTable As Boolean 'forces add of CR before any Table - must remove added extra heading stage 1 - Sur tous les contenus de l'objet DOC
        Dim AddCRAfterTable As Boolean 'forces add of CR after any Table except terminal tables - must remove added extra heading stage 2 - Sur tous les contenus de l'objet DOC
        '''<summary>December 2012; does the same for Branches if relevant</summary>
        Dim AddCRAfterBranch As Boolean 'forces add of CR after any Table except terminal branches - must remove added extra heading stage 2a - spécialité Branch

        Dim AdaptTableOfContents As Boolean
        Dim IncludeMinutes As IncludeMinutesValues
        Dim PatternMinutes As PatternForMinutes 'settings for headers and total rows 
        Dim PatternWBS() As PatternForWBS 'settings for headers of WBS/Branch summaries
        Dim AppendixHeadingsLevel As Integer 'level of headings for appendixes 

        Dim BmkRemoveArray() As BmkRemove 'Change of methodology 
        Dim BmkInsertArray() As BmkInsert 'New methodology March/April 2010
        Dim SourceWorkbooksArray() As SourceWorkbooks 'Change of methodology 

        'These settings are not described in settings of printing codes
        '13 Juillet 2010
        Dim TotalChaptersText As String
        'Déplacé dans la structure principale pour ne pas avoir de difficultés avec la structure de tirages de code qui est sauvegardée dans les bases
        Dim MustHaveAccuratePrice As RequestedCalculation
        'PARAMETRES D'APPENDIXES 19 juin 2008
        Dim AppendixTitleFieldWBS As String 'TitleField in Definitions Worksheet for appendixes of WBS and Branches
        Dim AppendixPathFieldWBS As String 'PathField in Definitions Worksheet for appendixes of WBS and Branches
        Dim AppendixTitleFieldMinutes As String 'TitleField in Definitions Worksheet for appendixes of Minutes
        Dim AppendixPathFieldMinutes As String 'PathField in Definitions Worksheet for appendixes of Minutes
        Dim AppendixText As String 'if empty, no substitution - if "Keep", do not use Define table of contents
        Dim AppendixTextInAppendixPage As String 'if empty, no substitution - if "Keep", do not use Define table of contents
        Dim AddAppendixes As Integer 'if 0, no active documents stored in appendixes. If 1000 (anything below 10000), expand subtitles if applicable. If 10000 (and above), do not expand subtitles; merge appendixes.
        Dim WayToSortAppendixes As SortAppenixes
        Dim MustDuplicateAppendixes As Boolean
        'Paramètre de macro à exécuter après ligne de totaux (ou tout autre code print.)
        Dim ExecuteMacro As String
        Dim DoNotImportExistingStyles As Boolean
        Dim ProceedWithInsertionOfBookmarks As ProceedWithBookmarks
        Dim ProceedWithRemovalOfBookmarks As ProceedWithBookmarks
        Dim MaxWidthOfRawImages As Integer
        Dim IgnoreAllMissingFiles As Boolean

        ''' <summary>
        ''' ReDim Preserve keeps existing patterns and adds default ones. NbOfFields = 0 leaves an
        ''' empty array, not Nothing.
        ''' </summary>
        Friend Sub RedimPatternWBS(ByVal NbOfFields As Integer)
            ReDim Preserve Me.PatternWBS(NbOfFields - 1)
        End Sub

        Friend Sub RedimShowHideArray(ByVal NbOfFields As Integer)
            ReDim Preserve Me.BmkRemoveArray(NbOfFields - 1)
        End Sub

        Friend Sub RedimBmkInsertArray(ByVal NbOfFields As Integer)
            ReDim Preserve Me.BmkInsertArray(NbOfFields - 1)
        End Sub

        Friend Sub RedimSourceWorkbooksArray(ByVal NbOfFields As Integer)
            ReDim Preserve Me.SourceWorkbooksArray(NbOfFields - 1)
        End Sub

        ''' <summary>
        ''' After ResetAll, PatternWBS and the bookmark and workbook arrays are Nothing. They must
        ''' be sized through the Redim methods before being indexed.
        ''' </summary>
        Friend Sub ResetAll()
            Me.language = ""
            Me.IncudeDocuments = IncludeDocumentsValues.None
            Me.StartWithHeading = 0
            Me.PicturesPathField = ""
            Me.InsertWBSChapters = 0
            Me.IncludeItems = False
            Me.AddCRBeforeTable = False
            Me.AddCRAfterTable = False
            Me.AddCRAfterBranch = False
            ' Table of contents adaptation is on by default, unlike the other switches.
            Me.AdaptTableOfContents = True
            Me.IncludeMinutes = IncludeMinutesValues.No
            Me.PatternMinutes = New PatternForMinutes
            Me.PatternWBS = Nothing
            Me.AppendixHeadingsLevel = 0
            Me.BmkRemoveArray = Nothing
            Me.BmkInsertArray = Nothing
            Me.SourceWorkbooksArray = Nothing
            Me.TotalChaptersText = ""
            Me.MustHaveAccuratePrice = RequestedCalculation.SellingPrices
            Me.AppendixTitleFieldWBS = ""
            Me.AppendixPathFieldWBS = ""
            Me.AppendixTitleFieldMinutes = ""
            Me.AppendixPathFieldMinutes = ""
            Me.AppendixText = ""
            Me.AppendixTextInAppendixPage = ""
            Me.WayToSortAppendixes = SortAppenixes.No
            ' The default of 1000 selects the appendix mode that expands subtitles.
            Me.AddAppendixes = 1000
            Me.MustDuplicateAppendixes = False
            Me.ExecuteMacro = ""
            Me.ProceedWithInsertionOfBookmarks = ProceedWithBookmarks.First
            Me.ProceedWithRemovalOfBookmarks = ProceedWithBookmarks.First
            Me.MaxWidthOfRawImages = 0
            Me.IgnoreAllMissingFiles = False
        End Sub
    End Structure

    Public Structure PatternForMinutes
        Dim Fields As String()
        Dim ColumnID As String()
        Dim HasHeader As Boolean
        Dim HasTotalLine As Boolean
        'changed January 2014 for an enum. If .BottomBorder = 1 there is a row of separation between header and totals
        Dim RemoveBorders As RemoveBorders
        Dim Pattern As GemBox.Document.Tables.Table
        Dim RepeatHeaderRow As Boolean
        Dim UnboldHeadOfGroups As Boolean
        'added February 21, 2018. Though Compatibility property exists, GemBoxDocument does not like tables inside tables...
        Dim DocumentsStayInTables As Boolean
        'added June 27, 2017
        Dim HasLanguageDescriptionCols As Boolean
        Dim HasLanguageUnitCols As Boolean
        'added November 22, 2018
        Dim StartMergeColumn As Integer
        Dim EndMergeColumn As Integer
        'added January 2021:
        Dim MaxWidthOfRawImages As Integer

        ''' <summary>
        ''' This ReDim has no Preserve, so existing field and column IDs are discarded. Both arrays
        ''' get the same length, which the per-column loops rely on.
        ''' </summary>
        Friend Sub RedimFields(ByVal NbOfFields As Integer)
            ReDim Me.Fields(NbOfFields - 1)
            ReDim Me.ColumnID(NbOfFields - 1)
        End Sub

        ''' <summary>
        ''' After ResetAll, Fields is Nothing. GetAndFormatMinutesSheet would then fail on
        ''' Fields.Count until RedimFields is called.
        ''' </summary>
        Friend Sub ResetAll()
            Me.Fields = Nothing
            Me.ColumnID = Nothing
            Me.HasHeader = False
            Me.HasTotalLine = False
            Me.RemoveBorders = RemoveBorders.None
            Me.Pattern = Nothing
            Me.RepeatHeaderRow = False
            Me.UnboldHeadOfGroups = False
            Me.DocumentsStayInTables = False
            Me.HasLanguageDescriptionCols = False
            Me.HasLanguageUnitCols = False
            Me.StartMergeColumn = 0
            Me.EndMergeColumn = 0
            Me.MaxWidthOfRawImages = 0
        End Sub
    End Structure

    'Structure for each pattern (LorsaTro (raw), LorsaTro (formatted without details total), LorsaTro (formatted with details total)
    'Might be expanded later
    Public Structure PatternForWBS
        'Changed May 17, 2008: array of PrintFields transformed into bidimensionnal array of fields and separate boolean array for totals

        'LorsaTro Printing Code, that is to say non-temporary fields lists; 
        '1ABCDE 1 will be about PQ Total, 2 about unit cost, 3 about selling cost
        'A about Unit
        'B about Quantity
        'C about PU2 (selling price)
        'D about Total PU2
        'E about Amount of VAT applied
        Dim Fields As String()
        'left-to-right location of each heading
        Dim FieldsPosition As Integer() 'Modif 30 Mai 2008

        Dim NeedATotalByFamily As Boolean() 'Added May 17, 2008

        'Fields selection for WBS
        Dim FieldsOfMinutesOfWBS As String() 'Added June 7, 2008

        'Added May 17, 2008
        'Are fields of minutes of WBS considered as totals
        'rows or not (can always considered as data)
        Dim ShowAsTotalFieldOfMinutesOfWBS As Boolean() 'Added May 17, 2008
        'SpecialTextFieldOfMinutesOfWBS Changed May 17, 2008
        'Special texts can be set to insert specific texts into the summary of the WBS or branch, at the price position of WBS, FieldsOfMinutesOfWBS...
        Dim SpecialTextFieldOfMinutesOfWBS As String() 'Added May 17, 2008

        'Special text possibly used to overwrite total values for WBS itself
        Dim SpecialTextTotalFieldOfMinutesOfWBS As String() 'Added November 26, 2008

        'Special text possibly used to overwrite total values for Branches
        Dim SpecialTextTotalFieldOfFamilies As String() 'Added January 6, 2010


        'added January 9, 2007
        Dim ColumnIDForMinutesOfWBS As String()
        'date: April 1st, 2008
        Dim SortByKeyField As String 'field to key sort, such as family, subfamily, task etc - ***January 9, 2006***

        'added April 5, 2008
        Dim ShowSortingTotals As Boolean

        Dim IgnoreEmptyRows As Boolean 'previously Boolean - ***January 9, 2006*** - changed November 14th, 2008
        Dim MergeDoubloons As Boolean 'merge duplicated search criterias - ***January 9, 2006***
        Dim SortFields As String 'any field that  user wants to sort before applying print code and reinserting totals - ***January 9, 2006***
        Dim SortFieldsDescending As Boolean 'note that it applies to all the selected fields-- ***April 1st, 2008*** as Boolean
        Dim HasHeader As Boolean
        Dim HasTotalLine As Boolean
        Dim BookmarkName As String 'whether it starts with "_" or "ZZ_Template_MinutesSum_" is not distinguished for the Show/Hide settings (potential later enhancement January 14, 2008?)
        Dim IndentationLevel As Integer 'number of indentation (from 0 to 9 - depending on available number of heading/list styles) - ***April 1st, 2008***
        'if IndentationLevel is > 0 use indentation-based Headstylename
        Dim InheritFormats As Boolean 'Replaces UsesSourceLineFormatting in addin
        Dim InheritFormatsButAlignment As Boolean 'new cell by cell formatting ***March 31 2008***

        'Second version with logic > November 17th, 2011
        'field as enumeration - added for removal of borders of bottom separator cells (first row or with empty first column) - January 14, 2007
        'can be set back to None if there is need to set a border to uniquely one line (typically total line)
        'for compatibility with previous versions, None should be set to remain in position BottomBorder Or LeftBorder Or RightBorder
        Dim RemoveBorders As RemoveBorders
        'for total line
        Dim Area As AreaOfWBS 'added predefined style for WBS ***January 9, 2006*** change name for Area of WBS April 3rd 2008
        'added removal of separation lines in sumary of WBS November 14th 2008
        Dim HeightOfSeparators As Integer

        'added for total removal of lines December 16, 2009
        Dim ForceAllBlankRowsToHeight As Integer

        'added for families, base of Expand minutes options. Dec 10th 2008
        Dim ContainsMinutes As Boolean
        Dim IncudeDocuments As IncludeDocumentsValues 'New introduced on march 19th 2013 to differentiate actions on documents of branches
        Dim IncludeOnlyDocuments As Boolean

        Dim Pattern As GemBox.Document.Tables.Table
        Dim UnboldHeadOfGroups As Boolean

        Dim RepeatHeaderRow As Boolean
        'added June 27, 2017
        Dim HasLanguageDescriptionCols As Boolean
        Dim HasLanguageUnitCols As Boolean
        'added November 22, 2018
        Dim StartMergeColumn As Integer
        Dim EndMergeColumn As Integer

        'Boolean for expand sub levels. Dec 28th 2008
        Dim ExpandGroups As ShouldExpandGroups 'Change December 4th 2013 as enumeration
        'Included dec 21st, 2013
        Dim MaxWidthOfRawImages As Integer

        'Added April 30, 2020
        Dim IgnoreMissingBookmark As Boolean

        'Added September 23, 2020: if 1 or TRUE, title of heading (sometimes with sorting field) are not inserted into table, header for first cell of table is not inserted.
        Dim RemoveTitleRows As Boolean

        ''' <summary>
        ''' All per-field arrays are re-created empty with one shared length. Index i in any of them
        ''' refers to the same field, and earlier contents are lost because there is no Preserve.
        ''' </summary>
        Friend Sub RedimFields(ByVal NbOfFields As Integer)

            ReDim Me.Fields(NbOfFields - 1)
            ReDim Me.FieldsPosition(NbOfFields - 1)
            ReDim Me.NeedATotalByFamily(NbOfFields - 1)
            ReDim Me.FieldsOfMinutesOfWBS(NbOfFields - 1)
            '2017-05-15
            ReDim Me.ColumnIDForMinutesOfWBS(NbOfFields - 1)
            '2020-05-20
            ReDim Me.ShowAsTotalFieldOfMinutesOfWBS(NbOfFields - 1)
            ReDim Me.SpecialTextFieldOfMinutesOfWBS(NbOfFields - 1)
            '2009-11-26
            ReDim Me.SpecialTextTotalFieldOfMinutesOfWBS(NbOfFields - 1)
            '2010-01-06
            ReDim Me.SpecialTextTotalFieldOfFamilies(NbOfFields - 1)


        End Sub

        ''' <summary>
        ''' PatternWBS entries default to the Core area and to following the main settings for group
        ''' expansion.
        ''' </summary>
        Friend Sub ResetAll()
            Me.Fields = Nothing
            Me.FieldsPosition = Nothing
            Me.NeedATotalByFamily = Nothing
            Me.FieldsOfMinutesOfWBS = Nothing
            Me.ShowAsTotalFieldOfMinutesOfWBS = Nothing
            Me.SpecialTextFieldOfMinutesOfWBS = Nothing
            Me.SpecialTextTotalFieldOfMinutesOfWBS = Nothing
            Me.SpecialTextTotalFieldOfFamilies = Nothing
            '2017-05-15
            Me.ColumnIDForMinutesOfWBS = Nothing
            Me.SortByKeyField = ""
            Me.ShowSortingTotals = False
            Me.IgnoreEmptyRows = False
            Me.MergeDoubloons = False
            Me.SortFields = ""
            Me.SortFieldsDescending = False
            'changed June 23, 2013
            Me.HasHeader = False
            Me.HasTotalLine = False
            Me.BookmarkName = ""
            Me.IndentationLevel = 0
            Me.InheritFormats = False
            Me.InheritFormatsButAlignment = False
            'removal of bords changed with new logic October 16 2008
            Me.RemoveBorders = RemoveBorders.None
            Me.Area = AreaOfWBS.Core
            Me.HeightOfSeparators = 0
            Me.ForceAllBlankRowsToHeight = 0
            Me.ContainsMinutes = False
            Me.IncudeDocuments = IncludeDocumentsValues.None
            Me.IncludeOnlyDocuments = False
            Me.Pattern = Nothing
            Me.UnboldHeadOfGroups = False
            Me.RepeatHeaderRow = False
            Me.HasLanguageDescriptionCols = False
            Me.HasLanguageUnitCols = False
            Me.StartMergeColumn = 0
            Me.EndMergeColumn = 0
            Me.ExpandGroups = ShouldExpandGroups.FollowMainSettings
            Me.MaxWidthOfRawImages = 0
            '2020-04-23
            Me.IgnoreMissingBookmark = False

            Me.RemoveTitleRows = False

        End Sub
    End Structure

#End Region

#Region "TOC classes"

    ''' <summary>
    ''' Builds a list of headings in a document and generates a table of contents.
    ''' </summary>
    Partial Friend NotInheritable Class TocBuilder

        Private ReadOnly headings As New List(Of Heading)
        Private usedBookmarkNames As New Dictionary(Of String, Object)
        Private tocIdCounter As Integer

        ''' <summary>
        ''' Initializes a new instance of the TocBuilder class.
        ''' </summary>
        ''' <param name="document">The document.</param>
        Public Sub New(document As DocumentModel)

            Me.document = document

        End Sub

        ''' <summary>
        ''' Builds a table of contents.
        ''' </summary>
        Public Sub Build()

            ' Only the first table of entries found in the document is rebuilt. A document without
            ' one is left unchanged.
            Me.toc = document.GetChildElements(True, ElementType.TableOfEntries).Cast(Of GemBox.Document.TableOfEntries).FirstOrDefault()
            If Me.toc Is Nothing Then
                Return
            End If

            ' Old entries are cleared so that each rebuild does not append a second list.
            Me.toc.Entries.Clear()

            CollectHeadings()

            ' Existing names must be registered before any name is generated. Otherwise a
            ' generated "_TocN" could collide with a bookmark already present.
            MarkUsedBookmarkNames()

            GenerateMissingBookmarks()

            FillToc()

        End Sub

        Private Sub CollectHeadings()

            ' The recursive search also reaches paragraphs inside tables, so headings are
            ' collected in document order, including those in cells.
            For Each para As GemBox.Document.Paragraph In document.GetChildElements(True, ElementType.Paragraph)

                Dim paragraphStyle As Object = para.ParagraphFormat.Style
                If (paragraphStyle IsNot Nothing) Then

                    ' Style names are matched exactly against "heading 1" to "heading 9", and the
                    ' digit becomes the heading level. Any other style, including a differently
                    ' cased name, is not treated as a heading.
                    Select Case paragraphStyle.Name
                        Case "heading 1" : CollectHeading(1, para)
                        Case "heading 2" : CollectHeading(2, para)
                        Case "heading 3" : CollectHeading(3, para)
                        Case "heading 4" : CollectHeading(4, para)
                        Case "heading 5" : CollectHeading(5, para)
                        Case "heading 6" : CollectHeading(6, para)
                        Case "heading 7" : CollectHeading(7, para)
                        Case "heading 8" : CollectHeading(8, para)
                        Case "heading 9" : CollectHeading(9, para)
                    End Select
                End If
            Next para

        End Sub

        Private Sub CollectHeading(level As Integer, para As GemBox.Document.Paragraph)

            Dim text As String = ""
            Dim bookmarkName As String = ""

            ExtractHeadingInfo(para, text, bookmarkName)

            ' A heading keeps its bookmark and text only when both are non-empty. Otherwise both
            ' are left as Nothing, and GenerateMissingBookmarks later gives it a new bookmark.
            Dim newHeading = If(String.IsNullOrEmpty(text) OrElse String.IsNullOrEmpty(bookmarkName), _
                          New Heading(para, Nothing, Nothing, level), _
                          New Heading(para, bookmarkName, text, level))

            headings.Add(newHeading)

        End Sub

        Private Shared Sub ExtractHeadingInfo(para As GemBox.Document.Paragraph, ByRef text As String, ByRef bookmarkName As String)

            ' Gets heading text and bookmark name.
            ' Assumes '_Toc...' type of bookmark.
            text = String.Empty
            bookmarkName = String.Empty

            Dim foundStart As GemBox.Document.BookmarkStart = Nothing
            Dim foundEnd As GemBox.Document.BookmarkEnd = Nothing
            ' Only the first bookmark whose name starts with "_Toc" counts. Its text is the runs
            ' that follow its start, up to the matching end. Runs before the start or after the
            ' end are ignored.
            For Each inlineItem As GemBox.Document.Inline In para.Inlines
                Select Case inlineItem.ElementType
                    Case ElementType.BookmarkStart
                        If (foundStart Is Nothing) Then
                            Dim startTmp As GemBox.Document.BookmarkStart = DirectCast(inlineItem, GemBox.Document.BookmarkStart)
                            If (startTmp.Name.StartsWith("_Toc")) Then
                                foundStart = startTmp
                            End If
                        End If

                    Case ElementType.BookmarkEnd
                        ' An end is accepted only after a start has been found and only when its
                        ' name matches that start.
                        If (foundEnd Is Nothing) AndAlso (foundStart IsNot Nothing) Then
                            Dim endTmp As GemBox.Document.BookmarkEnd = DirectCast(inlineItem, GemBox.Document.BookmarkEnd)
                            If (endTmp.Name = foundStart.Name) Then
                                foundEnd = endTmp
                            End If
                        End If

                    Case ElementType.Run
                        If (foundStart IsNot Nothing) AndAlso (foundEnd Is Nothing) Then
                            text += DirectCast(inlineItem, GemBox.Document.Run).Text
                        End If

                End Select
            Next inlineItem

            ' A start without a matching end in the same paragraph yields no bookmark name.
            If (foundEnd IsNot Nothing) Then
                bookmarkName = foundEnd.Name
            End If

        End Sub

        Private Sub MarkUsedBookmarkNames()

            For Each currentHeading As Heading In headings
                If (currentHeading.BookmarkName IsNot Nothing) Then
                    ' Dictionary.Add throws ArgumentException when two headings carry the same
                    ' bookmark name.
                    usedBookmarkNames.Add(currentHeading.BookmarkName, Nothing)
                End If
            Next currentHeading

        End Sub

        Private Sub GenerateMissingBookmarks()

            For Each currentHeading As Heading In headings
                If (currentHeading.BookmarkName Is Nothing) Then
                    ' If the heading doesn't have a bookmark - create it.
                    currentHeading.BookmarkName = GenerateUniqueBookmarkName()
                    With currentHeading.Paragraph
                        ' The start goes before the first inline and the end after the last, so
                        ' the new bookmark spans the whole paragraph.
                        .Inlines.Insert(0, New GemBox.Document.BookmarkStart(.Document, currentHeading.BookmarkName))
                        .Inlines.Add(New GemBox.Document.BookmarkEnd(.Document, currentHeading.BookmarkName))

                        ' The text is rebuilt from runs only. Fields, tabs and other inline
                        ' elements add nothing to it.
                        currentHeading.Text = String.Empty
                        For Each inlineItem As GemBox.Document.Element In .Inlines
                            Select Case inlineItem.ElementType
                                Case ElementType.Run
                                    currentHeading.Text += DirectCast(inlineItem, GemBox.Document.Run).Text
                            End Select
                        Next inlineItem
                    End With
                End If
            Next currentHeading

        End Sub

        Private Function GenerateUniqueBookmarkName() As String

            Dim name As String

            Do
                ' The counter starts at 0, so the first candidate is "_Toc1". Numbers already
                ' taken, for example "_Toc1" present in the document, are skipped until a free one
                ' such as "_Toc2" is found.
                name = "_Toc" + Interlocked.Increment(tocIdCounter).ToString(CultureInfo.InvariantCulture)
            Loop While usedBookmarkNames.ContainsKey(name)

            ' The new name is registered at once, so later calls in the same build never hand it
            ' out again.
            usedBookmarkNames.Add(name, Nothing)
            Return name

        End Function

    End Class

#End Region

End Class

End Namespace
