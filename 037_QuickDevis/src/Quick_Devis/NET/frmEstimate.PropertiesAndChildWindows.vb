Imports QDV_GUI
Imports QDVUserAPI


Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider

    Friend ReadOnly Property Sharing As QDAPI.Sharing.IEstimateSharing
        Get
            ' The sharing object is built on first use and the same instance is returned
            ' afterwards.
            If _Sharing Is Nothing Then
                _Sharing = New NET.Sharing.EstimateSharing(Me)
            End If
            Return _Sharing
        End Get
    End Property

    Friend ReadOnly Property MacroOwner As QDVUserAPI.IMacroOwner
        Get
            ' The macro owner is fetched once and then cached.
            If _MacroOwner Is Nothing Then _MacroOwner = QDVUserAPI.MacroOwnerExtensionMethods.GetMacroOwner(EstimateInUserAPIFormat)
            Return _MacroOwner
        End Get
    End Property

    ''' <summary>Indicates that all branches are expanded. this indicates that the user is
    ''' performing a search, multiplying, reformating, overwriting, adjusting etc.
    ''' on the estimate. We do not want to overwrite the bookmarklist with temporary changes,
    ''' nor do we want the W column and Y column to flash</summary>
    '''<remarks> Expand is an one-off operation; is not therefore a fair indicator of the state of the estimate, We should not use it to configure the bottom of the user form </remarks>
    Public ReadOnly Property ShowAlwaysExpanded As Boolean
        Get
            ShowAlwaysExpanded = False
            ' DoNotShowExpanded overrides every panel, so the property stays False even while a
            ' list or search form is open.
            If DoNotShowExpanded = True Then Exit Property
            Dim BookMarkListIsVisible As Boolean
            If frmBookmarks IsNot Nothing AndAlso frmBookmarks.Visible Then BookMarkListIsVisible = True
            Dim MissingListIsvisible As Boolean
            If frmMissingList IsNot Nothing AndAlso frmMissingList.Visible Then MissingListIsvisible = True
            Dim AnomalyListIsVisible As Boolean
            If frmAnomalies IsNot Nothing AndAlso frmAnomalies.Visible Then AnomalyListIsVisible = True
            ' A search form that was never created counts as not visible, because
            ' MinutesSearch?.Visible yields Nothing and If falls back to False.
            Dim SearchFormVisible As Boolean = If(MinutesSearch?.Visible, False)
            ' Any one visible panel is enough to keep the estimate fully expanded.
            ShowAlwaysExpanded = BookMarkListIsVisible OrElse MissingListIsvisible OrElse AnomalyListIsVisible OrElse SearchFormVisible
        End Get
    End Property

    Friend Sub SetNomenclaturesColor(SelectedColor As Integer)
        ' The integer is stored as a ColorIdx, and GetNomenclaturesColor returns it as the same
        ' integer.
        NomenclaturesColor = CType(SelectedColor, QDAPI.ColorIdx)
    End Sub

    Private Sub AssignFormToEditUnderExcel(formToBeEdited As Object) Implements QDAPI.IMacrosFrmEstimate.AssignFormToEditUnderExcel
        If Not IsNothing(formToBeEdited) Then
            ' A non-Nothing argument must be a frmHeadingWorkbook, or CType throws
            ' InvalidCastException. Nothing clears the form that macros edit.
            frmEditWorkbookForWBSVariables = CType(formToBeEdited, MelneRia.frmHeadingWorkbook)
        Else
            frmEditWorkbookForWBSVariables = Nothing
        End If
    End Sub

    Friend Function GetNomenclaturesColor() As Integer
        Return CInt(NomenclaturesColor)
    End Function

    Public Function GetMyAPI() As QDAPI.Common
        Return MyAPI
    End Function

    Public Property EditEnabled As Boolean
        Get
            Return _EditEnabled
        End Get
        Set(value As Boolean)
            ' The field is set before MatchingEstimate and AdaptFormulaBar run, so the formula bar
            ' is adapted to the new value.
            _EditEnabled = value
            MatchingEstimate.EditEnabled = value
            AdaptFormulaBar()
        End Set
    End Property

#Region "Setting up the Bottom of the form"
    Friend WithEvents clBottom As MelneRia.clConfigureBottom
#End Region

#Region ":::Form Level Variables: FROM THE DIFFERENT FORMS"

    Friend WithEvents frmAnomalies As frmDisplayAnomalies
    Friend WithEvents frmBookmarks As frmBookMarklist
    Friend WithEvents frmMissingList As frmMissinglist
    Friend WithEvents frmAllVersions As frmShowAllVersions
    Friend WithEvents frmAllVersionsWBS As frmShowAllVersionsWBS

#End Region

#Region ":::Begin Search Engine"

#Region "SEARCH IN MINUTE, MINUTES and all MINUTES - Does not discriminate between table, text, numeric or formula"
    Friend WithEvents MinutesSearch As frmSearch
#End Region

#Region "Search in Workbooks - Searches into the Minute, DBWBS, Articles, Tables/Lists"
    Friend WithEvents GeneralSearch As MelneRia.frmSearch
#End Region

#End Region

#Region "::: Work Methods"

#Region "Code that handles the string (the formula) that appears in the bill notations' text box"
    Friend WithEvents FormulaEditor As frmBoQFormulaEditor
#End Region

#End Region

    Friend WithEvents Glossary As frmGlossary

End Class
End Namespace
