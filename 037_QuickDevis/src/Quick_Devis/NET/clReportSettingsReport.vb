' Holds every page-setup, content and nomenclature option of one report and moves these options
' between memory and a settings worksheet. A constructor binds the estimate, its form when one is
' given, and the owning report. It can then load a profile from a file or a byte array by passing
' the sheet at index 4 to LoadSettings. InitSettings resets the fields to defaults taken from the
' estimate and the form. LoadSettings calls InitSettings first, overlays each non-empty cell,
' normalizes the report type, applies the ProfileInfo overrides and the version upgrades, then
' synchronizes with sibling reports and refills the report-type list. SaveSettings writes the same
' fields to the same cell addresses, so the two methods must always change together.
Imports System.Globalization
Imports QDAPI
Imports Ixdaza.CommonApi.BlobManagement
Imports SpreadsheetGear
Imports Printing = System.Drawing.Printing
Imports LorsaTro.Common


Namespace Quick_Devis.NET
Partial Public Class clReportSettings
    ''' <summary>
    ''' Empty until InitSettings reads the default printer or a profile supplies cell B15.
    ''' </summary>
    Public PrinterName As String = ""
    Public PaperSize As Integer = 9                 'Valeur possible par défaut' 
    Public Landscape As Boolean = False
    Public BlackAndWhite As Boolean = False
    ''' <summary>
    ''' The six margin fields are stored as doubles in B19 to B24, and InitSettings restores these
    ''' same declared values.
    ''' </summary>
    Public HeaderMargin As Double = 22 '12.7 mm
    Public FooterMargin As Double = 22 '12.7 mm
    Public TopMargin As Double = 54 '19 mm
    Public BottomMargin As Double = 54 '19 mm
    Public LeftMargin As Double = 50 '17.77 mm
    Public RightMargin As Double = 50 '17.77 mm
    Public CenterHorizontally As Boolean = True
    Public CenterVertically As Boolean = False
    Public CenterHeader As String = ""
    Public LeftHeader As String = ""
    Public RightHeader As String = ""
    Public CenterFooter As String = ""
    Public LeftFooter As String = ""
    Public RightFooter As String = ""
    ''' <summary>
    ''' Copied from the form's BoQSpacing in InitSettings and persisted in C1; without a form, the
    ''' value held before stays.
    ''' </summary>
    Public Spacing As Integer = 0
    ''' <summary>
    ''' Text form of the font blob, coming from the estimate's BoQFonts information or from cell F4.
    ''' FontImage is decoded from it, and FontsDefined turns True once an image is obtained.
    ''' SaveSettings re-encodes FontImage into this string before writing F4.
    ''' </summary>
    Public FontsStr As String = "" 'Fonts' 
    Public FontImage As BoQTaskImage = Nothing
    Public FontsDefined As Boolean = False
    ''' <summary>
    ''' Persisted in D1. MustReportDetailedrows widens this flag for call-off contracts, and legacy
    ''' type 2 or a Minutes profile without D15 forces it True on load.
    ''' </summary>
    Public ReportDetailedRows As Boolean = False
    Public ReportDatabaseOfEstimate As Boolean = False
    Public ReportOverheadCostsMinute As Boolean = False
    Public ReportPricesOnDetailedRows As Boolean = False
    Public ReportDetailsOfOptions As Boolean = False
    Public ReportGroupsContents As Boolean = False
    ''' <summary>
    ''' Declared True, but LoadSettings sets it False when D26 is empty, so profiles without that
    ''' cell load with this flag off.
    ''' </summary>
    Public ReportExpandAllSets As Boolean = True
    Public ReportContractingFactors As Boolean = False
    ''' <summary>
    ''' For WBS and call-off contracts, InitSettings makes these two VAT flags exclusive from the
    ''' form's VATEnabled, while LoadSettings can read them independently from D6 and D14.
    ''' </summary>
    Public ReportTotalExcludingVAT As Boolean = False
    Public ReportTotalIncludingVAT As Boolean = False
    Public ReportCoreEstimate As Boolean = True
    Public ReportBottomAreaOfWBS As Boolean = True
    Public ReportOptionalArea As Boolean = True
    Public ReportCurrenciesOnTotals As Boolean = False
    Public ReportPricesPerUnit As Boolean = False
    Public ReportReferencesInColumnItem As Boolean = False
    Public TakeAllRowsRegardlessTheirQuantities As Boolean = False
    Public ReportNonSignificantZerosInReferences As Boolean = False
    Public ReportGridLines As Boolean = False
    Public ReportColorMakers As Boolean = False 'Couleurs des lignes' 
    Public ReportColorGroups As Boolean = False 'Couleurs de la ligne du groupe' 
    Public ReportColorBase As Boolean = False 'Couleurs des lignes d'articles'
    Public ReportShowAllRows As Boolean = True
    Public ReportShowFirstRow As Boolean = True
    Public ReportShowTotals As Boolean = True
    Public ReportGlobalTotalRows As Boolean = True
    Public ReportNoHeadersInExport As Boolean = False
    Public ReportHideGroupDetailPrices As Boolean = False
    Public ReportPageBreakBeforeOptions As Boolean = True
    Public ReportShowTotalsInBranch As Boolean = False
    Public ReportSortAndGroupRows As Boolean = False
    Public ReportCoCWithDatabase As Boolean = False
    Public ReportCoCWithTable As Boolean = False
    ''' <summary>
    ''' ReportTreeStructureBound is the profile's choice, saved in H4. TreeStructureBoundFromDbase
    ''' is never written by SaveSettings. TreeStructureBound chooses between them.
    ''' </summary>
    Public ReportTreeStructureBound As QDVDatabase.IndexFields = QDVDatabase.IndexFields.ID
    Public TreeStructureBoundFromDbase As QDVDatabase.IndexFields = QDVDatabase.IndexFields.ID
    ''' <summary>
    ''' Effective bound: when the call-off contract is bound to the database, the database-sourced
    ''' field wins; otherwise the profile field is returned, whatever ReportCoCWithTable holds.
    ''' </summary>
    Public ReadOnly Property TreeStructureBound As QDVDatabase.IndexFields
        Get
            If ReportCoCWithDatabase Then
                Return TreeStructureBoundFromDbase
            Else
                Return ReportTreeStructureBound
            End If
        End Get
    End Property
    ''' <summary>
    ''' Subtotal options persisted in E1 to E5; InitSettings resets all of them to False.
    ''' </summary>
    Public ReportSubTotalsTitleColor As Boolean = False
    Public ReportDescriptionsOnSubTotals As Boolean = False
    Public ReportItemsOnSubTotals As Boolean = False
    Public ReportIgnoreBOQStructure As Boolean = False
    Public ReportAccurateSellingPrices As Boolean = False
    ''' <summary>
    ''' An Integer rather than a Boolean; written as-is to E6 and reset to -1 by InitSettings.
    ''' </summary>
    Public ReportHideTotals As Integer = -1 'Show/Hide totals' 
    ''' <summary>
    ''' Stored as its integer value in C4; LoadSettings maps legacy and unrecognized numbers to WBS.
    ''' </summary>
    Public ReportType As ReportTypes = ReportTypes.WBS
    ''' <summary>
    ''' Lets callers test for WBS or call-off contract in one check; every other type, including
    ''' Minutes, gives False.
    ''' </summary>
    Public ReadOnly Property ReportTypeIsWBSOrCoC As Boolean
        Get
            Return ReportType = ReportTypes.WBS OrElse ReportType = ReportTypes.CallOffContract
        End Get
    End Property
    ''' <summary>
    ''' Detailed rows are needed when ReportDetailedRows is set, or for a call-off contract when the
    ''' estimate's IdiqMode is FON_WithoutTreeStructure or the contract is bound to the database or
    ''' to a table. For example, a WBS report with ReportCoCWithTable True still returns False.
    ''' </summary>
    Public ReadOnly Property MustReportDetailedrows As Boolean
        Get
            If ReportDetailedRows Then Return True
            If ReportType = ReportTypes.CallOffContract Then
                If estimate.IdiqMode = Estimate.IdiqModeKind.FON_WithoutTreeStructure OrElse ReportCoCWithDatabase OrElse ReportCoCWithTable Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Culture name saved in C5; an empty value leaves ReportCulture at the en-US fallback.
    ''' </summary>
    Public ReportLanguage As String = ""
    Public ReportPassWord As String = ""
    Public ReportLocked As Boolean = False
    Public ReportFreezeRow As Integer = 0 'Valeur lorsque les lignes sont figées' 
    Public ReportFreezeColumn As Integer = 0 'Valeur lorsque les colonnes sont figées' 
    ''' <summary>
    ''' -1 is both the declared default and the value InitSettings restores; persisted in F3.
    ''' </summary>
    Public ReportLevel As Integer = -1 'Level to export
    ''' <summary>
    ''' InitSettings sets this to 0. LoadSettings applies upgrade steps for every value below 2 and
    ''' leaves the field at 2.
    ''' </summary>
    Public ReportVersion As Integer = 0 'Icremented everytime we change default settings

    '-----------------------' 
    'Nomenclature' 
    '-----------------------' 
    Public NomenclaturesFilter1 As clNomenAPI.Filter1IDs = clNomenAPI.Filter1IDs.Departement '002' 
    ''' <summary>
    ''' The nomenclature fields persist in column G, G1 to G12. When a form is present, InitSettings
    ''' copies all of them except the view type from that form.
    ''' </summary>
    Public NomenclaturesGroupBy As String = "" '010' 
    Public NomenclaturesSortBy As String = "" '018' 
    Public NomenclaturesIncludeHat As Boolean = False '011' 
    Public NomenclaturesColor As ColorIdx = ColorIdx.clAutomatic '012' 
    Public NomenclaturesFontSize As Integer = 11 '013' 
    Public NomenclaturesFontName As String = "Calibri" '014' 
    ''' <summary>
    ''' Evaluates to "001" followed by 21 zeros, 24 characters in all.
    ''' </summary>
    Public NomenclaturesTask As String = "001".PadRight(24, "0"c) '015' 
    Public NomenclaturesText As String = "" '016' 
    ''' <summary>
    ''' Stored as an ARGB integer, written as such to G9.
    ''' </summary>
    Public NomenclaturesTaskColor As Integer = Colors.LightGray.ToArgb() '017' 
    Public NomenclaturesMode As clNomenAPI.ModeIds = clNomenAPI.ModeIds.OnlyRows '001' 
    Public NomenclaturesViewType As Estimate.ViewType = Estimate.ViewType.Simplified '011' 

    ''' <summary>
    ''' Permission flags persisted in C8 to C12, next to ReportLocked in C7 and the encrypted
    ''' password in C6.
    ''' </summary>
    Public ReportAllowLanguages As Boolean = False
    Public ReportAllowShowHide As Boolean = False 'Allow to export Add-ON & Set' 
    Public ReportAllowMiscellaneous As Boolean = False
    Public ReportAllowExportFormulas As Boolean = True
    Public ReportAllowExportAllColumns As Boolean = True
    ''' <summary>
    ''' LoadSettings takes this name from its caller when one is given, and otherwise from C13.
    ''' </summary>
    Public OriginalFileName As String = "" 'Va permettre de voir si le profil a bougé'
    ''' <summary>
    ''' Nothing until InitSettings sets en-US; LoadSettings replaces it when C5 holds a culture name
    ''' that .NET accepts.
    ''' </summary>
    Public ReportCulture As CultureInfo = Nothing
    Public UnknownPrinter As Boolean = False

    ''' <summary>
    ''' Maps localized report-type captions to ReportTypes numbers; the SortedList keeps the entries
    ''' ordered by caption when LoadDropdowns passes them to the form.
    ''' </summary>
    Public ReportTypesList As New SortedList(Of String, Integer)

    ''' <summary>
    ''' These numbers are persisted in C4, so existing values must not change. 1 and 2 are not
    ''' members, but LoadSettings still accepts them as legacy WBS values.
    ''' </summary>
    Enum ReportTypes
        Minutes = 3
        Nomenclatures = 4
        NotDefined = 5
        WBS = 6
        MultiProfile = 7
        Overhead = 8
        Pivot = 9 'Used to instanciate a report that will be used for pivot
        CallOffContract = 10
    End Enum

    ''' <summary>
    ''' The estimate supplies MyAPI and receives the report-language global variable. clReport gives
    ''' access to the multi-report that is kept in sync.
    ''' </summary>
    Private estimate As Estimate
    Private MyAPI As Common
    Private clReport As clReportsBase

    ''' <summary>
    ''' Name-to-value overrides applied by reflection in AdaptWithProfileInfo1; only the
    ''' Estimate-based constructors set this field.
    ''' </summary>
    Private ProfileInfo As Dictionary(Of String, Object)

    ''' <summary>
    ''' Loads a profile file when the path is non-empty and the file exists. A one-sheet workbook,
    ''' or any failure to open the file, marks the report as MultiProfile and loads nothing, so the
    ''' declared field defaults stay and InitSettings is not run. Otherwise the sheet at index 4 is
    ''' read with NotDefined, so the type stored in the file wins over WantedReportType.
    ''' </summary>
    Private Sub NewInit(ProfileFile As String, DoNotAdapt As Boolean)
        If ProfileFile <> "" AndAlso IO.File.Exists(ProfileFile) Then
            'In this case, I will have settings per report
            'The first I will open is 
            Dim wb As IWorkbook = Nothing
            Try
                wb = Factory.GetWorkbook(ProfileFile)
                ' Setting wb to Nothing is what stops the LoadSettings call below.
                If wb.Worksheets.Count = 1 Then 'Multiprofile but currently have one page -> might be bad
                    ReportType = ReportTypes.MultiProfile
                    wb = Nothing
                End If
            Catch ex As Exception
                ReportType = ReportTypes.MultiProfile
            End Try
            If wb IsNot Nothing Then
                LoadSettings(wb.Worksheets(4), ReportTypes.NotDefined, DoNotAdapt, ProfileFile)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Form-based constructor. It takes the estimate and the API from the form, so the form-guarded
    ''' steps in InitSettings and LoadSettings run.
    ''' </summary>
    Public Sub New(frmestimate As frmEstimate, clreport As clReportsBase, WantedReportType As ReportTypes, Optional ProfileFile As String = "", Optional DoNotAdapt As Boolean = False) 'Le Profil que l'on va donc utiliser par défaut' 
        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        MyAPI = estimate.MyAPI
        Me.clReport = clreport
        ReportType = WantedReportType
        NewInit(ProfileFile, DoNotAdapt)
    End Sub


    ''' <summary>
    ''' Byte-array variant: the blob is opened in memory, and OriginalFileNameToStore, when
    ''' non-empty, replaces the name stored in C13. A Nothing blob loads nothing.
    ''' </summary>
    Public Sub New(frmestimate As frmEstimate, clreport As clReportsBase, WantedReportType As ReportTypes, ProfileBlob As Byte(), Optional DoNotAdapt As Boolean = False, Optional OriginalFileNameToStore As String = "") 'Le Profil que l'on va donc utiliser par défaut' 
        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        MyAPI = estimate.MyAPI
        Me.clReport = clreport
        ReportType = WantedReportType
        If ProfileBlob IsNot Nothing Then
            Dim wb As IWorkbook = Factory.GetWorkbookSet().Workbooks.OpenFromMemory(ProfileBlob)
            Me.LoadSettings(wb.Worksheets(4), ReportTypes.NotDefined, DoNotAdapt, OriginalFileNameToStore)
        End If
    End Sub

    ''' <summary>
    ''' Estimate-based variant that does not assign frmestimate. It also stores ProfileInfo, whose
    ''' entries override the values read from the blob.
    ''' </summary>
    Public Sub New(estimate As Estimate, clreport As clReportsBase, WantedReportType As ReportTypes, ProfileBlob As Byte(), Optional ProfileInfo As Dictionary(Of String, Object) = Nothing, Optional DoNotAdapt As Boolean = False, Optional OriginalFileNameToStore As String = "") 'Le Profil que l'on va donc utiliser par défaut' 
        Me.estimate = estimate
        MyAPI = estimate.MyAPI
        Me.clReport = clreport
        Me.ProfileInfo = ProfileInfo
        ReportType = WantedReportType
        If ProfileBlob IsNot Nothing Then
            Dim wb As IWorkbook = Factory.GetWorkbookSet().Workbooks.OpenFromMemory(ProfileBlob)
            Me.LoadSettings(wb.Worksheets(4), ReportTypes.NotDefined, DoNotAdapt, OriginalFileNameToStore)
        End If
    End Sub

    ''' <summary>
    ''' File-based estimate variant; it loads through NewInit exactly as the form file constructor
    ''' does, and additionally keeps ProfileInfo.
    ''' </summary>
    Public Sub New(estimate As Estimate, clreport As clReportsBase, WantedReportType As ReportTypes, Optional ProfileFile As String = "", Optional ProfileInfo As Dictionary(Of String, Object) = Nothing, Optional DoNotAdapt As Boolean = False) 'Le Profil que l'on va donc utiliser par défaut' 
        Me.estimate = estimate
        MyAPI = estimate.MyAPI
        Me.clReport = clreport
        Me.ProfileInfo = ProfileInfo
        ReportType = WantedReportType
        NewInit(ProfileFile, DoNotAdapt)
    End Sub

    ''' <summary>
    ''' Resets every setting to its default for the current ReportType, so ReportType must be set
    ''' before the call. LoadSettings passes False for Synchronize so that sibling reports are not
    ''' synchronized with values that are only half loaded.
    ''' </summary>
    Public Sub InitSettings(Optional Synchronize As Boolean = True)
        If frmestimate IsNot Nothing Then Spacing = frmestimate.BoQSpacing
        If estimate IsNot Nothing Then
            Try
                ' The fonts are cleared first, so an empty BoQFonts entry, or a failure before
                ' decoding, leaves FontsDefined False.
                FontsDefined = False
                FontImage = Nothing
                FontsStr = estimate.GetInformationText(UCase("BoQFonts"), False)
                If FontsStr <> "" Then
                    Dim MyByteArray As Byte() = BlobManager.StrToByteArray(FontsStr)
                    If (MyByteArray.Length > 0) Then
                        FontImage = BlobManager.GetBoqTaskImage(MyByteArray)
                        FontsDefined = True
                        ' Slot 14 takes the estimate's header colour. A missing or unconvertible
                        ' colour value is ignored, and the slot-13 assignment below still runs.
                        If FontImage.BoQTaskBuffer IsNot Nothing Then
                            Try
                                Dim ColorRequired As System.Drawing.Color = System.Drawing.Color.FromArgb(CInt(estimate.GetInformationValue(UCase("BoQHeaderColor"), False)))
                                FontImage.BoQTaskBuffer(14).BackColor = ColorRequired
                            Catch ex As Exception
                            End Try
                            ' Slot 13 receives slot 12's entry marked "Valid"; LoadSettings checks
                            ' this same marker on fonts read from F4.
                            FontImage.BoQTaskBuffer(13) = FontImage.BoQTaskBuffer(12)
                            FontImage.BoQTaskBuffer(13).Description = "Valid"
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
        ' The printer name is read from a new PrintDocument, whose default page settings target
        ' the machine's default printer.
        Dim PrintD As New Printing.PrintDocument
        PrinterName = PrintD.DefaultPageSettings.PrinterSettings.PrinterName
        PaperSize = 9 'A4
        Landscape = False
        BlackAndWhite = False
        HeaderMargin = 22
        FooterMargin = 22
        TopMargin = 54
        BottomMargin = 54
        LeftMargin = 50
        RightMargin = 50
        CenterHorizontally = True
        CenterVertically = False
        CenterHeader = ""
        LeftHeader = ""
        RightHeader = ""
        CenterFooter = ""
        LeftFooter = ""
        RightFooter = ""

        ReportLanguage = ""
        ' en-US is the fallback culture; LoadSettings keeps it when C5 is empty or does not name a
        ' valid culture.
        ReportCulture = New CultureInfo("en-US")
        ReportPassWord = ""
        ReportLocked = False
        ReportAllowLanguages = False
        ReportAllowMiscellaneous = False
        ReportAllowShowHide = False
        ReportAllowExportAllColumns = True
        ReportAllowExportFormulas = True

        ReportDetailedRows = False 'False: only Items, True: Items, groups & set & floating and also empty rows (case of Overhead)' 
        ReportDatabaseOfEstimate = False
        ReportOverheadCostsMinute = False

        ReportDetailsOfOptions = False
        ReportGroupsContents = False
        ReportExpandAllSets = True
        ReportContractingFactors = False
        ReportCurrenciesOnTotals = False
        ReportPricesPerUnit = False
        ReportReferencesInColumnItem = False
        TakeAllRowsRegardlessTheirQuantities = False
        ReportNonSignificantZerosInReferences = False
        ReportColorMakers = False
        ReportColorGroups = False
        ReportColorBase = False
        ReportShowAllRows = True
        ReportShowFirstRow = True
        ReportShowTotals = True
        ReportGlobalTotalRows = True
        ReportNoHeadersInExport = False 'Only for the export from Rows Selection
        ReportCoreEstimate = True
        ReportHideGroupDetailPrices = False
        ReportPageBreakBeforeOptions = True
        ReportShowTotalsInBranch = False
        ReportFreezeColumn = 0
        ReportFreezeRow = 0
        '-----------------------' 
        ReportSortAndGroupRows = False
        ReportCoCWithDatabase = False
        ReportCoCWithTable = False
        TakeAllRowsRegardlessTheirQuantities = False
        ReportTreeStructureBound = QDVDatabase.IndexFields.ID
        ReportSubTotalsTitleColor = False 'If I want to get the subtotals description as title' 
        ReportDescriptionsOnSubTotals = False
        ReportItemsOnSubTotals = False
        ReportIgnoreBOQStructure = False
        ReportAccurateSellingPrices = False
        '-----------------------' 
        'Show or hide the Totals'
        ReportHideTotals = -1
        '-----------------------' 
        ReportLevel = -1 'Level to export
        '-----------------------' 
        'Nomenclatures' 
        '-----------------------' 
        If frmestimate IsNot Nothing Then
            NomenclaturesColor = frmestimate.NomenclaturesColor
            NomenclaturesFilter1 = frmestimate.NomenclaturesFilter1
            NomenclaturesFontName = frmestimate.NomenclaturesFontName
            NomenclaturesFontSize = frmestimate.NomenclaturesFontSize
            NomenclaturesGroupBy = frmestimate.NomenclaturesGroupBy
            NomenclaturesIncludeHat = frmestimate.NomenclaturesIncludeHat
            NomenclaturesMode = frmestimate.NomenclaturesMode
            NomenclaturesSortBy = frmestimate.NomenclaturesSortBy
            NomenclaturesTask = frmestimate.NomenclaturesTask
            NomenclaturesText = frmestimate.NomenclaturesText
            NomenclaturesTaskColor = frmestimate.NomenclaturesTaskColor
        End If
        NomenclaturesViewType = Estimate.ViewType.Simplified
        ' Per-type defaults. ReportPricesOnDetailedRows, ReportBottomAreaOfWBS, ReportOptionalArea
        ' and the VAT pair are set only in this block, so Overhead, Pivot, NotDefined and
        ' MultiProfile keep whatever those fields held before. Gridlines also come from the form
        ' only for the four listed types.
        Select Case ReportType 'Different selon le type d'export ' 
            Case ReportTypes.WBS
                ReportPricesOnDetailedRows = False
                ReportBottomAreaOfWBS = True
                ReportOptionalArea = True
                If frmestimate IsNot Nothing Then
                    ' Exactly one VAT total is on: with VATEnabled True, including VAT is True and
                    ' excluding VAT is False.
                    ReportTotalIncludingVAT = frmestimate.VATEnabled
                    ReportTotalExcludingVAT = Not ReportTotalIncludingVAT
                    ReportGridLines = frmestimate.BoQGridlines
                End If
            Case ReportTypes.CallOffContract
                ReportDetailedRows = True
                ReportPricesOnDetailedRows = True
                ReportBottomAreaOfWBS = True
                ReportOptionalArea = False
                If frmestimate IsNot Nothing Then
                    ReportTotalIncludingVAT = frmestimate.VATEnabled
                    ReportTotalExcludingVAT = Not ReportTotalIncludingVAT
                    ReportGridLines = frmestimate.BoQGridlines
                End If
            ' Minutes always uses totals excluding VAT, whatever the form's VAT setting.
            Case ReportTypes.Minutes
                ReportDetailedRows = True
                ReportPricesOnDetailedRows = True
                ReportBottomAreaOfWBS = False
                ReportOptionalArea = True
                ReportTotalIncludingVAT = False
                ReportTotalExcludingVAT = True
                If frmestimate IsNot Nothing Then ReportGridLines = frmestimate.BoQGridlines
            Case ReportTypes.Nomenclatures
                ReportPricesOnDetailedRows = True
                ReportBottomAreaOfWBS = False
                ReportOptionalArea = False
                ReportTotalIncludingVAT = False
                ReportTotalExcludingVAT = False
                If frmestimate IsNot Nothing Then ReportGridLines = frmestimate.NomenclaturesGridlines
            Case ReportTypes.NotDefined 'Defaut

            Case Else

        End Select
        ' Version 0 means that none of the upgrade steps in LoadSettings has been applied.
        ReportVersion = 0
        ' Pushes this part's values to the other parts of the same multi-report, keyed by the
        ' report Guid. Settings built without a clReport skip this step.
        If Synchronize AndAlso clReport IsNot Nothing Then clReport.MultiReport.SynchronizeThisPartWithOthers(clReport.Guid)

        LoadDropdowns()
    End Sub

    ''' <summary>
    ''' Each ProfileInfo key must name a public instance field, with exact case since no IgnoreCase
    ''' flag is given. Its value is converted according to the field's type name: Boolean through
    ''' CBool, Double through CDbl, and any other type through CInt. For example, {"Landscape": 1,
    ''' "TopMargin": "40"} sets Landscape True and TopMargin 40. Keys with no matching field,
    ''' properties such as TreeStructureBound, and conversions or assignments that throw are skipped
    ''' silently, and the remaining keys are still applied.
    ''' </summary>
    Private Sub AdaptWithProfileInfo1()
        If ProfileInfo IsNot Nothing Then
            For Each search As String In ProfileInfo.Keys
                Try
                    Dim fi As Reflection.FieldInfo = Me.GetType().GetField(search, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                    If fi IsNot Nothing Then
                        Select Case fi.FieldType.Name
                            Case "Boolean"
                                fi.SetValue(Me, CBool(ProfileInfo.Item(search)))
                            Case "Double"
                                fi.SetValue(Me, CDbl(ProfileInfo.Item(search)))
                            Case Else
                                fi.SetValue(Me, CInt(ProfileInfo.Item(search)))
                        End Select
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Cell layout: column B holds page setup; C holds general and protection options; D and E hold
    ''' content flags; F holds freeze panes, level, fonts and version; G holds the nomenclature
    ''' options; H holds the call-off contract options. Booleans are written through CDbl, so True
    ''' is stored as -1 and False as 0, and CBool reads both back correctly.
    ''' </summary>
    Public Sub SaveSettings(wSheet As IWorksheet)
        wSheet.Cells("B15").Value = PrinterName
        wSheet.Cells("B16").Value = PaperSize
        wSheet.Cells("B17").Value = Landscape
        wSheet.Cells("B18").Value = BlackAndWhite
        wSheet.Cells("B19").Value = HeaderMargin
        wSheet.Cells("B20").Value = FooterMargin
        wSheet.Cells("B21").Value = TopMargin
        wSheet.Cells("B22").Value = BottomMargin
        wSheet.Cells("B23").Value = LeftMargin
        wSheet.Cells("B24").Value = RightMargin
        wSheet.Cells("B25").Value = CenterHorizontally
        wSheet.Cells("B26").Value = CenterVertically
        wSheet.Cells("B27").Value = CenterHeader
        wSheet.Cells("B28").Value = LeftHeader
        wSheet.Cells("B29").Value = RightHeader
        wSheet.Cells("B30").Value = CenterFooter
        wSheet.Cells("B31").Value = LeftFooter
        wSheet.Cells("B32").Value = RightFooter

        wSheet.Cells("C1").Value = Spacing
        wSheet.Cells("C4").Value = CInt(ReportType)
        wSheet.Cells("C5").Value = ReportLanguage
        ' The password is stored encrypted; LoadSettings decrypts C6 only when it is non-empty.
        wSheet.Cells("C6").Value = Crypto.EncryptData(ReportPassWord)
        wSheet.Cells("C7").Value = CDbl(ReportLocked)
        wSheet.Cells("C8").Value = CDbl(ReportAllowLanguages)
        wSheet.Cells("C9").Value = CDbl(ReportAllowShowHide)
        wSheet.Cells("C10").Value = CDbl(ReportAllowMiscellaneous)
        wSheet.Cells("C11").Value = CDbl(ReportAllowExportAllColumns)
        wSheet.Cells("C12").Value = CDbl(ReportAllowExportFormulas)
        wSheet.Cells("C13").Value = OriginalFileName

        wSheet.Cells("D1").Value = CDbl(ReportDetailedRows)
        wSheet.Cells("D2").Value = CDbl(ReportPricesOnDetailedRows)
        wSheet.Cells("D3").Value = CDbl(ReportDetailsOfOptions)
        wSheet.Cells("D4").Value = CDbl(ReportGroupsContents)
        wSheet.Cells("D5").Value = CDbl(ReportContractingFactors)
        wSheet.Cells("D6").Value = CDbl(ReportTotalIncludingVAT)
        wSheet.Cells("D7").Value = CDbl(ReportCurrenciesOnTotals)
        wSheet.Cells("D8").Value = CDbl(ReportPricesPerUnit)
        wSheet.Cells("D9").Value = CDbl(ReportReferencesInColumnItem)
        wSheet.Cells("D10").Value = CDbl(ReportNonSignificantZerosInReferences)
        wSheet.Cells("D11").Value = CDbl(ReportGridLines)
        wSheet.Cells("D12").Value = CDbl(ReportColorMakers)
        wSheet.Cells("D13").Value = CDbl(ReportShowAllRows)
        wSheet.Cells("D14").Value = CDbl(ReportTotalExcludingVAT)
        wSheet.Cells("D15").Value = CDbl(ReportDatabaseOfEstimate)
        wSheet.Cells("D16").Value = CDbl(ReportOverheadCostsMinute)
        wSheet.Cells("D17").Value = CDbl(ReportNoHeadersInExport)
        wSheet.Cells("D18").Value = CDbl(ReportShowFirstRow)
        wSheet.Cells("D19").Value = CDbl(ReportShowTotals)
        'Rajouté le 22052009 article d'ouverture et d'accroche'
        wSheet.Cells("D20").Value = CDbl(ReportBottomAreaOfWBS)
        wSheet.Cells("D21").Value = CDbl(ReportCoreEstimate)
        wSheet.Cells("D22").Value = CDbl(ReportOptionalArea)
        wSheet.Cells("D23").Value = CDbl(ReportHideGroupDetailPrices)
        wSheet.Cells("D24").Value = CDbl(ReportColorGroups)
        wSheet.Cells("D25").Value = CDbl(ReportColorBase)
        wSheet.Cells("D26").Value = CDbl(ReportExpandAllSets)
        wSheet.Cells("D27").Value = CDbl(ReportGlobalTotalRows)
        wSheet.Cells("D28").Value = CDbl(ReportPageBreakBeforeOptions)
        wSheet.Cells("D29").Value = CDbl(ReportShowTotalsInBranch)
        wSheet.Cells("D30").Value = CDbl(TakeAllRowsRegardlessTheirQuantities)
        wSheet.Cells("E1").Value = CDbl(ReportSubTotalsTitleColor) 'If I want to get the subtotals description as title' 
        wSheet.Cells("E2").Value = CDbl(ReportDescriptionsOnSubTotals)
        wSheet.Cells("E3").Value = CDbl(ReportItemsOnSubTotals)
        wSheet.Cells("E4").Value = CDbl(ReportIgnoreBOQStructure)
        wSheet.Cells("E5").Value = CDbl(ReportAccurateSellingPrices)
        wSheet.Cells("E6").Value = ReportHideTotals  'Show/Hide totals' 

        wSheet.Cells("F1").Value = ReportFreezeColumn
        wSheet.Cells("F2").Value = ReportFreezeRow
        wSheet.Cells("F3").Value = ReportLevel
        ' FontsStr is rebuilt from FontImage so that changes made to the image after loading are
        ' saved. When no fonts are defined, the last FontsStr is written unchanged.
        If FontsDefined Then
            Dim MyByteArray As Byte() = BlobManager.GetBytesImage(FontImage)
            FontsStr = BlobManager.ByteArrayToStr(MyByteArray)
        End If
        wSheet.Cells("F4").Value = FontsStr 'Fonts'
        wSheet.Cells("F5").Value = ReportVersion

        '-----------------------' 
        'Nomenclature' 
        '-----------------------' 
        wSheet.Cells("G1").Value = CInt(NomenclaturesFilter1)
        ' These three strings are written with a leading apostrophe, the spreadsheet text prefix,
        ' so that digit strings such as the padded task code stay text. LoadSettings reads them
        ' back with CStr.
        wSheet.Cells("G2").Value = "'" & NomenclaturesGroupBy
        wSheet.Cells("G3").Value = "'" & NomenclaturesSortBy
        wSheet.Cells("G4").Value = CDbl(NomenclaturesIncludeHat)
        wSheet.Cells("G5").Value = CInt(NomenclaturesColor)
        wSheet.Cells("G6").Value = NomenclaturesFontSize
        wSheet.Cells("G7").Value = NomenclaturesFontName
        wSheet.Cells("G8").Value = "'" & NomenclaturesTask
        wSheet.Cells("G9").Value = NomenclaturesTaskColor
        wSheet.Cells("G10").Value = CInt(NomenclaturesMode)
        wSheet.Cells("G11").Value = CInt(NomenclaturesViewType)
        wSheet.Cells("G12").Value = NomenclaturesText

        '-----------------------' 
        'Rajouté le 2023-04-28' 
        wSheet.Cells("H1").Value = CDbl(ReportSortAndGroupRows)
        wSheet.Cells("H2").Value = CDbl(ReportCoCWithDatabase)
        wSheet.Cells("H3").Value = CDbl(ReportCoCWithTable)
        ' The enum is written as an integer; LoadSettings falls back to ID when H4 is empty.
        wSheet.Cells("H4").Value = CInt(ReportTreeStructureBound)

    End Sub

    ''' <summary>
    ''' Starts from InitSettings(False) defaults for the type held before C4 is read, then
    ''' overwrites each field only when its cell holds a value, so older profiles that lack newer
    ''' cells keep those defaults. A WantedReportType of NotDefined keeps the stored type; any other
    ''' value replaces it after normalization. DoNotAdapt skips the printer and paper adjustment.
    ''' </summary>
    Public Sub LoadSettings(wSheet As IWorksheet, Optional WantedReportType As ReportTypes = ReportTypes.NotDefined, Optional DoNotAdapt As Boolean = False, Optional OriginalFileNameToUse As String = "")
        InitSettings(False)
        If wSheet.Cells("B15").Value IsNot Nothing Then PrinterName = CStr(wSheet.Cells("B15").Value)
        If wSheet.Cells("B16").Value IsNot Nothing Then PaperSize = CInt(wSheet.Cells("B16").Value)
        If wSheet.Cells("B17").Value IsNot Nothing Then Landscape = CBool(wSheet.Cells("B17").Value)
        If wSheet.Cells("B18").Value IsNot Nothing Then BlackAndWhite = CBool(wSheet.Cells("B18").Value)
        If wSheet.Cells("B19").Value IsNot Nothing Then HeaderMargin = CDbl(wSheet.Cells("B19").Value)
        If wSheet.Cells("B20").Value IsNot Nothing Then FooterMargin = CDbl(wSheet.Cells("B20").Value)
        If wSheet.Cells("B21").Value IsNot Nothing Then TopMargin = CDbl(wSheet.Cells("B21").Value)
        If wSheet.Cells("B22").Value IsNot Nothing Then BottomMargin = CDbl(wSheet.Cells("B22").Value)
        If wSheet.Cells("B23").Value IsNot Nothing Then LeftMargin = CDbl(wSheet.Cells("B23").Value)
        If wSheet.Cells("B24").Value IsNot Nothing Then RightMargin = CDbl(wSheet.Cells("B24").Value)
        If wSheet.Cells("B25").Value IsNot Nothing Then CenterHorizontally = CBool(wSheet.Cells("B25").Value)
        If wSheet.Cells("B26").Value IsNot Nothing Then CenterVertically = CBool(wSheet.Cells("B26").Value)
        If wSheet.Cells("B27").Value IsNot Nothing Then CenterHeader = CStr(wSheet.Cells("B27").Value)
        If wSheet.Cells("B28").Value IsNot Nothing Then LeftHeader = CStr(wSheet.Cells("B28").Value)
        If wSheet.Cells("B29").Value IsNot Nothing Then RightHeader = CStr(wSheet.Cells("B29").Value)
        If wSheet.Cells("B30").Value IsNot Nothing Then CenterFooter = CStr(wSheet.Cells("B30").Value)
        If wSheet.Cells("B31").Value IsNot Nothing Then LeftFooter = CStr(wSheet.Cells("B31").Value)
        If wSheet.Cells("B32").Value IsNot Nothing Then RightFooter = CStr(wSheet.Cells("B32").Value)
        ' The printer and paper check runs right after the page-setup cells are read, before any
        ' other setting.
        If Not DoNotAdapt Then CheckAndAdaptPrinterAndPaperSize()
        If wSheet.Cells("C1").Value IsNot Nothing Then Spacing = CInt(wSheet.Cells("C1").Value)
        ' This is the raw stored number; values outside the enum are normalized by the Select Case
        ' further down.
        If wSheet.Cells("C4").Value IsNot Nothing Then ReportType = CType(CInt(wSheet.Cells("C4").Value), ReportTypes)
        If wSheet.Cells("C5").Value IsNot Nothing Then ReportLanguage = CStr(wSheet.Cells("C5").Value)
        ' An empty C6 leaves the password empty, so DecryptData is only called on non-empty text.
        If wSheet.Cells("C6").Value IsNot Nothing AndAlso wSheet.Cells("C6").Value <> "" Then ReportPassWord = Crypto.DecryptData(CStr(wSheet.Cells("C6").Value))
        If wSheet.Cells("C7").Value IsNot Nothing Then ReportLocked = CBool(wSheet.Cells("C7").Value)
        If wSheet.Cells("C8").Value IsNot Nothing Then ReportAllowLanguages = CBool(wSheet.Cells("C8").Value)
        If wSheet.Cells("C9").Value IsNot Nothing Then ReportAllowShowHide = CBool(wSheet.Cells("C9").Value)
        If wSheet.Cells("C10").Value IsNot Nothing Then ReportAllowMiscellaneous = CBool(wSheet.Cells("C10").Value)
        If wSheet.Cells("C11").Value IsNot Nothing Then ReportAllowExportAllColumns = CBool(wSheet.Cells("C11").Value)
        If wSheet.Cells("C12").Value IsNot Nothing Then ReportAllowExportFormulas = CBool(wSheet.Cells("C12").Value)
        If OriginalFileNameToUse <> "" Then 'Si c'est un profil issu d'un multiprofil' 
            OriginalFileName = OriginalFileNameToUse
        ElseIf wSheet.Cells("C13").Value IsNot Nothing Then
            OriginalFileName = CStr(wSheet.Cells("C13").Value) 'Va permettre de voir si le profil a bougé'
        End If
        ' The window caption shows the profile file name only when the estimate has no
        ' multi-report or at most one part.
        If frmestimate IsNot Nothing Then
            If frmestimate.clMultiReports Is Nothing OrElse frmestimate.clMultiReports.NrParts <= 1 Then
                frmestimate.AdaptCaptionWithProfileFileName(OriginalFileName)
            End If
        End If

        ' An empty language keeps the en-US culture set by InitSettings; a name that CultureInfo
        ' rejects also falls back to en-US.
        If ReportLanguage <> "" Then
            Try
                ReportCulture = New CultureInfo(ReportLanguage)
            Catch ex As Exception
                ReportCulture = New CultureInfo("en-US")
            End Try
        End If

        ' The estimate's record, repaint and recalc flags are captured before the global-variable
        ' write and restored after it, so whatever the write does to them does not outlast it.
        Dim MR As Boolean = estimate.mustrecord
        Dim re As Boolean = estimate.MustRepaintReport
        Dim rec As Boolean = estimate.MustRecalcReport

        ' Publishes the report language, possibly empty, as the SYS_LANG_REPORT global variable of
        ' the estimate.
        estimate.WriteGlobalVariable("SYS_LANG_REPORT", Estimate.EGlobalVarType.QDVString, ReportLanguage, Estimate.EGlobalVarAccess.MCAccess_All, False, True, False, False)
        estimate.mustrecord = MR
        estimate.MustRepaintReport = re
        estimate.MustRecalcReport = rec


        If wSheet.Cells("D1").Value IsNot Nothing Then ReportDetailedRows = CBool(wSheet.Cells("D1").Value)
        If wSheet.Cells("D2").Value IsNot Nothing Then ReportPricesOnDetailedRows = CBool(wSheet.Cells("D2").Value)
        If wSheet.Cells("D3").Value IsNot Nothing Then ReportDetailsOfOptions = CBool(wSheet.Cells("D3").Value)
        If wSheet.Cells("D4").Value IsNot Nothing Then ReportGroupsContents = CBool(wSheet.Cells("D4").Value)
        If wSheet.Cells("D5").Value IsNot Nothing Then ReportContractingFactors = CBool(wSheet.Cells("D5").Value)
        ' This test runs on the type read from C4, counting legacy values 1 and 2 as WBS. Every
        ' type other than WBS, Minutes and call-off contract ends with both VAT totals False.
        If ReportType = ReportTypes.WBS OrElse CInt(ReportType) = 1 OrElse CInt(ReportType) = 2 OrElse ReportType = ReportTypes.Minutes OrElse ReportType = ReportTypes.CallOffContract Then
            ' When D14 is absent, excluding VAT is the opposite of including VAT: D6 = True with
            ' no D14 gives excluding VAT False.
            If wSheet.Cells("D6").Value IsNot Nothing Then ReportTotalIncludingVAT = CBool(wSheet.Cells("D6").Value)
            If wSheet.Cells("D14").Value IsNot Nothing Then
                ReportTotalExcludingVAT = CBool(wSheet.Cells("D14").Value)
            Else
                ReportTotalExcludingVAT = Not ReportTotalIncludingVAT
            End If
        Else
            ReportTotalIncludingVAT = False
            ReportTotalExcludingVAT = False
        End If
        If wSheet.Cells("D7").Value IsNot Nothing Then ReportCurrenciesOnTotals = CBool(wSheet.Cells("D7").Value)
        If wSheet.Cells("D8").Value IsNot Nothing Then ReportPricesPerUnit = CBool(wSheet.Cells("D8").Value)
        If wSheet.Cells("D9").Value IsNot Nothing Then ReportReferencesInColumnItem = CBool(wSheet.Cells("D9").Value)
        If wSheet.Cells("D10").Value IsNot Nothing Then ReportNonSignificantZerosInReferences = CBool(wSheet.Cells("D10").Value)
        If wSheet.Cells("D11").Value IsNot Nothing Then ReportGridLines = CBool(wSheet.Cells("D11").Value)
        If wSheet.Cells("D12").Value IsNot Nothing Then ReportColorMakers = CBool(wSheet.Cells("D12").Value)
        If wSheet.Cells("D13").Value IsNot Nothing Then ReportShowAllRows = CBool(wSheet.Cells("D13").Value)

        If wSheet.Cells("D15").Value IsNot Nothing Then ReportDatabaseOfEstimate = CBool(wSheet.Cells("D15").Value)
        If wSheet.Cells("D16").Value IsNot Nothing Then ReportOverheadCostsMinute = CBool(wSheet.Cells("D16").Value)
        If wSheet.Cells("D17").Value IsNot Nothing Then ReportNoHeadersInExport = CBool(wSheet.Cells("D17").Value)
        If wSheet.Cells("D18").Value IsNot Nothing Then ReportShowFirstRow = CBool(wSheet.Cells("D18").Value)
        If wSheet.Cells("D19").Value IsNot Nothing Then ReportShowTotals = CBool(wSheet.Cells("D19").Value)
        'Rajouté le 22052009 article d'ouverture et d'accroche'
        If wSheet.Cells("D20").Value IsNot Nothing Then ReportBottomAreaOfWBS = CBool(wSheet.Cells("D20").Value)
        If wSheet.Cells("D21").Value IsNot Nothing Then ReportCoreEstimate = CBool(wSheet.Cells("D21").Value)
        If wSheet.Cells("D22").Value IsNot Nothing Then ReportOptionalArea = CBool(wSheet.Cells("D22").Value)
        If wSheet.Cells("D23").Value IsNot Nothing Then ReportHideGroupDetailPrices = CBool(wSheet.Cells("D23").Value)
        ' When D24 or D25 is missing, a Minutes report takes that colour option from
        ' ReportColorMakers; other types keep their defaults.
        If wSheet.Cells("D24").Value IsNot Nothing Then
            ReportColorGroups = CBool(wSheet.Cells("D24").Value)
        Else 'In fact, this is the case where the model had been used
            If ReportType = ReportTypes.Minutes Then ReportColorGroups = ReportColorMakers
        End If
        If wSheet.Cells("D25").Value IsNot Nothing Then
            ReportColorBase = CBool(wSheet.Cells("D25").Value)
        Else 'In fact, this is the case where the model had been used
            If ReportType = ReportTypes.Minutes Then ReportColorBase = ReportColorMakers
        End If
        ' Unlike most cells, an empty D26 to D29 sets an explicit value. For D26 that value is
        ' False, which differs from the declared True.
        If wSheet.Cells("D26").Value IsNot Nothing Then ReportExpandAllSets = CBool(wSheet.Cells("D26").Value) Else ReportExpandAllSets = False
        If wSheet.Cells("D27").Value IsNot Nothing Then ReportGlobalTotalRows = CBool(wSheet.Cells("D27").Value) Else ReportGlobalTotalRows = True
        If wSheet.Cells("D28").Value IsNot Nothing Then ReportPageBreakBeforeOptions = CBool(wSheet.Cells("D28").Value) Else ReportPageBreakBeforeOptions = True
        If wSheet.Cells("D29").Value IsNot Nothing Then ReportShowTotalsInBranch = CBool(wSheet.Cells("D29").Value) Else ReportShowTotalsInBranch = False
        If wSheet.Cells("D30").Value IsNot Nothing Then TakeAllRowsRegardlessTheirQuantities = CBool(wSheet.Cells("D30").Value)
        If wSheet.Cells("E1").Value IsNot Nothing Then ReportSubTotalsTitleColor = CBool(wSheet.Cells("E1").Value) 'If I want to get the subtotals description as title' 
        If wSheet.Cells("E2").Value IsNot Nothing Then ReportDescriptionsOnSubTotals = CBool(wSheet.Cells("E2").Value)
        If wSheet.Cells("E3").Value IsNot Nothing Then ReportItemsOnSubTotals = CBool(wSheet.Cells("E3").Value)
        If wSheet.Cells("E4").Value IsNot Nothing Then ReportIgnoreBOQStructure = CBool(wSheet.Cells("E4").Value)
        If wSheet.Cells("E5").Value IsNot Nothing Then ReportAccurateSellingPrices = CBool(wSheet.Cells("E5").Value)
        If wSheet.Cells("E6").Value IsNot Nothing Then ReportHideTotals = CInt(wSheet.Cells("E6").Value) 'Show/hide totals'
        If wSheet.Cells("F1").Value IsNot Nothing Then ReportFreezeColumn = CInt(wSheet.Cells("F1").Value)
        If wSheet.Cells("F2").Value IsNot Nothing Then ReportFreezeRow = CInt(wSheet.Cells("F2").Value)
        If wSheet.Cells("F3").Value IsNot Nothing Then ReportLevel = CInt(wSheet.Cells("F3").Value)
        ' Fonts read from F4 replace those InitSettings loaded from the estimate; an empty or
        ' missing F4 keeps the estimate's fonts.
        Dim tampon As Byte()
        If wSheet.Cells("F4").Value IsNot Nothing Then
            FontsStr = CStr(wSheet.Cells("F4").Value)
            If FontsStr <> "" Then
                tampon = BlobManager.StrToByteArray(FontsStr)
                If tampon.Length > 0 Then
                    FontImage = BlobManager.GetBoqTaskImage(tampon)
                    FontsDefined = True
                    ' A profile whose slot 13 lacks the "Valid" marker gets slot 12 put into that
                    ' slot, the same repair InitSettings applies.
                    If FontImage.BoQTaskBuffer(13).Description <> "Valid" Then
                        FontImage.BoQTaskBuffer(13) = FontImage.BoQTaskBuffer(12)
                        FontImage.BoQTaskBuffer(13).Description = "Valid"
                    End If
                End If
            End If
        End If
        If wSheet.Cells("F5").Value IsNot Nothing Then ReportVersion = CInt(wSheet.Cells("F5").Value) Else ReportVersion = 0 'If no ReportVersion the it means that it is a version older than the version 0
        '-----------------------' 
        'Nomenclature' 
        '-----------------------' 
        If wSheet.Cells("G1").Value IsNot Nothing Then NomenclaturesFilter1 = CType(CInt(wSheet.Cells("G1").Value), clNomenAPI.Filter1IDs)
        If wSheet.Cells("G2").Value IsNot Nothing Then NomenclaturesGroupBy = CStr(wSheet.Cells("G2").Value)
        If wSheet.Cells("G3").Value IsNot Nothing Then NomenclaturesSortBy = CStr(wSheet.Cells("G3").Value)
        If wSheet.Cells("G4").Value IsNot Nothing Then NomenclaturesIncludeHat = CBool(wSheet.Cells("G4").Value)
        If wSheet.Cells("G5").Value IsNot Nothing Then NomenclaturesColor = CType(CInt(wSheet.Cells("G5").Value), ColorIdx)
        If wSheet.Cells("G6").Value IsNot Nothing Then NomenclaturesFontSize = CInt(wSheet.Cells("G6").Value)
        If wSheet.Cells("G7").Value IsNot Nothing Then NomenclaturesFontName = CStr(wSheet.Cells("G7").Value)
        If wSheet.Cells("G8").Value IsNot Nothing Then NomenclaturesTask = CStr(wSheet.Cells("G8").Value)
        If wSheet.Cells("G9").Value IsNot Nothing Then NomenclaturesTaskColor = CInt(wSheet.Cells("G9").Value)
        If wSheet.Cells("G10").Value IsNot Nothing Then NomenclaturesMode = CType(CInt(wSheet.Cells("G10").Value), clNomenAPI.ModeIds)
        If wSheet.Cells("G11").Value IsNot Nothing Then NomenclaturesViewType = CType(CInt(wSheet.Cells("G11").Value), Estimate.ViewType)
        If wSheet.Cells("G12").Value IsNot Nothing Then NomenclaturesText = CStr(wSheet.Cells("G12").Value)
        '-----------------------' 
        'Rajouté le 2023-04-28' 
        If wSheet.Cells("H1").Value IsNot Nothing Then ReportSortAndGroupRows = CBool(wSheet.Cells("H1").Value) Else ReportSortAndGroupRows = False
        If wSheet.Cells("H2").Value IsNot Nothing Then ReportCoCWithDatabase = CBool(wSheet.Cells("H2").Value) Else ReportCoCWithDatabase = False
        If wSheet.Cells("H3").Value IsNot Nothing Then ReportCoCWithTable = CBool(wSheet.Cells("H3").Value) Else ReportCoCWithTable = False
        If wSheet.Cells("H4").Value IsNot Nothing Then ReportTreeStructureBound = CType(CInt(wSheet.Cells("H4").Value), QDVDatabase.IndexFields) Else ReportTreeStructureBound = QDVDatabase.IndexFields.ID


        ' Normalizes the stored type. Legacy 1 becomes WBS without detailed rows, legacy 2 becomes
        ' WBS with detailed rows, and the known types stay as they are. NotDefined, MultiProfile
        ' and any other number become WBS. For example, C4 = 2 gives WBS with ReportDetailedRows
        ' True, overriding D1.
        Select Case ReportType
            Case 1
                ReportType = ReportTypes.WBS
                ReportDetailedRows = False

            Case 2
                ReportType = ReportTypes.WBS
                ReportDetailedRows = True

            Case ReportTypes.Minutes

            Case ReportTypes.Nomenclatures

            Case ReportTypes.WBS

            Case ReportTypes.Overhead

            Case ReportTypes.Pivot

            Case ReportTypes.CallOffContract

            Case Else
                ReportType = ReportTypes.WBS
        End Select

        ' The caller's wanted type is applied only after normalization, so the VAT and colour
        ' decisions above were made with the stored type.
        If WantedReportType <> ReportTypes.NotDefined Then ReportType = WantedReportType
        ' A Minutes report loaded from a profile without D15 gets detailed rows, whatever D1 held.
        If ReportType = ReportTypes.Minutes AndAlso wSheet.Cells("D15").Value Is Nothing Then ReportDetailedRows = True
        ' Records the type as the last one used in the main settings. Pivot and call-off contract
        ' update only the numeric field, and any other type leaves both fields untouched.
        If frmestimate IsNot Nothing Then
            Select Case ReportType
                Case ReportTypes.WBS
                    MyAPI.MainSettings.LastReportType = QDVSettingsMain.ELastReportType.WBS
                    MyAPI.MainSettings.LastReportTypeNum = QDVSettingsMain.ELastReportType.WBS
                Case ReportTypes.Minutes
                    MyAPI.MainSettings.LastReportType = QDVSettingsMain.ELastReportType.Minutes
                    MyAPI.MainSettings.LastReportTypeNum = QDVSettingsMain.ELastReportType.Minutes
                Case ReportTypes.Nomenclatures
                    MyAPI.MainSettings.LastReportType = QDVSettingsMain.ELastReportType.Nomenclatures
                    MyAPI.MainSettings.LastReportTypeNum = QDVSettingsMain.ELastReportType.Nomenclatures
                Case ReportTypes.Overhead
                    MyAPI.MainSettings.LastReportType = QDVSettingsMain.ELastReportType.Overhead
                    MyAPI.MainSettings.LastReportTypeNum = QDVSettingsMain.ELastReportType.Overhead
                Case ReportTypes.Pivot
                    MyAPI.MainSettings.LastReportTypeNum = QDVSettingsMain.ELastReportType.Pivot
                Case ReportTypes.CallOffContract
                    MyAPI.MainSettings.LastReportTypeNum = QDVSettingsMain.ELastReportType.CallOffContract
            End Select
        End If
        ' ProfileInfo overrides come after every cell and type decision, but before the version
        ' upgrades, which can still change them.
        AdaptWithProfileInfo1()
        ' Applies the upgrade steps in order, starting from the stored version. Example: version 0
        ' on a call-off contract turns on prices on detailed rows, becomes 1, turns off group
        ' contents, becomes 2 and stops. Version 2 or more skips the loop, and a negative version
        ' reaches Case Else, is set to 2 and runs no step.
        Do While ReportVersion < 2
            Select Case ReportVersion
                Case 0
                    If ReportType = ReportTypes.CallOffContract Then ReportPricesOnDetailedRows = True
                Case 1
                    If ReportType = ReportTypes.CallOffContract Then ReportGroupsContents = False
                Case Else
                    ReportVersion = 2
                    Exit Do
            End Select
            ReportVersion += 1
        Loop
        ' Synchronization runs once here, after all values are final, because InitSettings was
        ' called with Synchronize False.
        If clReport IsNot Nothing Then clReport.MultiReport.SynchronizeThisPartWithOthers(clReport.Guid)
        LoadDropdowns()
    End Sub

    ''' <summary>
    ''' Rebuilds the caption-to-type list and hands it to the form with the current type selected;
    ''' without a form it does nothing. The values match the ReportTypes numbers, MultiProfile and
    ''' NotDefined are not offered, and SortedList.Add throws if two resource captions are equal.
    ''' </summary>
    Friend Sub LoadDropdowns()
        If frmestimate Is Nothing Then Exit Sub
        ReportTypesList.Clear()
        ReportTypesList.Add(My.Resources.Resources.Report_WBS, 6)
        ReportTypesList.Add(My.Resources.Resources.Report_Minute, 3)
        ReportTypesList.Add(My.Resources.Resources.Report_Nomenclatures, 4)
        ReportTypesList.Add(My.Resources.Resources.Report_Overhead, 8)
        ReportTypesList.Add(My.Resources.Resources.Report_Pivot, 9)
        ReportTypesList.Add(My.Resources.Resources.Report_CallOffContracts, 10)
        frmestimate.FillReportTypes(ReportTypesList, CInt(ReportType))
    End Sub


End Class
End Namespace
