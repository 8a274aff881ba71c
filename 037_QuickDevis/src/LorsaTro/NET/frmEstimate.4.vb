Namespace LorsaTro.NET
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

End Class
End Namespace
