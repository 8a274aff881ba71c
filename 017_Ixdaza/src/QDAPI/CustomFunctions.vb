Imports SpreadsheetGear
Imports SpreadsheetGear.CustomFunctions

Namespace QDAPI

    Public Class MultiLang
    End Class

    Public Class GetVariableFromVersion
    End Class

    Public Class GetVariableFromProgress
    End Class

    Public Class SpreadCashOnRow
    End Class

    Public Class GetVersionID
    End Class

    Public Class GetDataFromMinute
    End Class

    Public Class GetDataFromWBS
    End Class

    Public Class GetDataFromWBSExtended
    End Class

    Public Class GetDataFromOverhead
    End Class

    Public Class ConsolidateCashFlow
    End Class

End Namespace
