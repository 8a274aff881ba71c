' Keeps one WorkbookInfo per workbook view, and Childs gathers, from every info with the given
' BelongsToID, the rows whose GUIDParent matches.
Imports NLog
Imports MelneRia

Public Class WorkbookInfos
    Inherits Dictionary(Of MyWorkbookView, WorkbookInfo)

    Private Shared logger As Logger = LogManager.GetCurrentClassLogger
    Overloads Sub Add(key As MyWorkbookView, info As WorkbookInfo)
        Try
            ' Set before MyBase.Add, so the link holds even when a duplicate key makes Add throw.
            info.List = Me
            MyBase.Add(key, info)
        Catch ex As Exception
            MyError(ex, False)
        End Try

    End Sub
    Function Childs(belongsToID As Integer, ParentGUID As String) As List(Of IDatabaseRow)
        Try
            Return (From i In Values Where i.BelongsToID = belongsToID From row In i.LstDRows(False) Where row.GUIDParent = ParentGUID Select row).ToList
        Catch ex As Exception
            MyError(ex, False)

        End Try
        ' Reached only after an error; no match gives an empty list instead.
        Return Nothing
    End Function


End Class
