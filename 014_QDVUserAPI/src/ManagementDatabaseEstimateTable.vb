''' <summary>
''' Keeps the estimate table's in-memory state in step with the underlying database's estimate list
''' (LstEstimates) and a cache of ManagementDatabaseEstimate wrappers built on first use. An
''' estimate is identified by its Guid plus a version number, stored internally as Layer, and
''' version 0 is the basic estimate. Creating, versioning and deleting change both lists together.
''' Deletions of estimates that are already stored are queued in deletedEstimates. Save first runs
''' the queued deletions against the database and then saves every dirty wrapper.
''' </summary>
Friend Class ManagementDatabaseEstimateTable
    Inherits ManagementDatabaseTable
    Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable

    Public Sub New(database As ManagementDatabase, workbookInfo As Database_Management_API.WorkbookInfo)
        MyBase.New(database, workbookInfo)
    End Sub

    ''' <summary>
    ''' Removes every version of the given Guid from both lists and writes nothing to the database.
    ''' An unknown Guid leaves the loop empty. On any error the versions already removed stay
    ''' removed, and the error is rethrown as an IxdazaApiException.
    ''' </summary>
    Public Sub DeleteEstimate(estimateGuid As String) Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable.DeleteEstimate
        Try
            '// Sort estimate versions by VERSION DESC.
            '// This ensures, that the basic version (version = 0) is not deleted
            '// before the other versions are deleted.
            Dim lstSortedVersions = From est In GetEstimateVersions(estimateGuid)
                                    Order By est.Version Descending
            ' Order By collects all matching versions before it yields the first one, so removing
            ' items from _Estimates inside the loop does not disturb the enumeration.
            For Each estVersion In lstSortedVersions
                Dim internalEstimate = GetInternalEstimate(estimateGuid, estVersion.Version)
                UnderlyingDb.LstEstimates.Remove(internalEstimate)
                _Estimates.Remove(estVersion)
                ' // Mark estimate for deletion if it's not a new estimate.
                If Not internalEstimate.IsNew Then
                    deletedEstimates.Add(internalEstimate)
                End If
            Next
        Catch ex As Exception
            Throw New Ixdaza.UserApi.IxdazaApiException("Couldn't delete the estimate.", ApiErrorCode.CannotDeleteEstimateInManagementDb, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletions run before inserts and updates, and both complete before Save returns.
    ''' </summary>
    Public Overrides Sub Save()
        ' Declared outside the Try so the Catch can name the estimate whose deletion failed.
        Dim internalDeletedEstimateToDelete As Database_Management_API.Estimate2 = Nothing
        Try
            '// Delete estimates that have to be deleted from DB.
            Dim currentDeletedEstimates = deletedEstimates.ToList ' Copy list.
            ' The loop runs over a copy because deletedEstimates shrinks inside it, and removing
            ' items from a List while enumerating it raises an InvalidOperationException.
            For Each internalDeletedEstimateToDelete In currentDeletedEstimates
                UnderlyingDb.Delete(internalDeletedEstimateToDelete, True)
                ' An entry leaves the queue only after its Delete succeeds, so a failure keeps it
                ' and the entries after it queued for the next Save.
                deletedEstimates.Remove(internalDeletedEstimateToDelete)
            Next
        Catch ex As Exception
            Dim estimateNumber = ""
            ' Before the first Delete, or when the failing estimate has no Guid, the message
            ' carries no estimate number.
            If internalDeletedEstimateToDelete IsNot Nothing AndAlso internalDeletedEstimateToDelete.Guid IsNot Nothing Then
                estimateNumber = internalDeletedEstimateToDelete.Guid
            End If
            Throw New Ixdaza.UserApi.IxdazaApiException($"Couldn't delete the estimate {estimateNumber}.", ApiErrorCode.CannotDeleteEstimateInManagementDb, ex)
        End Try

        '// Insert new and update existing estimates.
        Dim dirtyEstimates = From est In Estimates
                             Where CType(est, Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseTableRow).IsDirty
        For Each estimate In dirtyEstimates
            Dim internalEstimate = GetInternalEstimate(estimate.Guid, estimate.Version)
            ' The match uses the wrapper's Guid and Version against the internal Guid and Layer.
            If internalEstimate IsNot Nothing AndAlso internalEstimate.IsNew Then
                '// The estimate is not saved to DB yet.
                '// It has to be removed from internal estimate list,
                '// because it will be added to that list again the first time it is saved.
                UnderlyingDb.LstEstimates.Remove(internalEstimate)
            End If
            estimate.Save()
        Next
    End Sub

    ''' <summary>
    ''' Filled by DeleteEstimate and drained by Save; only estimates that are already stored are
    ''' added.
    ''' </summary>
    Private ReadOnly deletedEstimates As New List(Of Database_Management_API.Estimate2)

    ''' <summary>
    ''' Stays Nothing until Estimates is first read, which wraps each internal estimate that exists
    ''' at that moment. After that, CreateNewEstimate, PushNewVersion and DeleteEstimate update it
    ''' directly, and it is never rebuilt.
    ''' </summary>
    Private _Estimates As IList(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate) = Nothing
    Public ReadOnly Property Estimates As IEnumerable(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate) Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable.Estimates
        Get
            If _Estimates Is Nothing Then
                _Estimates = New List(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate)
                For Each intEstimate In UnderlyingDb.LstEstimates
                    ' Existing entries are wrapped with False, while the creating methods below
                    ' pass True.
                    Dim estimate = New ManagementDatabaseEstimate(Me, intEstimate, False)
                    _Estimates.Add(estimate)
                Next
            End If
            Return _Estimates
        End Get
    End Property

    ''' <summary>
    ''' An estimate with versions 0, 1 and 2 yields its Guid once, because of Distinct.
    ''' </summary>
    Public Function GetAllEstimateGuids() As IEnumerable(Of String) Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable.GetAllEstimateGuids
        Try
            Return (From est In Estimates
                   Select est.Guid).Distinct
        Catch ex As Exception
            Dim emptyEnumerable As New List(Of String)
            Return emptyEnumerable
        End Try
    End Function

    ''' <summary>
    ''' Returns a lazy filter over the cached list, so a later enumeration also sees wrappers added
    ''' after the call.
    ''' </summary>
    Public Function GetEstimateVersions(estimateGuid As String) As IEnumerable(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate) Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable.GetEstimateVersions
        Try
            Return From est In Estimates
                   Where est.Guid = estimateGuid
        Catch ex As Exception
            Dim emptyEnumerable As New List(Of Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate)
            Return emptyEnumerable
        End Try
    End Function

    Public Function PushNewVersion(estimateGuid As String) As Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable.PushNewVersion
        ' Versioning needs timeTrackingEnabled in the database settings.
        EnsureVersioningIsEnabled()

        ' The basic version 0 is both the source of the copy and the entry that gets renumbered
        ' below.
        Dim internalBasicEstimate = GetInternalEstimate(estimateGuid, 0)
        If internalBasicEstimate Is Nothing Then
            Throw New Ixdaza.UserApi.IxdazaApiException($"Couldn't create the new version. The estimate {estimateGuid} doesn't exist.", ApiErrorCode.CannotInsertEstimateInManagementDb)
        End If
        ' Reading the wrapper here also builds _Estimates before the Add calls below.
        Dim basicEstimate = GetEstimate(estimateGuid, 0)

        Try
            '// Insert new version.
            Dim internalNewVersionEstimate = New Database_Management_API.Estimate2(Database.Path)
            internalNewVersionEstimate.Copy(internalBasicEstimate)
            ' The rows of the basic estimate are added one by one to the new estimate's
            ' DatabaseRows.
            For Each row In internalBasicEstimate.DatabaseRows
                internalNewVersionEstimate.DatabaseRows.Add(row)
            Next
            ' Free fields are copied in column order. Each copy is bound to the new estimate by
            ' setting ParentGUID to its Layer as text and Guid to its Guid.
            For Each freeField In (From f In internalBasicEstimate.LstFreeFields
                                   Order By f.Column.Position)
                Dim insertFreeField = New Database_Management_API.FreeField(Database.Path)
                insertFreeField.data = freeField.data
                insertFreeField.rowIDInNames = freeField.rowIDInNames
                insertFreeField.belongsToID = freeField.belongsToID
                insertFreeField.formulaValue = freeField.formulaValue
                insertFreeField.ParentGUID = internalNewVersionEstimate.Layer.ToString()
                insertFreeField.Guid = internalNewVersionEstimate.Guid
                internalNewVersionEstimate.LstFreeFields.Add(insertFreeField)
            Next
            UnderlyingDb.LstEstimates.Add(internalNewVersionEstimate)
            Dim newVersionEstimate As Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate = Nothing
            newVersionEstimate = New ManagementDatabaseEstimate(Me, internalNewVersionEstimate, True)
            _Estimates.Add(newVersionEstimate)

            '// Update basic estimate with a new version number.
            Dim maxVersion = 0
            Try
                ' The new version's wrapper is already in _Estimates, so its version takes part in
                ' the maximum. Max on an empty sequence throws, and the empty Catch then leaves
                ' maxVersion at 0.
                maxVersion = (From est In GetEstimateVersions(estimateGuid)
                              Select est.Version).Max()
            Catch ex As Exception
            End Try
            ' With versions 0, 1 and 2, Max is 2 and the basic estimate's Layer becomes 3. With
            ' only version 0, or when Max failed, Layer becomes 1.
            If maxVersion = 0 Then
                maxVersion = 1
            Else
                maxVersion += 1
            End If
            internalBasicEstimate.Layer = maxVersion
            ' The free fields' ParentGUID follows the renumbered Layer as text, the same rule
            ' applied to the copies above.
            For Each freeField In internalBasicEstimate.LstFreeFields
                freeField.ParentGUID = internalBasicEstimate.Layer.ToString()
            Next
            ' The old wrapper is replaced by one created over the renumbered internal estimate,
            ' passing True as for new entries.
            _Estimates.Remove(basicEstimate)
            basicEstimate = New ManagementDatabaseEstimate(Me, internalBasicEstimate, True)
            _Estimates.Add(basicEstimate)
            ' Each entry in the new estimate's LstOldEstimateLayers gets that estimate's
            ' LayerCount.
            For Each item In internalNewVersionEstimate.LstOldEstimateLayers
                item.LayerCount = internalNewVersionEstimate.LayerCount
            Next

            Return newVersionEstimate
        Catch ex As Exception
            Throw New Ixdaza.UserApi.IxdazaApiException("Couldn't insert the new estimate.", ApiErrorCode.CannotInsertEstimateInManagementDb, ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates a basic estimate, version 0, with a fresh Guid and adds it only to the in-memory
    ''' lists. Save later removes it from LstEstimates before calling the wrapper's Save, because it
    ''' is new.
    ''' </summary>
    Public Function CreateNewEstimate() As Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable.CreateNewEstimate
        Try
            ' Load the existing estimates before the new one is added.
            Dim existingEstimates = Estimates
            Dim internalEstimate = New Database_Management_API.Estimate2(Database.Path)
            internalEstimate.Guid = Guid.NewGuid.ToString ' // Get Guid directly, so that the user has access to the estimate with the given guid.
            internalEstimate.Layer = 0
            UnderlyingDb.LstEstimates.Add(internalEstimate)
            Dim estimate As Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate = Nothing
            estimate = New ManagementDatabaseEstimate(Me, internalEstimate, True)
            _Estimates.Add(estimate)
            Return estimate
        Catch ex As Exception
            Throw New Ixdaza.UserApi.IxdazaApiException("Couldn't insert the new estimate.", ApiErrorCode.CannotInsertEstimateInManagementDb, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no wrapper matches or when the lookup throws.
    ''' </summary>
    Public Function GetEstimate(estimateGuid As String, version As Integer) As Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate Implements Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimateTable.GetEstimate
        Dim retEst As Ixdaza.UserApi.ManagementDatabase.IManagementDatabaseEstimate = Nothing

        Try
            retEst = (From est In Estimates
                      Where est.Guid = estimateGuid AndAlso est.Version = version).FirstOrDefault
        Catch ex As Exception
        End Try

        Return retEst
    End Function


    ''' <summary>
    ''' Searches the internal list directly, matching Guid and Layer, and returns Nothing when
    ''' nothing matches or on any error.
    ''' </summary>
    Private Function GetInternalEstimate(estimateGuid As String, version As Integer) As Database_Management_API.Estimate2
        Dim retEst As Database_Management_API.Estimate2 = Nothing

        Try
            retEst = (From est In UnderlyingDb.LstEstimates
                      Where est.Guid = estimateGuid And est.Layer = version
                      Select est).FirstOrDefault
        Catch ex As Exception
        End Try

        Return retEst
    End Function

    Private Sub EnsureVersioningIsEnabled()
        If Not UnderlyingDb.Setting.timeTrackingEnabled Then
            Throw New Ixdaza.UserApi.IxdazaApiException(My.Resources.Resources.Manage_TimeTracking, ApiErrorCode.EstimateVersioningNotEnabledInManagementDb)
        End If
    End Sub

End Class
