Imports SpreadsheetGear
Imports Ixdaza.CommonApi
Imports System.Reflection
Imports System.Globalization

''' <summary>
''' Print and report options of a cost estimate. Every option starts as Nothing, meaning "not
''' set", so a table built from this object carries only the options that were given a value.
''' </summary>
Public Class ReportProperties

#Region "Report Properties"
  '''<summary>Printer</summary>
  Public Property PrinterName As String = Nothing

  '''<summary>Printer - Paper size</summary>
  Public Property PaperSize As SpreadsheetGear.PaperSize? = Nothing

  '''<summary>Printer - Landscape</summary>
  Public Property Landscape As Boolean? = Nothing

  '''<summary>Printer - B&amp;W</summary>
  Public Property BlackAndWhite As Boolean? = Nothing

  '''<summary>Printer - Margins</summary>
  '''<remarks>Header margin</remarks>
  Public Property HeaderMargin As Double? = Nothing

  '''<summary>Printer - Margins</summary>
  '''<remarks>Footer margin</remarks>
  Public Property FooterMargin As Double? = Nothing

  '''<summary>Printer - Margins</summary>
  '''<remarks>Top margin</remarks>
  Public Property TopMargin As Double? = Nothing

  '''<summary>Printer - Margins</summary>
  '''<remarks>Bottom margin</remarks>
  Public Property BottomMargin As Double? = Nothing

  '''<summary>Printer - Margins</summary>
  '''<remarks>Left margin</remarks>
  Public Property LeftMargin As Double? = Nothing

  '''<summary>Printer - Margins</summary>
  '''<remarks>Right margin</remarks>
  Public Property RightMargin As Double? = Nothing

  '''<summary>Printer - Margins - Center</summary>
  '''<remarks>Horizontally</remarks>
  Public Property CenterHorizontally As Boolean? = Nothing

  '''<summary>Printer - Margins - Center</summary>
  '''<remarks>Vertically</remarks>
  Public Property CenterVertically As Boolean? = Nothing

  '''<summary>Printer - Header</summary>
  '''<remarks>Center</remarks>
  Public Property CenterHeader As String = Nothing

  '''<summary>Printer - Header</summary>
  '''<remarks>Left</remarks>
  Public Property LeftHeader As String = Nothing

  '''<summary>Printer - Header</summary>
  '''<remarks>Right</remarks>
  Public Property RightHeader As String = Nothing

  '''<summary>Printer - Footer</summary>
  '''<remarks>Center</remarks>
  Public Property CenterFooter As String = Nothing

  '''<summary>Printer - Footer</summary>
  '''<remarks>Left</remarks>
  Public Property LeftFooter As String = Nothing

  '''<summary>Printer - Footer</summary>
  '''<remarks>Right</remarks>
  Public Property RightFooter As String = Nothing

  '''<summary>Printer - Spacing, percent</summary>
  Public Property Spacing As Int32? = Nothing

  '''<summary>Styles - String of fonts</summary>
  Public Property FontsStr As String = Nothing

  '''<summary>Styles - Flag whether fonts saved</summary>
  Public Property FontsDefined As Boolean? = Nothing

  '''<summary>Report - Detailed rows? </summary>
  Public Property ReportDetailedRows As Boolean?

  '''<summary>Report - Database of estimate? </summary>
  Public Property ReportDatabaseOfEstimate As Boolean? = Nothing

  ''' <summary>  1. Report - Overhead costs per minute? </summary>
  Public Property ReportOverheadCostsMinute As Boolean? = Nothing

  ''' <summary>  2. Report - Prices on detailed rows? </summary>
  Public Property ReportPricesOnDetailedRows As Boolean? = Nothing

  ''' <summary>  3. Report - Details of options? </summary>
  Public Property ReportDetailsOfOptions As Boolean? = Nothing

  '''<summary>  4. Report - Groups contents? </summary>
  Public Property ReportGroupsContents As Boolean? = Nothing

  ''' <summary>  5. Report - Expand all sets? </summary>
  Public Property ReportExpandAllSets As Boolean? = Nothing

  ''' <summary>  6. Report - Contracting factors? </summary>
  Public Property ReportContractingFactors As Boolean? = Nothing

  ''' <summary>  7. Report - Total excluding VAT? </summary>
  Public Property ReportTotalExcludingVAT As Boolean? = Nothing

  ''' <summary>  8. Report - Total including VAT? </summary>
  Public Property ReportTotalIncludingVAT As Boolean? = Nothing

  ''' <summary>  9. Report - Core estimate? </summary>
  Public Property ReportCoreEstimate As Boolean? = Nothing

  ''' <summary> 10. Report - Bottom area of WBS? </summary>
  Public Property ReportBottomAreaOfWBS As Boolean? = Nothing

  ''' <summary> 11. Report - Optional area? </summary>
  Public Property ReportOptionalArea As Boolean? = Nothing

  ''' <summary> 12. Report - Currencies on totals? </summary>
  Public Property ReportCurrenciesOnTotals As Boolean? = Nothing

  ''' <summary> 13. Report - Prices per unit? </summary>
  Public Property ReportPricesPerUnit As Boolean? = Nothing

  ''' <summary> 14. Report - References in Column Item? </summary>
  Public Property ReportReferencesInColumnItem As Boolean? = Nothing

  ''' <summary> 15. Report - Take all rows regardless their quantities? </summary>
  Public Property TakeAllRowsRegardlessTheirQuantities As Boolean? = Nothing

  ''' <summary> 16. Report - Non-significant zeros in references? </summary>
  Public Property ReportNonSignificantZerosInReferences As Boolean? = Nothing

  ''' <summary> 17. Report - Grid lines? </summary>
  Public Property ReportGridLines As Boolean? = Nothing

  ''' <summary> 18. Report - Color Makers? </summary>
  Public Property ReportColorMakers As Boolean? = Nothing

  ''' <summary> 19. Report - Color Groups? </summary>
  Public Property ReportColorGroups As Boolean? = Nothing

  ''' <summary> 20. Report - Color Base? </summary>
  Public Property ReportColorBase As Boolean? = Nothing

  ''' <summary> 21. Report - Show All Rows -&gt; TakeAllRows=True? </summary>
  Public Property ReportShowAllRows As Boolean? = Nothing

  ''' <summary> 22. Report Show First Row -&gt; TakeAllRows=False? </summary>
  Public Property ReportShowFirstRow As Boolean? = Nothing

  ''' <summary> 23. Report Show Totals -&gt; GroupsContents=False? </summary>
  Public Property ReportShowTotals As Boolean? = Nothing

  ''' <summary> 24. Report - Global Total Rows? </summary>
  Public Property ReportGlobalTotalRows As Boolean?

  ''' <summary> 25. Report - No Header in Export ? </summary>
  Public Property ReportNoHeadersInExport As Boolean?

  '26
  Public Property ReportHideGroupDetailPrices As Boolean? = Nothing

  '27
  Public Property ReportPageBreakBeforeOptions As Boolean? = Nothing

  '28
  Public Property ReportShowTotalsInBranch As Boolean? = Nothing

  '29
  Public Property ReportSortAndGroupRows As Boolean? = Nothing

  '30 ReportCoCWithDatabase
  Public Property ReportCoCWithDatabase As Boolean? = Nothing

  '31 ReportCoCWithTable
  Public Property ReportCoCWithTable As Boolean? = Nothing

  '32
  Public Property ReportTreeStructureBound As Int32? = Nothing

  '33
  Public Property TreeStructureBoundFromDbase As Int32? = Nothing

  '34 ReportSubTotalsTitleColor
  Public Property ReportSubTotalsTitleColor As Boolean? = Nothing

  '35 ReportDescriptionsOnSubTotals
  Public Property ReportDescriptionsOnSubTotals As Boolean? = Nothing

  '36 ReportItemsOnSubTotals
  Public Property ReportItemsOnSubTotals As Boolean? = Nothing

  '37 ReportIgnoreBOQStructure
  Public Property ReportIgnoreBOQStructure As Boolean? = Nothing

  '38 ReportAccurateSellingPrices
  Public Property ReportAccurateSellingPrices As Boolean? = Nothing

  '39 ReportHideTotals
  Public Property ReportHideTotals As Int32? = Nothing

  '40 ReportType
  Public Property ReportType As Int32? = Nothing

  '41 ReportLanguage
  Public Property ReportLanguage As String = Nothing

  '42 ReportPassWord
  Public Property ReportPassWord As String = Nothing

  '43 ReportLocked
  Public Property ReportLocked As Boolean? = Nothing

  '44 ReportFreezeRow
  Public Property ReportFreezeRow As Int32? = Nothing

  '45 ReportFreezeColumn
  Public Property ReportFreezeColumn As Int32? = Nothing

  '46
  Public Property ReportLevel As Int32? = Nothing

  Public Property ReportVersion As Int32? = Nothing


  '##########################################
  '# For nomenclature reports only 
  '# 12 Nov 2013
  '##########################################

  '47 NomenclaturesFilter1
  Public Property NomenclaturesFilter1 As NomenclatureFilterType? = Nothing

  '48 NomenclaturesGroupBy
  Public Property NomenclaturesGroupBy As String = Nothing

  '49 NomenclaturesSortBy
  Public Property NomenclaturesSortBy As String = Nothing

  '50 NomenclaturesIncludeHat
  Public Property NomenclaturesIncludeHat As Boolean? = Nothing

  '51 NomenclaturesColor
  Public Property NomenclaturesColor As NomenclatureColorMarking? = Nothing

  '52 NomenclaturesFontSize
  Public Property NomenclaturesFontSize As Int32? = Nothing

  '53 NomenclaturesFontName
  Public Property NomenclaturesFontName As String = Nothing

  '54 NomenclaturesTask
  Public Property NomenclaturesTask As String = Nothing

  '55 NomenclaturesText
  Public Property NomenclaturesText As String = Nothing

  '56 NomenclaturesTaskColor
  Public Property NomenclaturesTaskColor As Int32? = Nothing

  '57 NomenclaturesMode
  Public Property NomenclaturesMode As NomenclatureMode? = Nothing

  '58 NomenclaturesViewType
  Public Property NomenclaturesViewType As Int32? = Nothing

  ''' <summary>59 Export Nomenclatures</summary>
  ''' <remarks>Allow Languages</remarks>
  Public Property ReportAllowLanguages As Boolean? = Nothing

  ''' <summary>60 Export Nomenclatures</summary>
  ''' <remarks>Allow Show/Hide</remarks>
  Public Property ReportAllowShowHide As Boolean? = Nothing

  ''' <summary>61 Export Nomenclatures</summary>
  ''' <remarks>Allow Miscellaneous</remarks>
  Public Property ReportAllowMiscellaneous As Boolean? = Nothing

  ''' <summary>62 Export Nomenclatures</summary>
  ''' <remarks>Allow Formulas</remarks>
  Public Property ReportAllowExportFormulas As Boolean? = Nothing

  ''' <summary>63 Export Nomenclatures</summary>
  ''' <remarks>Allow AllColumns</remarks>
  Public Property ReportAllowExportAllColumns As Boolean? = Nothing

  ''' <summary>64 Export</summary>
  ''' <remarks>Culture</remarks>
  Public Property ReportCulture As CultureInfo = Nothing


  ''' <summary>
  ''' Builds a name-to-value table of the options that are set. Properties that are Nothing are
  ''' left out, so an empty object gives an empty table.
  ''' </summary>
  Public Function ToDictionary() As Dictionary(Of String, Object)
    Dim result As New Dictionary(Of String, Object)()
    ' Reads every public instance property, so any property added to this class is exported
    ' without further code. Names are unique, so Add never meets a duplicate key.
    Dim pros As PropertyInfo() = Me.GetType.GetProperties(BindingFlags.Instance Or BindingFlags.[Public])

    For Each f As PropertyInfo In pros
      ' A Nullable without a value boxes to Nothing and is skipped. A Nullable with a value
      ' boxes as its underlying type, for example True rather than Boolean?, which SetValue
      ' accepts again on load.
      Dim v As Object = f.GetValue(Me, Nothing)
      ' An empty string is not Nothing and is kept in the table. Only Nothing counts as unset.
      If v IsNot Nothing Then result.Add(f.Name, v)
    Next
    Return result

  End Function

  ''' <summary>
  ''' Sets the properties named in the table. Properties not named keep their current values, so
  ''' nothing is reset to Nothing. A table from ToDictionary loads back to the same set options.
  ''' </summary>
  Public Sub LoadFromDictionary(props As IDictionary(Of String, Object))

    For Each pair In props

      ' The lookup is case-sensitive. Keys that match no public instance property are ignored
      ' without error.
      Dim p = Me.GetType.GetProperty(pair.Key, BindingFlags.Instance Or BindingFlags.[Public])
      If p IsNot Nothing Then
        ' The value is passed on as it stands, with no conversion. It must already be of the
        ' property's type: a Boolean for a Boolean? or a PaperSize for PaperSize. A string such
        ' as "True" for a Boolean? makes SetValue throw.
        Dim newValue As Object = pair.Value

        ' An empty paper size means A4. It is replaced before SetValue, because an empty string
        ' cannot be assigned to PaperSize?. This mapping applies to PaperSize only. Empty
        ' strings for the string options are stored as they are.
        If p.Name = "PaperSize" AndAlso String.IsNullOrEmpty(Convert.ToString(newValue)) Then
          newValue = SpreadsheetGear.PaperSize.A4
        End If

        p.SetValue(Me, newValue, Nothing)
      End If
    Next

  End Sub

#End Region

End Class
