' Converts favorite database entries between QDAPI database info and "pathNo - name" strings, and
' stores lists of those strings as one pipe-separated string. GetFavoriteDatabaseString writes the
' form that GetDatabaseInfo parses, while GetFavoriteDatabasesListString and
' GetFavoriteDatabasesList join and split the stored list. GetMixedPreferentialList merges user
' favorites with a fast-open list.
Imports System.Windows.Forms

Public Class FavoritesUtility

    Public Shared Function GetDatabaseInfo(myAPI As QDAPI.Common, favoriteDatabase As String) As QDAPI.QDVDatabaseInfo
        Dim dbInfo As QDAPI.QDVDatabaseInfo = Nothing
        Dim sepIndex As Integer = favoriteDatabase.IndexOf("-")
        If sepIndex > -1 Then
            ' Cuts just before the space that precedes the dash, so it expects the " - " layout:
            ' "3 - Sales" gives sepIndex 2, pathNo 3 and filename "Sales".
            Dim pathNo As Integer = CInt(favoriteDatabase.Substring(0, sepIndex - 1))
            Dim filename As String = favoriteDatabase.Substring(sepIndex + 1).Trim
            dbInfo = myAPI.GetDatabaseInfo(pathNo, filename)
        End If
        Return dbInfo
    End Function

    Public Shared Function GetFavoriteDatabaseString(dbInfo As QDAPI.QDVDatabaseInfo) As String
        Return String.Format("{0} - {1}", dbInfo.PathNo, dbInfo.Name)
    End Function

    Public Shared Function GetFavoriteDatabasesListString(favorites As List(Of String)) As String
        Dim stringList As String = ""
        For Each favorite In favorites
            stringList &= favorite & "|"
        Next
        ' An empty list gives an empty string, and ["1 - A","2 - B"] gives "1 - A|2 - B".
        Return stringList.TrimEnd("|"c)
    End Function

    Public Shared Function GetFavoriteDatabasesList(favoritesListString As String) As List(Of String)
        Dim favoritesGList As List(Of String) = favoritesListString.Split("|"c).ToList
        ' Splitting an empty string yields one empty element, which is dropped so that an empty
        ' stored string becomes an empty list.
        If favoritesGList(0) = "" Then favoritesGList.RemoveAt(0)
        Return favoritesGList
    End Function


    Public Shared Function GetMixedPreferentialList(FastOpenDbases As List(Of String),
                                                    UserFavoriteDatabases As List(Of String)) As List(Of String)

        Dim mixedFavoriteDbList As New List(Of String)
        Dim n As Integer = 0
        For Each favoriteDb In UserFavoriteDatabases
            If favoriteDb IsNot Nothing Then
                If favoriteDb <> "" AndAlso (IsNothing(FastOpenDbases) OrElse Not FastOpenDbases.Contains(favoriteDb)) Then
                    mixedFavoriteDbList.Add(favoriteDb)
                ElseIf Not IsNothing(FastOpenDbases) Then
                    Dim grpCount As Integer = FastOpenDbases.Count
                    If grpCount > 0 AndAlso n < grpCount Then
                        Dim top3 As List(Of String) = FastOpenDbases.GetRange(n, 1)
                        If top3 IsNot Nothing AndAlso Not mixedFavoriteDbList.Contains(top3(0)) Then
                            mixedFavoriteDbList.Add(top3(0))
                            n += 1
                        End If
                    End If
                End If
            End If
        Next
        Return mixedFavoriteDbList
    End Function

End Class
