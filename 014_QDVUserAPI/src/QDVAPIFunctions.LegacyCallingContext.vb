' Keeps the legacy nested CallingContext type, a thin subclass of QDVUserAPI.CallingContext that
' passes the manager straight to its base constructor.
Option Explicit On
Imports System.ComponentModel
Imports Ixdaza.UserApi
Imports LorsaTro.Data

Partial Public Class QDVAPIFunctions

    <Obsolete("Use Qdv.UserApi.ICallingContext instead.")>
    Public class CallingContext : inherits QDVUserAPI.CallingContext
        <EditorBrowsable(EditorBrowsableState.Never)>
        public Sub New(byval qdvManager As Ixdaza.UserApi.IxdazaManager)
            MyBase.New(qdvManager)
        End Sub
    End Class
End Class
