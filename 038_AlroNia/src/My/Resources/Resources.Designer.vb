Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("AlroNia.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property CalculationMismatch() As String
            Get
                Return ResourceManager.GetString("CalculationMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAdaptColumns() As String
            Get
                Return ResourceManager.GetString("CannotAdaptColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotConnect() As String
            Get
                Return ResourceManager.GetString("CannotConnect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotConnectProMoDbase() As String
            Get
                Return ResourceManager.GetString("CannotConnectProMoDbase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotConnectQDVManagementDbase() As String
            Get
                Return ResourceManager.GetString("CannotConnectQDVManagementDbase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CashIsDamaged() As String
            Get
                Return ResourceManager.GetString("CashIsDamaged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildsCannotBeCreated() As String
            Get
                Return ResourceManager.GetString("ChildsCannotBeCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionToProjectNotPossible() As String
            Get
                Return ResourceManager.GetString("ConnectionToProjectNotPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CostsNotMatching() As String
            Get
                Return ResourceManager.GetString("CostsNotMatching", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CyclicReferencesDetectedInSets() As String
            Get
                Return ResourceManager.GetString("CyclicReferencesDetectedInSets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteFieldsInMinutes() As String
            Get
                Return ResourceManager.GetString("DeleteFieldsInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToPrevent() As String
            Get
                Return ResourceManager.GetString("DoYouWantToPrevent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToPreventProMo() As String
            Get
                Return ResourceManager.GetString("DoYouWantToPreventProMo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToRemoveReference() As String
            Get
                Return ResourceManager.GetString("DoYouWantToRemoveReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_ReferencesDouble() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_ReferencesDouble", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_ReferencesMissing() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_ReferencesMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_ReferencesMissing2() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_ReferencesMissing2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateContainsInfoToProMoProject() As String
            Get
                Return ResourceManager.GetString("EstimateContainsInfoToProMoProject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateContainsSetsWithNotAllowedDepth() As String
            Get
                Return ResourceManager.GetString("EstimateContainsSetsWithNotAllowedDepth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateInTempDir() As String
            Get
                Return ResourceManager.GetString("EstimateInTempDir", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateNotLinkedToProject() As String
            Get
                Return ResourceManager.GetString("EstimateNotLinkedToProject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateNotRegisteredAndNoConnection() As String
            Get
                Return ResourceManager.GetString("EstimateNotRegisteredAndNoConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_InternalArticleName() As String
            Get
                Return ResourceManager.GetString("Field_InternalArticleName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldInWBSAndFieldManager() As String
            Get
                Return ResourceManager.GetString("FieldInWBSAndFieldManager", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FirstTimeChildIsOpened() As String
            Get
                Return ResourceManager.GetString("FirstTimeChildIsOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_All() As String
            Get
                Return ResourceManager.GetString("General_All", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Error() As String
            Get
                Return ResourceManager.GetString("General_Error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Information() As String
            Get
                Return ResourceManager.GetString("General_Information", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_No() As String
            Get
                Return ResourceManager.GetString("General_No", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Question() As String
            Get
                Return ResourceManager.GetString("General_Question", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Warning() As String
            Get
                Return ResourceManager.GetString("General_Warning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Yes() As String
            Get
                Return ResourceManager.GetString("General_Yes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupDoesNotExist() As String
            Get
                Return ResourceManager.GetString("GroupDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidReference() As String
            Get
                Return ResourceManager.GetString("InvalidReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidSlaveListValues() As String
            Get
                Return ResourceManager.GetString("InvalidSlaveListValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MakeSureNoArrays() As String
            Get
                Return ResourceManager.GetString("MakeSureNoArrays", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_MSG_AddnMonthsaLatestExp() As String
            Get
                Return ResourceManager.GetString("Overhead_MSG_AddnMonthsaLatestExp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_MSG_AddOneMonthsaLatestExp() As String
            Get
                Return ResourceManager.GetString("Overhead_MSG_AddOneMonthsaLatestExp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_MSG_AddZeroMonthsaLatestExp() As String
            Get
                Return ResourceManager.GetString("Overhead_MSG_AddZeroMonthsaLatestExp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_Error_Loading_Calculated_CumulatedQuantity() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_Error_Loading_Calculated_CumulatedQuantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_Error_Loading_Calculated_Quantity() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_Error_Loading_Calculated_Quantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_Error_Loading_Fixed_Price_ProTransaction() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_Error_Loading_Fixed_Price_ProTransaction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_ErrorNonNumeric() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ErrorNonNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_InvalidNumberFormat() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_InvalidNumberFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_MissingKinds() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_MissingKinds", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_Price_Per_Unit_Differs_From_Calculated_Price_Per_Unit() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_Price_Per_Unit_Differs_From_Calculated_Price_Per_Unit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_SpecificationFieldContainsInvalidCharacters() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_SpecificationFieldContainsInvalidCharacters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_WBSIsEmpty() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_WBSIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_MSS_IncludeOptionalArea() As String
            Get
                Return ResourceManager.GetString("Overhead_MSS_IncludeOptionalArea", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverheadHasErrors() As String
            Get
                Return ResourceManager.GetString("OverheadHasErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProjectAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ProjectAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProjectNoLongerExists() As String
            Get
                Return ResourceManager.GetString("ProjectNoLongerExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferenceToReadonlyVariable() As String
            Get
                Return ResourceManager.GetString("ReferenceToReadonlyVariable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SellingPricesNotMatching() As String
            Get
                Return ResourceManager.GetString("SellingPricesNotMatching", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetOfFieldsNotFunding() As String
            Get
                Return ResourceManager.GetString("SetOfFieldsNotFunding", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShiftInDaysIsWrong() As String
            Get
                Return ResourceManager.GetString("ShiftInDaysIsWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShiftInDaysMustBeInRange() As String
            Get
                Return ResourceManager.GetString("ShiftInDaysMustBeInRange", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SynchronisationSuccessfull() As String
            Get
                Return ResourceManager.GetString("SynchronisationSuccessfull", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TaskInGanttCalculationErrored() As String
            Get
                Return ResourceManager.GetString("TaskInGanttCalculationErrored", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TimesForSheet() As String
            Get
                Return ResourceManager.GetString("TimesForSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TimesFromTimeFrame() As String
            Get
                Return ResourceManager.GetString("TimesFromTimeFrame", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TmesQuantitiesOrCosts() As String
            Get
                Return ResourceManager.GetString("TmesQuantitiesOrCosts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooManyColumns() As String
            Get
                Return ResourceManager.GetString("TooManyColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalCostInWBSNotANumber() As String
            Get
                Return ResourceManager.GetString("TotalCostInWBSNotANumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalSellingPriceInWBSNotANumber() As String
            Get
                Return ResourceManager.GetString("TotalSellingPriceInWBSNotANumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToDisplayAllColumns() As String
            Get
                Return ResourceManager.GetString("UnableToDisplayAllColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UserDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UserDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WritingBooleanToPMFailed() As String
            Get
                Return ResourceManager.GetString("WritingBooleanToPMFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouCanPreventConnection() As String
            Get
                Return ResourceManager.GetString("YouCanPreventConnection", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
