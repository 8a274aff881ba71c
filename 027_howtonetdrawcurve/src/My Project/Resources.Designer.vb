' Strongly typed access to the part's string resources (My Project\Resources.resx).
Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The string resources of the part, read from the embedded howto_net_draw_curve.Resources.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("howto_net_draw_curve.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ALLATEND() As String
            Get
                Return ResourceManager.GetString("ALLATEND", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ALLATSTART() As String
            Get
                Return ResourceManager.GetString("ALLATSTART", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BATHTUB() As String
            Get
                Return ResourceManager.GetString("BATHTUB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadCurve() As String
            Get
                Return ResourceManager.GetString("CannotReadCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRecordCurve() As String
            Get
                Return ResourceManager.GetString("CannotRecordCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurveAboutTobeRemoved() As String
            Get
                Return ResourceManager.GetString("CurveAboutTobeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurveDefWasChanged() As String
            Get
                Return ResourceManager.GetString("CurveDefWasChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurveExistsReplace() As String
            Get
                Return ResourceManager.GetString("CurveExistsReplace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Day() As String
            Get
                Return ResourceManager.GetString("Day", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Decade() As String
            Get
                Return ResourceManager.GetString("Decade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DontSaveChanges() As String
            Get
                Return ResourceManager.GetString("DontSaveChanges", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditCurve() As String
            Get
                Return ResourceManager.GetString("EditCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditMonthlyPercent() As String
            Get
                Return ResourceManager.GetString("EditMonthlyPercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditPoints() As String
            Get
                Return ResourceManager.GetString("EditPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditRelativePercent() As String
            Get
                Return ResourceManager.GetString("EditRelativePercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINAFTAQUATER() As String
            Get
                Return ResourceManager.GetString("LINAFTAQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINAFTHALF() As String
            Get
                Return ResourceManager.GetString("LINAFTHALF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINAFTTHIRD() As String
            Get
                Return ResourceManager.GetString("LINAFTTHIRD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINAFTTHREEQUATER() As String
            Get
                Return ResourceManager.GetString("LINAFTTHREEQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINAFTTWOTHIRDS() As String
            Get
                Return ResourceManager.GetString("LINAFTTWOTHIRDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINBEFAQUATER() As String
            Get
                Return ResourceManager.GetString("LINBEFAQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINBEFHALF() As String
            Get
                Return ResourceManager.GetString("LINBEFHALF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINBEFTHIRD() As String
            Get
                Return ResourceManager.GetString("LINBEFTHIRD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINBEFTHREEQUATER() As String
            Get
                Return ResourceManager.GetString("LINBEFTHREEQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINBEFTWOTHIRDS() As String
            Get
                Return ResourceManager.GetString("LINBEFTWOTHIRDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINDECAFTAQUATER() As String
            Get
                Return ResourceManager.GetString("LINDECAFTAQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINDECAFTTHIRD() As String
            Get
                Return ResourceManager.GetString("LINDECAFTTHIRD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINDECAFTTHREEQUATER() As String
            Get
                Return ResourceManager.GetString("LINDECAFTTHREEQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINDECAFTTWOTHIRDS() As String
            Get
                Return ResourceManager.GetString("LINDECAFTTWOTHIRDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINDECHALF() As String
            Get
                Return ResourceManager.GetString("LINDECHALF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINDECREASING() As String
            Get
                Return ResourceManager.GetString("LINDECREASING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LINEAR() As String
            Get
                Return ResourceManager.GetString("LINEAR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LININCAFTAQUATER() As String
            Get
                Return ResourceManager.GetString("LININCAFTAQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LININCAFTTHIRD() As String
            Get
                Return ResourceManager.GetString("LININCAFTTHIRD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LININCAFTTHREEQUATER() As String
            Get
                Return ResourceManager.GetString("LININCAFTTHREEQUATER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LININCAFTTWOTHIRDS() As String
            Get
                Return ResourceManager.GetString("LININCAFTTWOTHIRDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LININCHALF() As String
            Get
                Return ResourceManager.GetString("LININCHALF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LININCREASING() As String
            Get
                Return ResourceManager.GetString("LININCREASING", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MnemonicAndNameRequired() As String
            Get
                Return ResourceManager.GetString("MnemonicAndNameRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Month() As String
            Get
                Return ResourceManager.GetString("Month", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustRange0100() As String
            Get
                Return ResourceManager.GetString("MustRange0100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoSelection() As String
            Get
                Return ResourceManager.GetString("NoSelection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PARABOLIC() As String
            Get
                Return ResourceManager.GetString("PARABOLIC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSelectCurveToRead() As String
            Get
                Return ResourceManager.GetString("PleaseSelectCurveToRead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSelectCurveToSave() As String
            Get
                Return ResourceManager.GetString("PleaseSelectCurveToSave", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSelectFile() As String
            Get
                Return ResourceManager.GetString("PleaseSelectFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Point0NotDefined() As String
            Get
                Return ResourceManager.GetString("Point0NotDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Point100NotDefined() As String
            Get
                Return ResourceManager.GetString("Point100NotDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QDVCurvesFilter() As String
            Get
                Return ResourceManager.GetString("QDVCurvesFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QUADRATIC() As String
            Get
                Return ResourceManager.GetString("QUADRATIC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Quadrimester() As String
            Get
                Return ResourceManager.GetString("Quadrimester", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Quarter() As String
            Get
                Return ResourceManager.GetString("Quarter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveCurve() As String
            Get
                Return ResourceManager.GetString("RemoveCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceExistingDef() As String
            Get
                Return ResourceManager.GetString("ReplaceExistingDef", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectFileForCurve() As String
            Get
                Return ResourceManager.GetString("SelectFileForCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Semester() As String
            Get
                Return ResourceManager.GetString("Semester", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StartAfterPeriod() As String
            Get
                Return ResourceManager.GetString("StartAfterPeriod", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Startimmediately() As String
            Get
                Return ResourceManager.GetString("Startimmediately", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SumIsNot100() As String
            Get
                Return ResourceManager.GetString("SumIsNot100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SumOfPercentIsNull() As String
            Get
                Return ResourceManager.GetString("SumOfPercentIsNull", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheCurveHasBeenRecorded() As String
            Get
                Return ResourceManager.GetString("TheCurveHasBeenRecorded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooManyPoints() As String
            Get
                Return ResourceManager.GetString("TooManyPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooManyPoints50allowed() As String
            Get
                Return ResourceManager.GetString("TooManyPoints50allowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeGraphicCurve() As String
            Get
                Return ResourceManager.GetString("TypeGraphicCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeMonthlyPercentCurve() As String
            Get
                Return ResourceManager.GetString("TypeMonthlyPercentCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypePeaksCurve() As String
            Get
                Return ResourceManager.GetString("TypePeaksCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypePointsCurve() As String
            Get
                Return ResourceManager.GetString("TypePointsCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeRelativePercentCurve() As String
            Get
                Return ResourceManager.GetString("TypeRelativePercentCurve", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Week() As String
            Get
                Return ResourceManager.GetString("Week", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WishToAdjustValues() As String
            Get
                Return ResourceManager.GetString("WishToAdjustValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongValueAt0() As String
            Get
                Return ResourceManager.GetString("WrongValueAt0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Year() As String
            Get
                Return ResourceManager.GetString("Year", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
