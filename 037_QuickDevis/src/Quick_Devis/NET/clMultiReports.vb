' Keeps a multi-part report: an ordered set of report parts, each holding a report object under a
' generated GUID string and a 1-based Position that gives display order. Parts are added, removed,
' reordered and renamed here, and each such change sends the sorted part names to the form's
' ribbon through AdaptComboInRibbon. SynchronizeCommonSettings copies page-layout and protection
' settings from one reference part to all parts, with a busy flag blocking re-entry. The whole set
' is saved to and rebuilt from a binary profile file: each part's workbook is stored as a byte
' blob, and on load the report type read from each blob picks the report class. Works with an
' estimate form, or with an estimate alone, in which case the form steps are skipped.
Namespace Quick_Devis.NET
Partial Public Class clMultiReports
    ''' <summary>
    ''' PartInfo is a value type, so a copy read from Reports must be written back with Reports(key)
    ''' = part after Name or Position changes, as every editing method here does.
    ''' </summary>
    Public Structure PartInfo
        Dim Guid As String
        Dim Name As String
        Dim Position As Integer
        Dim Report As clReports
    End Structure
    ''' <summary>
    ''' Tells SynchronizeCommonSettings what to do with a part after copying settings: nothing,
    ''' refill its data, or repaginate it.
    ''' </summary>
    Friend Enum ActionWhenChanged
        None
        Refill
        Repaginate
    End Enum


    ''' <summary>
    ''' Keyed by part Guid, the same string stored in PartInfo.Guid and the report's Guid. Positions
    ''' are kept as 1..Count without gaps, because GetSortedParts uses them as unique keys and
    ''' SaveMultiReportProfile uses them as array indexes.
    ''' </summary>
    Friend Reports As New Dictionary(Of String, PartInfo)
    Dim estimate As QDAPI.Estimate

    Friend MultiReportSettings As New clMultiReportSettings
    ''' <summary>
    ''' Set for the duration of SynchronizeCommonSettings so that calls arriving while settings are
    ''' being copied return at once.
    ''' </summary>
    Dim SynchroBusy As Boolean = False


    ''' <summary>
    ''' With a form, the estimate comes from the form, and all form-dependent methods do their work.
    ''' </summary>
    Sub New(frmestimate As frmEstimate)
        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate
    End Sub
    ''' <summary>
    ''' Without a form, AddPart, RemovePart, AdaptComboInRibbon and SelectPart return at once, and
    ''' loading uses the estimate-only report constructors.
    ''' </summary>
    Sub New(estimate As QDAPI.Estimate)
        Me.estimate = estimate
    End Sub
    ''' <summary>
    ''' True as soon as any part is busy; an empty set gives False.
    ''' </summary>
    ReadOnly Property ProcessingBusy As Boolean
        Get
            For Each item In Reports.Values
                If item.Report.ProcessingBusy Then Return True
            Next
            Return False
        End Get
    End Property
    ReadOnly Property NrParts As Integer
        Get
            Return Reports.Count
        End Get
    End Property
    ''' <summary>
    ''' Appends a report as a new last part unless the same instance (compared with Is) is already
    ''' in the set; overhead and pivot reports are never added. Example: with 2 parts the new one
    ''' gets name "Part 3" and Position 3.
    ''' </summary>
    Sub EnsureCurrentReport(clreport As clReportsBase)
        If TypeOf clreport Is clReportsOverhead OrElse TypeOf clreport Is clReportsPivot Then Return
        'Possibly current is not yet added'
        For Each item In Reports.Values
            If item.Report Is clreport Then Return
        Next

        Dim newpart As New PartInfo
        newpart.Guid = System.Guid.NewGuid.ToString
        newpart.Name = "Part " + (Reports.Count + 1).ToString
        newpart.Position = Reports.Count + 1
        newpart.Report = clreport
        newpart.Report.Guid = newpart.Guid
        newpart.Report.ParentMultiReport = Me
        Reports.Add(newpart.Guid, newpart)

    End Sub
    ''' <summary>
    ''' The first part adopts the form's current report. Later parts get a new WBS report after the
    ''' current one saves its profile. The report is added to Reports before settings are
    ''' synchronized, so it receives the copied settings before Initialize runs. The new part then
    ''' becomes the active report.
    ''' </summary>
    Sub AddPart()
        If frmestimate Is Nothing Then Return

        Dim newpart As New PartInfo
        newpart.Guid = System.Guid.NewGuid.ToString
        newpart.Name = "Part " + (Reports.Count + 1).ToString
        newpart.Position = Reports.Count + 1
        If Reports.Count = 0 Then
            newpart.Report = frmestimate.clReports
            newpart.Report.Guid = newpart.Guid
            newpart.Report.ParentMultiReport = Me
            Reports.Add(newpart.Guid, newpart)
        Else
            frmestimate.clReports.SaveProfile("")
            newpart.Report = New clReportsWBS(frmestimate, clReportSettings.ReportTypes.WBS, "")
            newpart.Report.Guid = newpart.Guid
            newpart.Report.ParentMultiReport = Me
            Reports.Add(newpart.Guid, newpart)

            ' An empty Guid makes the part at position 1 the reference; None copies values without
            ' refilling or repaginating anything.
            SynchronizeCommonSettings("", ActionWhenChanged.None)
            newpart.Report.Initialize()
        End If
        frmestimate.SetReportAsActiveReport(newpart.Report)
        AdaptComboInRibbon()
    End Sub
    ''' <summary>
    ''' Ignores unknown Guids and refuses to remove the last remaining part. After disposal, every
    ''' part above the removed position moves down by one so positions stay gapless. Example:
    ''' positions 1,2,3, remove 2: the part at 3 becomes 2, and if the removed part was active, that
    ''' part becomes active.
    ''' </summary>
    Sub RemovePart(Guid As String)
        If frmestimate Is Nothing Then Return
        If Reports.Count < 2 Then Return
        If Reports.ContainsKey(Guid) Then
            Dim part As PartInfo = Reports(Guid)
            Dim clreport As clReportsBase = part.Report
            Dim RemovedPosition As Integer = part.Position
            If clreport IsNot Nothing Then
                ' Only the form's active report is unsubscribed from command events before its
                ' view is closed.
                Dim IsCurrentReport As Boolean = (frmestimate.clReports Is clreport)

                If IsCurrentReport Then clreport.UnSubscribeCommandEvents()
                clreport.CloseView(False)
                clreport.dispose()
                Reports.Remove(Guid)

                'Fix positions'
                Dim MovedToTop As Boolean = False
                Dim Highest As Integer = 0
                Dim highestguid As String = ""
                ' Keys are copied with ToArray because entries are reassigned inside the loop. The
                ' loop reuses the Guid parameter as its variable, so the original key is no longer
                ' available after this point.
                For Each Guid In Reports.Keys.ToArray
                    part = Reports(Guid)
                    If part.Position > RemovedPosition Then
                        If IsCurrentReport AndAlso part.Position = RemovedPosition + 1 Then
                            'This part is getting focus'
                            frmestimate.SetReportAsActiveReport(part.Report)
                            MovedToTop = True
                        End If
                        part.Position -= 1
                        Reports(Guid) = part
                    End If
                    ' Tracks the highest position after shifting, used below as a fallback focus
                    ' target.
                    If part.Position > Highest Then
                        Highest = part.Position
                        highestguid = part.Guid
                    End If
                Next
                ' The removed part was active and last in order, so nothing moved into its place;
                ' the new last part gets focus instead.
                If Not MovedToTop And IsCurrentReport Then
                    If highestguid <> "" Then frmestimate.SetReportAsActiveReport(Reports(highestguid).Report)
                End If
            End If
            AdaptComboInRibbon()
        End If
    End Sub
    ''' <summary>
    ''' Swaps Position with the part one step higher; if the part is already last, nothing matches
    ''' and positions stay. Example: A at 2, B at 3 gives A at 3, B at 2. Exit For right after the
    ''' writes keeps the key enumeration from continuing over the changed dictionary.
    ''' </summary>
    Sub MoveDown(Guid As String)
        If Reports.ContainsKey(Guid) Then
            Dim part As PartInfo = Reports(Guid)
            For Each key In Reports.Keys
                If key <> Guid Then
                    ' Held as Object, so the late-bound change below affects a boxed copy that
                    ' only persists through the write-back into Reports.
                    Dim otherpart As Object = Reports(key)
                    If otherpart.Position = part.Position + 1 Then
                        part.Position += 1
                        Reports(Guid) = part

                        otherpart.position -= 1
                        Reports(key) = otherpart
                        Exit For
                    End If
                End If
            Next
            AdaptComboInRibbon()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of MoveDown: swaps with the part one position lower, and leaves the first part
    ''' unchanged.
    ''' </summary>
    Sub MoveUp(Guid As String)
        If Reports.ContainsKey(Guid) Then
            Dim part As PartInfo = Reports(Guid)
            For Each key In Reports.Keys
                If key <> Guid Then
                    Dim otherpart As Object = Reports(key)
                    If otherpart.Position = part.Position - 1 Then
                        part.Position -= 1
                        Reports(Guid) = part

                        otherpart.position += 1
                        Reports(key) = otherpart
                        Exit For
                    End If
                End If
            Next
            AdaptComboInRibbon()
        End If
    End Sub
    ''' <summary>
    ''' A known Guid keeps its Guid and Position but points to the new report. An overhead or pivot
    ''' report empties the whole set, closing and disposing every other part's report, because such
    ''' reports stand alone. An empty or unknown Guid goes to EnsureCurrentReport, which appends the
    ''' report.
    ''' </summary>
    Sub ChangeReport(Guid As String, clreport As clReportsBase)
        If Guid <> "" AndAlso Reports.ContainsKey(Guid) Then
            If TypeOf clreport Is clReportsOverhead OrElse TypeOf clreport Is clReportsPivot Then
                'Can not be in multireport'
                For Each item In Reports.Values
                    Dim oldreport As clReportsBase = item.Report
                    ' The incoming report is skipped so it is not disposed while it replaces the
                    ' set.
                    If oldreport Is Nothing OrElse oldreport Is clreport Then Continue For
                    If Not frmestimate Is Nothing AndAlso frmestimate.clReports Is oldreport Then oldreport.UnSubscribeCommandEvents()
                    oldreport.CloseView(True)
                    oldreport.dispose()
                Next
                Reports.Clear()
                Return
            End If
            Dim part As PartInfo = Reports(Guid)
            part.Report = clreport
            Reports(Guid) = part
            clreport.Guid = Guid
        Else
            EnsureCurrentReport(clreport)
        End If
    End Sub
    ''' <summary>
    ''' Position is the key, so Values come out in display order; a duplicate position makes Add
    ''' throw.
    ''' </summary>
    Function GetSortedParts() As SortedList(Of Integer, PartInfo)
        Dim list As New SortedList(Of Integer, PartInfo)
        For Each part In Reports.Values
            list.Add(part.Position, part)
        Next
        Return list
    End Function
    ''' <summary>
    ''' The array has NrParts slots and each part goes to slot Position-1, so positions must run
    ''' 1..NrParts. Each blob is the workbook at index 2 of the part's workbook set, saved to
    ''' memory. The current CommonSettings are written along with the parts.
    ''' </summary>
    Sub SaveMultiReportProfile(filename As String)
        MultiReportSettings.Reports = New clMultiReportSettings.ReportInfo(NrParts - 1) {}
        For Each part In Reports.Values
            Dim info As New clMultiReportSettings.ReportInfo
            info.Position = part.Position
            info.Name = part.Name
            info.ReportBlob = part.Report.wbView.ActiveWorkbookSet.Workbooks(2).SaveToMemory(CType(2, SpreadsheetGear.FileFormat))
            MultiReportSettings.Reports(info.Position - 1) = info
        Next
        MultiReportSettings.Serialize(filename)
    End Sub
    ''' <summary>
    ''' Closes and disposes every part, then also closes a standalone overhead or pivot view, which
    ''' is never in Reports. The form is left with no current report, and the ribbon gets an empty
    ''' part list.
    ''' </summary>
    Sub CloseAllReports()
        For Each report In Reports.Values
            Dim clreport As clReportsBase = report.Report
            Dim IsCurrentReport As Boolean = (Not frmestimate Is Nothing AndAlso frmestimate.clReports Is clreport)
            If IsCurrentReport Then clreport.UnSubscribeCommandEvents()
            clreport.CloseView(True)
            clreport.dispose()
        Next
        Reports.Clear()
        If Not frmestimate Is Nothing Then
            If TypeOf frmestimate.clReports Is clReportsOverhead OrElse
               TypeOf frmestimate.clReports Is clReportsPivot Then
                frmestimate.clReports.CloseView(True)
            End If
        End If
        If frmestimate IsNot Nothing Then frmestimate.clReports = Nothing
        AdaptComboInRibbon()
    End Sub
    ''' <summary>
    ''' Everything is closed first, so a missing or unreadable file returns False with an empty set.
    ''' An empty filename reads the last-used profile in the user path. Entries are read in array
    ''' order, and SaveMultiReportProfile filled the array by position, so saved order is kept.
    ''' </summary>
    Function LoadMultiReportProfile(Optional filename As String = "", Optional ProfileInfo As Dictionary(Of String, Object) = Nothing) As Boolean
        CloseAllReports()
        Dim OriginalFilename = filename
        If filename = "" Then filename = estimate.MyAPI.GetUserPath + "LastUsedMultiReport.pfl"
        MultiReportSettings = clMultiReportSettings.Deserialize(filename)
        If MultiReportSettings Is Nothing Then Return False
        For Each rpt In MultiReportSettings.Reports
            Dim part As New PartInfo
            part.Guid = System.Guid.NewGuid.ToString
            ' Numbered by the parts kept, so a skipped part leaves no gap in the positions.
            part.Position = Reports.Count + 1
            part.Name = rpt.Name
            If frmestimate IsNot Nothing Then
                ' This settings object only serves to read the report type stored in the blob.
                Dim ReportSettings As New clReportSettings(frmestimate, Nothing, clReportSettings.ReportTypes.NotDefined, rpt.ReportBlob, True, "")
                Select Case ReportSettings.ReportType
                    Case clReportSettings.ReportTypes.NotDefined

                    Case clReportSettings.ReportTypes.WBS,
                         clReportSettings.ReportTypes.Minutes,
                         clReportSettings.ReportTypes.CallOffContract
                        part.Report = New clReportsWBS(frmestimate, ReportSettings.ReportType, rpt.ReportBlob)
                    Case clReportSettings.ReportTypes.Nomenclatures
                        part.Report = New clReportsNomen(frmestimate, ReportSettings.ReportType, rpt.ReportBlob)
                End Select
            Else
                Dim reporttype = (New clReportSettings(estimate, Nothing, clReportSettings.ReportTypes.NotDefined, rpt.ReportBlob, ProfileInfo, True, "").ReportType)
                Select Case reporttype
                    Case clReportSettings.ReportTypes.Minutes,
                         clReportSettings.ReportTypes.WBS,
                         clReportSettings.ReportTypes.CallOffContract
                        part.Report = New clReportsWBS(Me, estimate, rpt.ReportBlob, ProfileInfo)
                    Case clReportSettings.ReportTypes.Nomenclatures
                        part.Report = New clReportsNomen(Me, estimate, rpt.ReportBlob, ProfileInfo)
                    Case clReportSettings.ReportTypes.NotDefined

                End Select
            End If
            ' A NotDefined or unhandled type leaves Report empty, so the entry is dropped.
            If part.Report Is Nothing Then Continue For
            part.Report.Guid = part.Guid
            part.Report.ParentMultiReport = Me
            Reports.Add(part.Guid, part)
            'Only 1 report should exist and be active al the same time in frmestimate'
            If part.Position = 1 AndAlso frmestimate IsNot Nothing Then frmestimate.SetReportAsActiveReport(part.Report)
        Next
        ' The stored file name is overwritten only when a file was named explicitly; loading the
        ' last-used profile keeps the name saved inside it.
        If OriginalFilename <> "" Then
            MultiReportSettings.CommonSettings.OriginalFileName = OriginalFilename
        End If
        If frmestimate IsNot Nothing Then
            frmestimate.AdaptCaptionWithProfileFileName(MultiReportSettings.CommonSettings.OriginalFileName)
        End If
        AdaptComboInRibbon()
        Return True
    End Function
    Friend Sub InitializeReports()
        For Each part In Reports.Values
            part.Report.Initialize()
        Next
    End Sub
    ''' <summary>
    ''' A list is built only for two or more parts; with 0 or 1 part an empty list goes to the form
    ''' and the main setting records that no multi-report is in use. SelectedIndex is the active
    ''' part's Position-1, for example 1 when the part at position 2 is active. It stays 0 if the
    ''' active report is not in the set.
    ''' </summary>
    Friend Sub AdaptComboInRibbon()
        If frmestimate Is Nothing Then Return
        Dim partlist As New List(Of String)
        Dim SelectedIndex As Integer = 0
        If Reports.Count > 1 Then
            For Each part In GetSortedParts.Values
                partlist.Add(part.Name)
                If part.Report Is frmestimate.clReports Then SelectedIndex = part.Position - 1
            Next
            estimate.MyAPI.MainSettings.LastReportIsMultiReport = True
        Else
            estimate.MyAPI.MainSettings.LastReportIsMultiReport = False
        End If
        frmestimate.FillReportParts(partlist, SelectedIndex)
    End Sub
    ''' <summary>
    ''' Matches by display name in position order. ChangePartName does not keep names unique, so the
    ''' first matching part wins.
    ''' </summary>
    Friend Sub SelectPart(Name As String)
        If frmestimate Is Nothing Then Return
        For Each part In GetSortedParts.Values
            If part.Name = Name Then
                frmestimate.SetReportAsActiveReport(part.Report)
                part.Report.ReportSettings.LoadDropdowns()
                part.Report.AdaptRibbonDelayed()
                If Not frmestimate.frmMultiSettings Is Nothing Then
                    frmestimate.frmMultiSettings.SelectActiveReport()
                End If
                Return
            End If
        Next
    End Sub
    ''' <summary>
    ''' A standalone overhead or pivot report is refilled on its own; otherwise each part saves its
    ''' profile and is then refilled.
    ''' </summary>
    Friend Sub RefillAll()
        If Not frmestimate Is Nothing AndAlso
            (TypeOf frmestimate.clReports Is clReportsOverhead OrElse TypeOf frmestimate.clReports Is clReportsPivot) Then
            frmestimate.clReports.SaveProfile("")
            frmestimate.clReports.ReFill("", True, False)
        Else


            For Each item In Reports.Values
                item.Report.SaveProfile("")
                item.Report.ReFill("", True, False)
            Next
        End If
    End Sub
    Friend ReadOnly Property InvalidProfile As Boolean
        Get
            For Each item In Reports.Values
                If item.Report.InvalidProfile Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' True only when every part's fill state is Ready; an empty set gives True.
    ''' </summary>
    Friend Function IsReportReady() As Boolean
        For Each item In Reports.Values
            If item.Report.EngineVars.State <> clReports.EFillState.Ready Then Return False
        Next
        Return True
    End Function
    Friend Function EndPageNeeded() As Boolean
        For Each item In Reports.Values
            If item.Report.EndPageNeeded Then Return True
        Next
        Return False
    End Function
    Friend Sub SetPageSetup(NoZoom As Boolean)
        For Each item In Reports.Values
            item.Report.SetPageSetup(NoZoom)
        Next
    End Sub
    ''' <summary>
    ''' The reference for the copy is the first other key in dictionary order, not the given part.
    ''' Its settings go to all parts, including the given one, with no refill or repaginate. Skipped
    ''' while a sync runs or when there is one part.
    ''' </summary>
    Friend Sub SynchronizeThisPartWithOthers(Guid As String)
        If Guid <> "" AndAlso Not SynchroBusy AndAlso Me.NrParts > 1 Then
            For Each key In Reports.Keys
                If key <> Guid Then
                    SynchronizeCommonSettings(key, ActionWhenChanged.None)
                    Return
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' The reference is the part with the given Guid, or the part at position 1 when Guid is empty.
    ''' Each layout group is copied only when its CommonSettings flag is on. A changed layout value
    ''' marks the part for repagination and a changed language marks it for refill. The Finally
    ''' resets the busy flag even if a report throws.
    ''' </summary>
    Friend Sub SynchronizeCommonSettings(Guid As String, action As ActionWhenChanged)
        If Reports.Count = 0 Then Return
        If SynchroBusy Then Return
        SynchroBusy = True
        Try

            Dim rsettings As clReportSettings
            If Guid = "" Then
                ' This indexes the SortedList by key 1, meaning the part at position 1, not the
                ' second entry; it throws if no part holds position 1.
                rsettings = GetSortedParts()(1).Report.ReportSettings
            Else
                rsettings = Reports(Guid).Report.ReportSettings
            End If
            For Each part In Reports.Values
                Dim NeedsResplit As Boolean = False
                Dim NeedsRefill As Boolean = False
                Dim csettings = part.Report.ReportSettings
                ' Protection settings are copied to every part without checking for changes, so
                ' they never trigger a refill or repagination.
                csettings.ReportPassWord = rsettings.ReportPassWord
                csettings.ReportLocked = rsettings.ReportLocked
                csettings.ReportAllowLanguages = rsettings.ReportAllowLanguages
                csettings.ReportAllowShowHide = rsettings.ReportAllowShowHide
                csettings.ReportAllowMiscellaneous = rsettings.ReportAllowMiscellaneous
                csettings.ReportAllowExportAllColumns = rsettings.ReportAllowExportAllColumns
                csettings.ReportAllowExportFormulas = rsettings.ReportAllowExportFormulas

                If csettings.PrinterName <> rsettings.PrinterName Then csettings.PrinterName = rsettings.PrinterName : NeedsResplit = True
                If csettings.PaperSize <> rsettings.PaperSize Then csettings.PaperSize = rsettings.PaperSize : NeedsResplit = True
                If MultiReportSettings.CommonSettings.Orientation Then
                    If csettings.Landscape <> rsettings.Landscape Then csettings.Landscape = rsettings.Landscape : NeedsResplit = True
                End If
                If MultiReportSettings.CommonSettings.Margins Then
                    If csettings.TopMargin <> rsettings.TopMargin Then csettings.TopMargin = rsettings.TopMargin : NeedsResplit = True
                    If csettings.BottomMargin <> rsettings.BottomMargin Then csettings.BottomMargin = rsettings.BottomMargin : NeedsResplit = True
                    If csettings.LeftMargin <> rsettings.LeftMargin Then csettings.LeftMargin = rsettings.LeftMargin : NeedsResplit = True
                    If csettings.RightMargin <> rsettings.RightMargin Then csettings.RightMargin = rsettings.RightMargin : NeedsResplit = True
                End If
                If MultiReportSettings.CommonSettings.HeadersAndFooters Then
                    If csettings.CenterHeader <> rsettings.CenterHeader Then csettings.CenterHeader = rsettings.CenterHeader : NeedsResplit = True
                    If csettings.CenterFooter <> rsettings.CenterFooter Then csettings.CenterFooter = rsettings.CenterFooter : NeedsResplit = True
                    If csettings.LeftHeader <> rsettings.LeftHeader Then csettings.LeftHeader = rsettings.LeftHeader : NeedsResplit = True
                    If csettings.LeftFooter <> rsettings.LeftFooter Then csettings.LeftFooter = rsettings.LeftFooter : NeedsResplit = True
                    If csettings.RightHeader <> rsettings.RightHeader Then csettings.RightHeader = rsettings.RightHeader : NeedsResplit = True
                    If csettings.RightFooter <> rsettings.RightFooter Then csettings.RightFooter = rsettings.RightFooter : NeedsResplit = True
                    If csettings.HeaderMargin <> rsettings.HeaderMargin Then csettings.HeaderMargin = rsettings.HeaderMargin : NeedsResplit = True
                    If csettings.FooterMargin <> rsettings.FooterMargin Then csettings.FooterMargin = rsettings.FooterMargin : NeedsResplit = True
                End If
                If MultiReportSettings.CommonSettings.Centering Then
                    If csettings.CenterHorizontally <> rsettings.CenterHorizontally Then csettings.CenterHorizontally = rsettings.CenterHorizontally : NeedsResplit = True
                    If csettings.CenterVertically <> rsettings.CenterVertically Then csettings.CenterVertically = rsettings.CenterVertically : NeedsResplit = True
                End If
                If MultiReportSettings.CommonSettings.BlackWhite Then
                    If csettings.BlackAndWhite <> rsettings.BlackAndWhite Then csettings.BlackAndWhite = rsettings.BlackAndWhite : NeedsResplit = True
                End If
                If MultiReportSettings.CommonSettings.Language Then
                    If csettings.ReportLanguage <> rsettings.ReportLanguage Then csettings.ReportLanguage = rsettings.ReportLanguage : NeedsRefill = True
                End If
                ' The reference part matches itself, so no flags are set for it, but the Guid test
                ' still forces its action. Example: Repaginate with reference G and a part P whose
                ' Landscape differed: P and G are both repaginated. With an empty Guid, only the
                ' changed parts are acted on.
                Select Case action
                    Case ActionWhenChanged.Refill
                        If NeedsRefill OrElse Guid = part.Guid Then
                            ' The workbook set is fully recalculated before the profile is saved
                            ' and the data refilled.
                            part.Report.wbView.ActiveWorkbookSet.CalculateFullRebuild()
                            part.Report.SaveProfile("")
                            part.Report.ReFill("", True, False)
                        End If
                    Case ActionWhenChanged.Repaginate
                        If NeedsResplit OrElse Guid = part.Guid Then
                            ' Stored printable areas are cleared so the repagination starts from
                            ' the page setup just applied.
                            part.Report.clPageBreak.Printables.Clear()
                            part.Report.SetPageSetup(True)
                            part.Report.Repaginate(True, 0)
                        End If
                    Case ActionWhenChanged.None

                End Select
            Next
        Finally
            SynchroBusy = False
        End Try
    End Sub
    ''' <summary>
    ''' Renames without a uniqueness check and refreshes the ribbon list.
    ''' </summary>
    Friend Sub ChangePartName(Guid As String, NewName As String)
        If Reports.ContainsKey(Guid) Then
            Dim part = Reports(Guid)
            part.Name = NewName
            Reports(Guid) = part
            AdaptComboInRibbon()
        End If
    End Sub
    ''' <summary>
    ''' Keys are copied first because RemovePart deletes entries. If the Guid is not in the set,
    ''' RemovePart's minimum of two parts stops the removals with one arbitrary part left.
    ''' </summary>
    Friend Sub RemoveAllOtherParts(Guid As String)
        If Guid = "" Then Return
        For Each key In Reports.Keys.ToArray
            If key <> Guid Then RemovePart(key)
        Next
    End Sub
    ''' <summary>
    ''' Sums each part's NewPageIndex; parts without a page-break object add nothing, and dictionary
    ''' order does not matter for the sum.
    ''' </summary>
    Friend Function GetCurrentPageIndex()
        Dim pageindex As Integer = 0
        For Each part In Reports.Values
            If part.Report.clPageBreak IsNot Nothing Then pageindex += part.Report.clPageBreak.NewPageIndex
        Next
        Return pageindex
    End Function

    ''' <summary>
    ''' Passes the structure change on to every part's report.
    ''' </summary>
    Friend Sub WBS_structureChanged()
        For Each item In Reports.Values
            item.Report.WBS_StructureChanged()
        Next
    End Sub
End Class
''' <summary>
''' Written and read whole by BinaryFormatter, so its fields and their types make up the file
''' layout.
''' </summary>
<Serializable>
Public Class clMultiReportSettings
    <Serializable>
    Friend Structure CommonReportSettings
        Dim Orientation As Boolean
        Dim HeadersAndFooters As Boolean
        Dim Margins As Boolean
        Dim Centering As Boolean
        Dim BlackWhite As Boolean
        Dim Language As Boolean
        Dim Zoomfactor As Boolean
        Dim OriginalFileName As String
        ''' <summary>
        ''' Turns every group on except Zoomfactor. A new structure has all flags False and no file
        ''' name until this runs.
        ''' </summary>
        Sub Init()
            Orientation = True
            HeadersAndFooters = True
            Margins = True
            Centering = True
            BlackWhite = True
            Language = True
            Zoomfactor = False
            OriginalFileName = ""
        End Sub
    End Structure
    <Serializable>
    Friend Structure ReportInfo
        Dim Position As Integer
        Dim Name As String
        Dim ReportBlob As Byte()
    End Structure
    Friend CommonSettings As CommonReportSettings
    Friend Reports As ReportInfo()
    ''' <summary>
    ''' BinaryFormatter does not run this constructor on load, so loaded objects take CommonSettings
    ''' from the file.
    ''' </summary>
    Sub New()
        CommonSettings.Init()
    End Sub
    ''' <summary>
    ''' FileMode.Create replaces any existing file. The stream is closed even when serialization
    ''' fails, and the exception still reaches the caller.
    ''' </summary>
    Sub Serialize(filename As String)

        Dim stream As New System.IO.FileStream(filename, System.IO.FileMode.Create)
        Try
            Dim serializer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            serializer.Serialize(stream, Me)
        Finally
            stream.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing when the file does not exist or when any exception is raised while reading
    ''' it, because the empty Catch absorbs it. The formatter is given a binder built from the four
    ''' types of this class.
    ''' </summary>
    Shared Function Deserialize(filename As String) As clMultiReportSettings
        Dim stream As System.IO.FileStream
        Deserialize = Nothing
        If IO.File.Exists(filename) Then

            stream = New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)

            Try
                Dim serializer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                serializer.Binder = New ReportSettingsBinder(GetType(clMultiReportSettings), GetType(CommonReportSettings), GetType(ReportInfo), GetType(ReportInfo()))
                Deserialize = serializer.Deserialize(stream)
            Catch
            Finally
                stream.Close()
            End Try
        End If
    End Function

End Class
End Namespace
