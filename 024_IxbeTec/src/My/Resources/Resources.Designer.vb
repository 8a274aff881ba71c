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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("IxbeTec.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property Avg() As String
            Get
                Return ResourceManager.GetString("Avg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotShowTheList() As String
            Get
                Return ResourceManager.GetString("CannotShowTheList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantExpandGrid() As String
            Get
                Return ResourceManager.GetString("CantExpandGrid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantExport() As String
            Get
                Return ResourceManager.GetString("CantExport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantGetDataFromEstimates() As String
            Get
                Return ResourceManager.GetString("CantGetDataFromEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantLoadPivotGrid() As String
            Get
                Return ResourceManager.GetString("CantLoadPivotGrid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantLoadTemplate() As String
            Get
                Return ResourceManager.GetString("CantLoadTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantSaveTemplate() As String
            Get
                Return ResourceManager.GetString("CantSaveTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfigurePivotReport() As String
            Get
                Return ResourceManager.GetString("ConfigurePivotReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConvertJulianDates() As String
            Get
                Return ResourceManager.GetString("ConvertJulianDates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Count() As String
            Get
                Return ResourceManager.GetString("Count", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorClearingFilters() As String
            Get
                Return ResourceManager.GetString("ErrorClearingFilters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringPrinting() As String
            Get
                Return ResourceManager.GetString("ErrorDuringPrinting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorLoadingDataGrid() As String
            Get
                Return ResourceManager.GetString("ErrorLoadingDataGrid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorOverheadIncluding() As String
            Get
                Return ResourceManager.GetString("ErrorOverheadIncluding", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateFile() As String
            Get
                Return ResourceManager.GetString("EstimateFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateSettings_Dlg_Filter1() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter1", resourceCulture)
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

        Friend ReadOnly Property LoadingDataFrom() As String
            Get
                Return ResourceManager.GetString("LoadingDataFrom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadPivotTemplate() As String
            Get
                Return ResourceManager.GetString("LoadPivotTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MasterEstimateDoesNotExist() As String
            Get
                Return ResourceManager.GetString("MasterEstimateDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Max() As String
            Get
                Return ResourceManager.GetString("Max", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Min() As String
            Get
                Return ResourceManager.GetString("Min", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotCompatible() As String
            Get
                Return ResourceManager.GetString("NotCompatible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OutOfMemory() As String
            Get
                Return ResourceManager.GetString("OutOfMemory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PivotTemplates() As String
            Get
                Return ResourceManager.GetString("PivotTemplates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SavePivotTemplate() As String
            Get
                Return ResourceManager.GetString("SavePivotTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectEstimates() As String
            Get
                Return ResourceManager.GetString("SelectEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectMasterEstimate() As String
            Get
                Return ResourceManager.GetString("SelectMasterEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetBackToDefault() As String
            Get
                Return ResourceManager.GetString("SetBackToDefault", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SynchronizedWithEstimate() As String
            Get
                Return ResourceManager.GetString("SynchronizedWithEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SynchronizedWithMaster() As String
            Get
                Return ResourceManager.GetString("SynchronizedWithMaster", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SynchronizeWithEstimate() As String
            Get
                Return ResourceManager.GetString("SynchronizeWithEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Avg() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Avg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Count() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Count", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Designation() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Designation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Max() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Max", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Min() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Min", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Mnemonic() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Mnemonic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Select() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateHeader_Sum() As String
            Get
                Return ResourceManager.GetString("TemplateHeader_Sum", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
