''' <summary>
''' Holds the recent-document keys and the pinned document and place keys, and rebuilds two pin-list
''' controls from them. The document control is filled from the keys directly, and the places
''' control from the folders of those keys. Keys have the form path or path;type. AddRecentDocument
''' reorders the recent list and marks both controls stale, so the next PopulateRecentLists rebuilds
''' them. Pin toggles in either control set a flag, and SaveRecentPinLists then copies the pinned
''' items' keys back into the stored lists. All three lists must be assigned through the properties
''' before adding or populating.
''' </summary>
Public Class RecentDocuments
    Private _recentDocumentsList As List(Of String)
    Private _recentDocumentsPinList As List(Of String)
    Private _recentPlacesPinList As List(Of String)
    Private _recentDocumentsListInitialized As Boolean
    Private _recentDocumentsPinListChanged As Boolean
    Private _recentPlacesPinListChanged As Boolean
    Private WithEvents _pinListRecentDocuments As PinList
    Private WithEvents _pinListRecentPlaces As PinList
    ''' <summary>
    ''' Upper bound on the items in each control, with pinned entries taking their places first.
    ''' </summary>
    Friend Const C_RECDOC_MAX_NO_OF_ITEMS As Integer = 25

    Public Delegate Function getRecentDocumentImageDelegate(filePath As String, type As String) As Image
    Dim getRecentDocumentImage As getRecentDocumentImageDelegate


    Public Sub New(ByVal pinListRecentDocuments As PinList, pinListRecentPlaces As PinList, _
                   ByVal getRecentDocumentImageDelegate As getRecentDocumentImageDelegate)
        _pinListRecentDocuments = pinListRecentDocuments
        _pinListRecentPlaces = pinListRecentPlaces
        Me.getRecentDocumentImage = getRecentDocumentImageDelegate
    End Sub


    ''' <summary>
    ''' Moves the key to the front, or inserts it there if new. Example: adding a to [b, a] gives
    ''' [a, b], while adding b to [b, a] changes nothing and leaves the controls as they are.
    ''' </summary>
    Public Sub AddRecentDocument(ByVal filePath As String, Optional type As String = Nothing)
        Dim changed As Boolean
        Dim key As String = filePath & If(type Is Nothing, "", ";" & type)
        If _recentDocumentsList.Contains(key) Then
            If _recentDocumentsList(0) <> key Then
                _recentDocumentsList.Remove(key)
                changed = True
            End If
        Else
            changed = True
        End If
        If changed Then
            _recentDocumentsList.Insert(0, key)
            ' Forces the next PopulateRecentLists to rebuild both controls.
            _recentDocumentsListInitialized = False
        End If
    End Sub

    ''' <summary>
    ''' The flags are cleared whether or not a save happened, so a later call saves only after a new
    ''' pin change.
    ''' </summary>
    Public Sub SaveRecentPinLists()
        If _recentDocumentsPinListChanged Then
            SaveRecentPinList(_recentDocumentsPinList, _pinListRecentDocuments, "RecentDocumentsPinned")
        End If
        _recentDocumentsPinListChanged = False
        If _recentPlacesPinListChanged Then
            SaveRecentPinList(_recentPlacesPinList, _pinListRecentPlaces, "RecentPlacesPinned")
        End If
        _recentPlacesPinListChanged = False
    End Sub

    Public Property RecentDocumentsList() As List(Of String)
        Get
            Return _recentDocumentsList
        End Get
        Set(ByVal value As List(Of String))
            _recentDocumentsList = value
        End Set
    End Property

    Public Property RecentDocumentsPinList() As List(Of String)
        Get
            Return _recentDocumentsPinList
        End Get
        Set(ByVal value As List(Of String))
            _recentDocumentsPinList = value
        End Set
    End Property

    Public Property RecentPlacesPinList() As List(Of String)
        Get
            Return _recentPlacesPinList
        End Get
        Set(ByVal value As List(Of String))
            _recentPlacesPinList = value
        End Set
    End Property

    ''' <summary>
    ''' Skips the work when nothing changed since the last build or when no recent list has been
    ''' assigned yet.
    ''' </summary>
    Public Sub PopulateRecentLists()
        If Not _recentDocumentsListInitialized Then
            If _recentDocumentsList IsNot Nothing Then
                PopulateRecentDocumentsList()
                PopulateRecentPlacesList()
                _recentDocumentsListInitialized = True
            End If
        End If
    End Sub

    Public Sub PopulateRecentDocumentsList()
        _pinListRecentDocuments.BeginInit()
        _pinListRecentDocuments.Items.Clear()
        ' Pinned keys go in before unpinned ones, so with 25 pins no unpinned document appears.
        For Each recDoc As String In _recentDocumentsPinList
            If _pinListRecentDocuments.Items.Count >= C_RECDOC_MAX_NO_OF_ITEMS Then
                Exit For
            End If
            addRecentDocumentToPinList(recDoc, True)
        Next
        For Each recDoc As String In _recentDocumentsList
            If _pinListRecentDocuments.Items.Count >= C_RECDOC_MAX_NO_OF_ITEMS Then
                Exit For
            End If
            addRecentDocumentToPinList(recDoc, False)
        Next
        _pinListRecentDocuments.EndInit()
    End Sub

    ''' <summary>
    ''' Example: C:\Data\a.xlsx;csv gives the name a.xlsx, the folder C:\Data and the type csv for
    ''' the image callback; without a suffix the type is an empty string. A key already shown, such
    ''' as a pinned one that is also in the recent list, is skipped.
    ''' </summary>
    Private Sub addRecentDocumentToPinList(recDocKey As String, isPinned As Boolean)
        Dim arr() = recDocKey.Split(";"c)
        Dim filePath As String = arr(0)
        Dim type As String = If(arr.Length > 1, arr(1), "")
        If Not recentDocumentExists(recDocKey) Then
            _pinListRecentDocuments.Items.Add(New PinItem(System.IO.Path.GetFileName(filePath), System.IO.Path.GetDirectoryName(filePath), getRecentDocumentImage(filePath, type), isPinned, recDocKey))
        End If
    End Sub

    Private Sub PopulateRecentPlacesList()
        _pinListRecentPlaces.BeginInit()
        Try
            _pinListRecentPlaces.Items.Clear()
            For Each recDoc As String In _recentPlacesPinList
                If _pinListRecentPlaces.Items.Count >= C_RECDOC_MAX_NO_OF_ITEMS Then
                    Exit For
                End If
                addRecentPlaceToPinList(recDoc, True)
            Next
            For Each recDoc As String In _recentDocumentsList
                If _pinListRecentPlaces.Items.Count >= C_RECDOC_MAX_NO_OF_ITEMS Then
                    Exit For
                End If
                addRecentPlaceToPinList(recDoc, False)
            Next
        Finally
            _pinListRecentPlaces.EndInit()
        End Try
    End Sub

    ''' <summary>
    ''' Folds a document key into a folder key ending in one backslash: C:\Data\a.xlsx becomes
    ''' C:\Data\, named Data. A pinned place key C:\Data\ maps back to the same key, so recent
    ''' documents never duplicate a pinned folder.
    ''' </summary>
    Private Sub addRecentPlaceToPinList(recDocKey As String, isPinned As Boolean)
        Dim arr() = recDocKey.Split(";"c)
        Dim filePath As String = arr(0)
        Dim type As String = If(arr.Length > 1, arr(1), "")
        If String.IsNullOrEmpty(filePath) Then
            Return
        End If
        ' GetDirectoryName returns Nothing for a root such as C:\, so the root itself becomes the
        ' place.
        Dim directoryPath As String = If(System.IO.Path.GetDirectoryName(filePath), filePath)
        Dim placeKey As String = directoryPath.TrimEnd("\"c) & "\"
        If Not recentPlaceExists(placeKey) Then
            Dim folderName As String = System.IO.Path.GetFileName(directoryPath)
            ' A root has no folder name, so its full path is shown instead.
            If String.IsNullOrEmpty(folderName) Then
                folderName = directoryPath
            End If
            Dim pinitem As New PinItem(folderName, directoryPath, My.Resources.folder_open_32x32, isPinned, placeKey)
            _pinListRecentPlaces.Items.Add(pinitem)
        End If
    End Sub

    ''' <summary>
    ''' Compares the key with each item's ButtonTooltipText, and falls through to the default False
    ''' when no item matches.
    ''' </summary>
    Private Function recentDocumentExists(recDocKey As String) As Boolean
        For Each pinitem As PinItem In _pinListRecentDocuments.Items
            If pinitem.ButtonTooltipText = recDocKey Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Performs the same check for place keys in the places control.
    ''' </summary>
    Private Function recentPlaceExists(filePath As String) As Boolean
        For Each pinitem As PinItem In _pinListRecentPlaces.Items
            If pinitem.ButtonTooltipText = filePath Then
                Return True
            End If
        Next
    End Function

#Region " Event handlers"

    ''' <summary>
    ''' Only marks the list as changed; the stored pin list is updated later by SaveRecentPinLists.
    ''' </summary>
    Private Sub PinListRecentDocuments_PinChanged(sender As Object, e As PinItemEventArgs) Handles _pinListRecentDocuments.PinChanged
        _recentDocumentsPinListChanged = True
    End Sub

    Private Sub PinListRecentPlaces_PinChanged(sender As Object, e As PinItemEventArgs) Handles _pinListRecentPlaces.PinChanged
        _recentPlacesPinListChanged = True
    End Sub

    ''' <summary>
    ''' Rebuilds the stored list in control order from pinned items only, so unpinned entries drop
    ''' out.
    ''' </summary>
    Private Sub SaveRecentPinList(ByRef recentPinList As List(Of String), pinListRecent As PinList, recentListName As String)
        recentPinList.Clear()
        For Each pinitem As PinItem In pinListRecent.Items
            If pinitem.Pinned Then
                recentPinList.Add(pinitem.ButtonTooltipText)
            End If
        Next
    End Sub

#End Region ' Event handlers

End Class
