#Region "Ixdaza Interface for the macros context"

#End Region
