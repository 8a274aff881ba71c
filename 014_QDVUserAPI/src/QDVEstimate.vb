Imports System.ComponentModel
Imports System.IO
Imports QDVUserAPI.MicroLanguageApi
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Fields
Imports Qdv.User.Ioc

''' <summary>
'''' <para>
'''<see cref="QDVEstimate"/> is the core of the QDV User API. It allows you 
'''to manage your estimates :
'''</para>
'''<list type="bullet">
'''<item>Open one estimate if you want to perform some analysis / report,</item>
'''<item>Get information about the estimate, or the current version,</item>
'''<item>Create new version or progress,</item>
'''<item>Write information to the estimate for a later usage in macros.</item>
'''</list>
'''</summary>
'''
'''  <example>
'''<para>Examples based on <see cref="QDVEstimate"/>.</para>
'''   <para>For more complete examples, see <see cref="Examples.ExampleCancelInsertTask"/>.</para>
'''    <para>In this example as in all examples below, we use the following namespaces:
'''    <code>
'''Imports QDVUserAPI
'''Imports Qdv.UserApi
'''Imports Qdv.User.Ioc
'''Imports System.IO
'''Imports SpreadsheetGear
'''</code>
'''</para>
'''    <para>This example we grab some information from the estimate and the version of the estimate.</para>
'''        <code>
'''Dim context = MacroContext.GetContext()
'''Dim estimate = context.Estimate
'''Dim project = context.Project
'''Dim manager = context.ApiManager
''' 
'''' Some informations about the estimate
'''Dim nameOfEstimate = estimate.DisplayName
'''MsgBox("The name of the current estimate is : " + nameOfEstimate)
'''Dim fullPath = estimate.FullPath
'''MsgBox("The full path of the current estimate is : " + fullPath)
'''Dim areThereAnomalies = estimate.Anomalies.Count > 0
'''MsgBox(areThereAnomalies)
'''Dim isTemplateEstimate = estimate.Options.IsTemplateEstimate
'''MsgBox(isTemplateEstimate)
'''Dim isFrozen = estimate.IsCurrentVersionFrozen() 
'''MsgBox("The current version is frozen : " + isFrozen.ToString)
'''Dim isChanged = estimate.IsDirty 
'''MsgBox(isChanged)
'''Dim boqLines = estimate.CurrentVersion.Wbs.TaskValues
'''MsgBox("The given version has the following number of BoQ lines: " + boqLines.ToString)
''' </code>
'''</example>
'''
'''  <example>
'''<para>In this second example we create a new version of the estimate.</para>
'''        <code>
'''Dim context = MacroContext.GetContext()
'''Dim estimate = context.Estimate
'''Dim project = context.Project
'''Dim manager = context.ApiManager
''' 
'''' Create a new version
'''Dim error = New RunMacroEvent
'''estimate.RunQDVRequest("Test_for_API", 1, 1, 1, error)
'''MsgBox(error.ErrorMessage)
''' </code>
'''</example>
<System.Obsolete("Use Qdv.UserApi.IEstimate instead.")>
Partial Public Class QDVEstimate
    Implements ILegacyQdvEstimate
    Implements IInternalEstimateDependency
    Implements Ixdaza.UserApi.IEstimate
    Implements QDVUserAPI.MicroLanguageApi.IEstimateForMicroLanguage


    Private _CurrentWBS As QDVWBS = Nothing
    Private qdvApi As QDAPI.Common

  
    ''' <summary>
    ''' The underlying estimate.
    ''' </summary>
    ''' <remarks>
    ''' It's the same object that QDV uses in its own code. Please avoid using it directly
    ''' </remarks>
    Friend _CurrentEstimate As QDAPI.Estimate = Nothing

    'Ce paramètre compte le nombre de données écrites
    Friend _CounterFieldsChanged As Integer = 0
    Friend _CounterGLVChanged As Integer = 0

    Private _LastErrorText As String = ""
    Public ReadOnly Property LastErrorText As String Implements ILegacyQdvEstimate.LastErrorText
        Get
            Return _LastErrorText
        End Get
    End Property

    Friend _RestrictFieldsFromWBSToSpeedUp As List(Of String) = Nothing
    Friend _RestrictFieldsFromMinutesToSpeedUp As List(Of String) = Nothing
    Private _EstimateSchemaChanged As Boolean = False

    Friend ReadOnly Property Sharing As Ixdaza.UserApi.ISharing Implements Ixdaza.UserApi.IEstimate.Sharing
        Get
            If _Sharing Is Nothing Then _Sharing = GetSharingUsers()

            Return _Sharing
        End Get
    End Property
    Private _Sharing As Ixdaza.UserApi.ISharing = Nothing

    Friend ReadOnly Property Scenarios As Ixdaza.UserApi.IScenarios Implements Ixdaza.UserApi.IEstimate.Scenarios
        Get
            If _Scenarios Is Nothing Then _Scenarios = New Scenarios(Me)

            Return _Scenarios
        End Get
    End Property
    Private _Scenarios As Ixdaza.UserApi.IScenarios = Nothing
    Friend ReadOnly Property WbsFieldsRepository As IWbsFieldsRepository Implements IEstimate.WbsFieldsRepository
        Get
            If _WbsFieldsRepository Is Nothing Then _WbsFieldsRepository = New WbsFieldsRepositoryImpl(Me._CurrentEstimate)

            Return _WbsFieldsRepository
        End Get
    End Property
    Private _WbsFieldsRepository As IWbsFieldsRepository = Nothing


    Private _MacroOwner As IMacroOwner
    ''' <summary>
    ''' The objet in charge of macro management
    ''' </summary>
    ''' <value></value>
    ''' <remarks>In this object, you will find (non exhaustively) functions to add, update, delete or use macros like buttons, user and admin macro, data macro, excel macro and request macro. 
    ''' You will also find function to manage, add, delete list of values used in macros.</remarks>
    Friend ReadOnly Property MacroOwner() As IMacroOwner
        Get
            If _MacroOwner Is Nothing Then
                _MacroOwner = New QdvEstimateMacroOwner(Me, ExecutionContextProvider)
            End If
            Return _MacroOwner
        End Get
    End Property

    Private ReadOnly Property DbConnection() As System.Data.Common.DbConnection Implements IEstimate.DbConnection
        Get
            Return CurrentEstimate.ConMgr?.Connection
        End Get
    End Property

    Private _UserProfiles As Ixdaza.UserApi.Profiles.IUserProfiles = Nothing
    Private ReadOnly Property UserProfiles As Ixdaza.UserApi.Profiles.IUserProfiles Implements Ixdaza.UserApi.IEstimate.UserProfiles
        Get
            If _UserProfiles Is Nothing Then
                _UserProfiles = New UserProfiles(CurrentEstimate, Me)
            End If

            Return _UserProfiles
        End Get
    End Property

    Private _DistributionCurves As Ixdaza.UserApi.DistributionCurves.IDistributionCurves = Nothing
    Private ReadOnly Property DistributionCurves As Ixdaza.UserApi.DistributionCurves.IDistributionCurves Implements Ixdaza.UserApi.IEstimate.DistributionCurves
        Get
            If _DistributionCurves Is Nothing Then
                _DistributionCurves = New DistributionCurves(CurrentEstimate, Me)
            End If

            Return _DistributionCurves
        End Get
    End Property


    Private ReadOnly Property IsDirty() As Boolean Implements IEstimate.IsDirty
        Get
            Return CurrentEstimate.MustBeSaved
        End Get
    End Property

    Private _Options As IEstimateOptions = Nothing
    Private ReadOnly Property Options As IEstimateOptions Implements IEstimate.Options
        Get
            If _Options Is Nothing Then
                _Options = New EstimateOptions(Me, CurrentEstimate)
            End If

            Return _Options
        End Get
    End Property

    Private _executionContextProvider As IExecutionContextProvider = Nothing
    Private ReadOnly Property ExecutionContextProvider() As IExecutionContextProvider
        Get
            If _executionContextProvider Is Nothing Then
                _executionContextProvider = TryCast(CurrentEstimate._InterfaceFrmEstimate, IExecutionContextProvider)
                ' An estimate opened without its window (external client, server) runs macros without a calling tab.
                If _executionContextProvider Is Nothing Then _executionContextProvider = New NoContextExecutionContextProvider(qdvApi)
            End If
            Return _executionContextProvider
        End Get
    End Property

    Private ReadOnly Property NeedsRecalculateCosts() As Boolean Implements IEstimate.NeedsRecalculateCosts
        Get
            Return CurrentEstimate.GetMightNeedRecalcCosts()
        End Get
    End Property

    Private ReadOnly Property NeedsRecalculateSellingPrices() As Boolean Implements IEstimate.NeedsRecalculateSellingPrices
        Get
            Return CurrentEstimate.GetMightNeedRecalcSellingPrices()
        End Get
    End Property


    Private ReadOnly Property FullPath() As String Implements IEstimate.FullPath
        Get
            Return CurrentEstimate.FullPathOnDisk
        End Get
    End Property

    Private _LicenseManager As ILicenseManager = Nothing

    Private ReadOnly Property LicenseManager() As ILicenseManager
        Get
            If _LicenseManager Is Nothing Then _LicenseManager = New NullLicenceManager()
            Return _LicenseManager
        End Get
    End Property

    ''' <summary>
    ''' Allow to set a column in Minutes
    ''' </summary>
    Friend Property MinutesColumnMappings() As List(Of IColumnMapping) = New List(Of IColumnMapping) Implements IEstimate.MinutesColumnMappings

    ''' <summary>
    ''' Current version of estimate)
    ''' </summary>
    ''' <remarks>In this class, all pieces of information are related to a given version. 
    ''' In order to access to another version, you can use the <see cref="CurrentVersion"/> variable which allow to publish function to retrieve information by the number of version.
    ''' </remarks>
    Private ReadOnly Property CurrentVersion() As Ixdaza.UserApi.IEstimateVersion Implements Ixdaza.UserApi.IEstimate.CurrentVersion
        Get
            Return _CurrentWBS
        End Get
    End Property

    Private ReadOnly Property CurrentVersionForMicroLang As IEstimateVersionForMicroLang Implements IEstimateForMicroLanguage.CurrentVersionForMicroLang
        Get
            Return _CurrentWBS
        End Get
    End Property

    Public ReadOnly Property EstimateVersions() As Dictionary(Of String, Integer) Implements ILegacyQdvEstimate.EstimateVersions, IEstimate.EstimateVersions
        Get
            Return _EstimateVersions
        End Get
    End Property
    Private _EstimateVersions As Dictionary(Of String, Integer)


    ''' <summary>
    ''' Get the values of counters "CounterFieldsChanged" (number of fields which have been modified in the last request / macro execution) and "CounterGLVChanged" (number of GLV which have been modified in the last request / macro execution)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property GetCounterFieldsWritten() As Integer Implements ILegacyQdvEstimate.GetCounterFieldsWritten, IEstimate.ModifiedFieldsCount
        Get
            Return _CounterFieldsChanged
        End Get
    End Property


    ''' <summary>
    ''' Get the values of counters "CounterFieldsChanged" (number of fields which have been modified in the last request / macro execution) and "CounterGLVChanged" (number of GLV which have been modified in the last request / macro execution)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property GetCounterGLVWritten() As Integer Implements ILegacyQdvEstimate.GetCounterGLVWritten, IEstimate.ModifiedGlobalVarsCount
        Get
            Return _CounterGLVChanged
        End Get
    End Property

    ''' <summary>
    ''' Generation of an array composed of the entire list of macros available in the estimate.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property MacroList As Dictionary(Of String, String) Implements ILegacyQdvEstimate.MacroList, IMacroProvider.MacroList
        Get
            Return MacroOwner.GetAllMacros()
        End Get
    End Property

    ''' <summary>
    ''' Get the values of counters "CounterFieldsChanged" (number of fields which have been modified in the last request / macro execution) and "CounterGLVChanged" (number of GLV which have been modified in the last request / macro execution)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetCounterDataWritten() Implements ILegacyQdvEstimate.ResetCounterDataWritten, Ixdaza.UserApi.IEstimate.ResetModifiedDataCounters
        _CounterFieldsChanged = 0
        _CounterGLVChanged = 0
    End Sub

    Public Sub ResetRestrictFieldsToSpeedUp() Implements ILegacyQdvEstimate.ResetRestrictFieldsToSpeedUp, IEstimateForMicroLanguage.ResetRestrictFieldsToSpeedUp
        _RestrictFieldsFromWBSToSpeedUp = Nothing
        _RestrictFieldsFromMinutesToSpeedUp = Nothing
    End Sub

    Public Sub RestrictFieldsToSpeedUp(WBSFields As List(Of String), MinuteFields As List(Of String)) Implements ILegacyQdvEstimate.RestrictFieldsToSpeedUp, IEstimateForMicroLanguage.RestrictFieldsToSpeedUp
        _RestrictFieldsFromWBSToSpeedUp = WBSFields
        _RestrictFieldsFromMinutesToSpeedUp = MinuteFields
        CurrentWBS.RefreshAll(False)
    End Sub

    ''' <summary>
    ''' La variable globale (CurrentEstimate) pointe sur l'estimation un objet de type <see cref="QDAPI.Estimate"/>. Ceci permet de connaître le réel chemin de l'estimation
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property CurrentEstimate() As QDAPI.Estimate Implements IInternalEstimateDependency.CurrentEstimate
        Get

            Return _CurrentEstimate
        End Get
    End Property

    Private ReadOnly Property Anomalies() As IEnumerable(Of Ixdaza.UserApi.Anomaly) Implements Ixdaza.UserApi.IEstimate.Anomalies
        Get
            If _Anomalies Is Nothing Then

                Dim toReturn As New List(Of Ixdaza.UserApi.Anomaly)

                For Each anomaly In AnomalyListDictionary

                    Dim anomalyParts = anomaly.Key.Split("-"c)
                    Dim hexId = anomalyParts(0)
                    Dim lineNumber = Integer.Parse(anomalyParts(1))
                    For Each part In anomaly.Value.Split("|"c)
                        Dim qdvAnomaly As New Ixdaza.UserApi.Anomaly(hexId, lineNumber, part)
                        toReturn.Add(qdvAnomaly)
                    Next
                Next
                _Anomalies = toReturn
            End If
            Return _Anomalies
        End Get
    End Property
    Private _Anomalies As List(Of Ixdaza.UserApi.Anomaly) = Nothing

    '''<summary>  
    ''' The list of anomalies found while computing estimate. This is a Key/Value collection, where Key is the Hexa ID of task + the line number, and the Value is a Combine of text anomalies found for this task, separated by "|"
    ''' </summary>
    Public ReadOnly Property GetAnomalyList() As Dictionary(Of String, String) Implements ILegacyQdvEstimate.GetAnomalyList, IEstimateForMicroLanguage.AnomalyList
        Get
            Return AnomalyListDictionary
        End Get
    End Property

    Private Property AnomalyListDictionary() As Dictionary(Of String, String) = New Dictionary(Of String, String)


    Private _Wbs As Wbs
    ''' <summary>
    ''' The underlying Wbs of the estimate. Use only to delegate some calls briefly in the code of QDVEstimate (legacy code).
    ''' Later just another proxy will be created.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property WbsInternal() As Wbs
        Get
            If _Wbs Is Nothing Then _Wbs = CurrentWBS.WbsInternal
            Return _Wbs
        End Get
    End Property

    ' Permet d'effacer les éléments du dictionnaire AnomalyList
    ''' <summary>
    ''' Clear the list of anomalies after a calculation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearAnomalyList() Implements ILegacyQdvEstimate.ClearAnomalyList, IEstimateForMicroLanguage.ClearAnomalyList
        AnomalyListDictionary.Clear()
        _Anomalies = Nothing
    End Sub

    Public Sub AppendToAnomalyList(HexID As String, LineNumber As Integer, Message As String) Implements ILegacyQdvEstimate.AppendToAnomalyList, IEstimateForMicroLanguage.AppendToAnomalyList
        Dim Key As String = HexID + "-" + LineNumber.ToString
        If Not AnomalyListDictionary.ContainsKey(Key) Then
            AnomalyListDictionary.Add(Key, Message)
        Else
            AnomalyListDictionary(Key) += "|" + Message
        End If
        _Anomalies = Nothing
    End Sub


    Private Sub InitializeLicenses()
        CurrentEstimate.InitializeGemBoxLicenses()
    End Sub

    ''' <summary>
    ''' This constructor is used when we need to call InitializeQDVAndOpenEstimate
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' This constructor is used when we will pass the estimate that we have already opened 
    ''' </summary>
    ''' <param name="Estimate"></param>
    ''' <remarks></remarks>
    Friend Sub New(Estimate As QDAPI.Estimate, qdvApi As QDAPI.Common, licenseMgr As ILicenseManager)

        If IsNothing(qdvApi) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("New", My.Resources.CannotInitializeInterface, -1)
            Return
        End If

        Try
            Initialize(Estimate, qdvApi, licenseMgr)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("New", String.Format(My.Resources.CannotOpenEstimate, CurrentEstimate.RealName) + vbCrLf + vbCrLf + ex.Message, -1)
        End Try
    End Sub

    Private Sub Initialize(estimate As QDAPI.Estimate, qdvApi As QDAPI.Common, licenseMgr As ILicenseManager)
        Me.qdvApi = qdvApi
        _LicenseManager = licenseMgr

        'The estimate could be null when mode Admin with an estimate not specified
        If estimate IsNot Nothing Then
            _CurrentEstimate = estimate
            _EstimateVersions = estimate.GetCollectionOfVersions()
            estimate.InitForProxy()

            'Moved here from InitForProxy because when API is called from macros or requests, InitForProxy is wrongly called twice.
            InitializeLicenses()


            RemoveHandler estimate.EstimateChanged, AddressOf EstimateChanged
            AddHandler estimate.EstimateChanged, AddressOf EstimateChanged
            _CurrentWBS = GetWBSForVersion(0)
        End If
    End Sub

    ''' <summary>
    ''' Allow you to add anomalies to the estimate in order to display them to the user. Used as an alternative to Qdv.UserApi.IEstimate.RunQdvRequest and since the AppendToAnomalyList is obsoleted.
    ''' </summary>
    ''' <param name="anomalies">An IEnumerable for the anomalies that you want to display.</param>
    ''' <remarks></remarks>
    Private Sub DisplayAnomalies(anomalies As IEnumerable(Of Ixdaza.UserApi.Anomaly)) Implements IEstimate.DisplayAnomalies
        If anomalies Is Nothing Then Throw New ArgumentNullException("anomalies")

        Dim anomaliesDisplayed As New Dictionary(Of String, String)

        For Each anomaly In anomalies
            Dim Key As String = String.Format("{0}-{1}", anomaly.TaskHexID, anomaly.Row.ToString)
            If anomaliesDisplayed.ContainsKey(Key) Then
                anomaliesDisplayed(Key) += String.Format("|{0}", anomaly.Text)
            Else
                anomaliesDisplayed.Add(Key, anomaly.Text)
            End If
        Next

        If anomaliesDisplayed.Keys.Count > 0 AndAlso Not IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
            CurrentEstimate._InterfaceFrmEstimate.DisplayAnomalyList(anomaliesDisplayed)
        End If
    End Sub

    ''' <summary>
    ''' Import Content from another estimate to the current estimate (WBS + Minutes)
    ''' </summary>
    ''' <param name="sourceEstimateFullPath">Full Path to source estimate</param>
    ''' <returns>True if operation well done</returns>
    Public Function ImportWbsAndMinutesContent(sourceEstimateFullPath As String) As Boolean

        Dim result As Boolean = False
        If Not IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
            result = CurrentEstimate._InterfaceFrmEstimate.ImportWbsAndMinutesContent(sourceEstimateFullPath)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Give you the object in charge of the management of the sharing 
    ''' </summary>
    ''' <returns>Object in charge of the management of the sharing. More details about its properties and functions in <see cref="ISharing"/></returns>
    ''' <remarks></remarks>
    Private Function GetSharingUsers() As Ixdaza.UserApi.ISharing Implements IEstimate.GetSharingUsers
        Return New clQDVSharing(Me)
    End Function

    Private Sub EstimateChanged(sender As Object, e As QDAPI.Estimate.EstimateChangedEventArgs)
        If e.ChangedPart = QDAPI.Estimate.WhatIsChanged.EstimateStructure Then
            _EstimateSchemaChanged = True
        End If
    End Sub

    ''' <summary>
    ''' To close estimate
    ''' </summary>
    ''' <remarks>Close estimate using <see cref="QDAPI.Estimate.CloseEstimate"/></remarks>
    Public Sub CloseEstimate() Implements ILegacyQdvEstimate.CloseEstimate
        If Not IsNothing(CurrentEstimate) Then
            Try
                Close()
            Catch ex As Exception
                Dim Inner As String = ""
                If Not ex.InnerException Is Nothing Then Inner = ex.InnerException.Message
                ErrorHandling.SetGlobalErrorMessageIfEmpty("CloseEstimate", ex.Message + vbCrLf + vbCrLf + Inner, -1)
            End Try
        End If
    End Sub

    Private Sub Close() Implements IEstimate.Close
        If Not IsNothing(CurrentEstimate) Then
            Try

                If Not IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
                    'Will close the form FQdvExcelEstimate but the estimate (CurrentEstimate) remains open.
                    CurrentEstimate._InterfaceFrmEstimate.CloseAndRelease()
                Else

                    'Will close the estimate
                    CurrentEstimate.CloseEstimate()
                End If
            Catch ex As Exception
                Throw New QdvApiException($"Cannot close estimate: {CurrentEstimate.RealName}", ErrorIDs.CannotCloseEstimate, ex)
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Provide a customized MessageBox
    ''' </summary>
    ''' <param name="MessageToBePosted">Message to be written on message box. (Message line)</param>
    ''' <param name="Icon">Icon to be displayed before the message.</param>
    ''' <remarks>Provide a customized MessageBox allowing to craft interesting dialogs for your user.
    ''' Calling this function with MsgIcon set to <see cref="IconType.None"/> prevent the display of any icon.
    ''' <list type="table">
    ''' <listheader><term>MsgIcon Types</term><description>Integer values</description></listheader>
    ''' <item><term><see cref="IconType.None"/></term><description>0</description></item>
    ''' <item><term><see cref="IconType.Critical"/></term><description>1</description></item>
    ''' <item><term><see cref="IconType.Information"/></term><description>2</description></item>
    ''' <item><term><see cref="IconType.Question"/></term><description>3</description></item>
    ''' <item><term><see cref="IconType.Exclamation"/></term><description>4</description></item>
    ''' </list>
    ''' </remarks>
    <System.Obsolete("Use System.Windows.Forms.MessageBox.Show instead.")>
    Public Sub PostMessageWithIcon(MessageToBePosted As String, Icon As IconType)
        Select Case Icon
            Case IconType.Critical
                System.Windows.Forms.MessageBox.Show(MessageToBePosted, "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Stop)
            Case IconType.Information
                System.Windows.Forms.MessageBox.Show(MessageToBePosted, "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Case IconType.Question
                System.Windows.Forms.MessageBox.Show(MessageToBePosted, "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Question)
            Case IconType.Exclamation
                System.Windows.Forms.MessageBox.Show(MessageToBePosted, "", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Case Else
                System.Windows.Forms.MessageBox.Show(MessageToBePosted, "", Windows.Forms.MessageBoxButtons.OK)
        End Select
    End Sub

    Private Sub PostMessageWithIcon(MessageToBePosted As String, Icon As Ixdaza.UserApi.IconType) Implements IEstimateForMicroLanguage.PostMessageWithIcon
        Dim iconAsOldStyle As IconType = Converter.ConvertEnumByValue(Of IconType)(Icon)
        PostMessageWithIcon(MessageToBePosted, iconAsOldStyle)
    End Sub


    Public Sub SetMacroButton(ButtonNumber As Integer, ButtonVisible As Integer, ButtonName As String, ButtonToolTip As String, FullPathToPNGImage As String, Size As Integer) Implements ILegacyQdvEstimate.SetMacroButton, IEstimate.SetMacroButton

        FullPathToPNGImage = CurrentEstimate.AdaptPathWithUserNameInternal(FullPathToPNGImage)

        Dim hasBeenModified As Boolean = False

        If ButtonNumber > 0 And ButtonNumber <= 10 Then
            If ButtonVisible = 1 Then
                If Not CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).Visible Then hasBeenModified = True
                CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).Visible = True
            Else
                If CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).Visible Then hasBeenModified = True
                CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).Visible = False
            End If
            If CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonName <> ButtonName Then hasBeenModified = True
            CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonName = ButtonName

            If CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonTooltip <> ButtonToolTip Then hasBeenModified = True
            CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonTooltip = ButtonToolTip

            If CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).FullPathToPNGImage <> FullPathToPNGImage Then hasBeenModified = True
            CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).FullPathToPNGImage = FullPathToPNGImage

            If Size = 1 Then
                If CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonSize <> QDAPI.Estimate.SizeForMacroButton.Minimum Then hasBeenModified = True
                CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonSize = QDAPI.Estimate.SizeForMacroButton.Minimum
            ElseIf Size = 2 Then
                If CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonSize <> QDAPI.Estimate.SizeForMacroButton.Medium Then hasBeenModified = True
                CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonSize = QDAPI.Estimate.SizeForMacroButton.Medium
            Else
                If CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonSize <> QDAPI.Estimate.SizeForMacroButton.Maximum Then hasBeenModified = True
                CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).ButtonSize = QDAPI.Estimate.SizeForMacroButton.Maximum
            End If

            If hasBeenModified = True Then
                CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).Changed = hasBeenModified
            End If
        End If

        MacroOwner.UpdateMacroButton(ButtonNumber, CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1))
        CurrentEstimate.ButtonStatusForMacro(ButtonNumber - 1).Changed = False
    End Sub


    Private Sub RunQdvRequest2(RequestName As String, ScopeWBS As Integer, ScopeDatabaseOfEstimate As Integer, ScopeOverheadMinute As Integer, ByRef e As MacroExecutionError) Implements IEstimate.RunIxdazaRequest
        RunQdvRequest2(RequestName, ScopeWBS, ScopeDatabaseOfEstimate, ScopeOverheadMinute, e, True)
    End Sub

    Private Sub RunQdvRequest2(RequestName As String, ScopeWBS As Integer, ScopeDatabaseOfEstimate As Integer, ScopeOverheadMinute As Integer, ByRef e As MacroExecutionError, showAnomalies As Boolean) Implements IEstimate.RunIxdazaRequest

        If ScopeWBS <> 1 Then
            ScopeWBS = 0
        End If
        If ScopeDatabaseOfEstimate <> 1 Then
            ScopeDatabaseOfEstimate = 0
        End If
        If ScopeOverheadMinute <> 1 Then
            ScopeOverheadMinute = 0
        End If

        RunQdvRequest2(RequestName, IIf(ScopeWBS = 1, "001", "").ToString, ScopeDatabaseOfEstimate = 1, ScopeOverheadMinute = 1, e, showAnomalies)
    End Sub

    Private Sub RunQdvRequest2(requestName As String, wbsScope As String, includeDbOfEstimate As Boolean, includeOverheadMinute As Boolean, ByRef executionError As MacroExecutionError, showAnomalies As Boolean)

        Dim postCommandExecution As String() = Nothing

        Dim callingContext = MacroOwner.GetContextForUserMacros("Called_For_Request", False, False)
        callingContext.MustCancel = False
        callingContext.UserDefinedObject = Nothing

        MacroOwner.RunCompiledNormalMacroOrRequestWithRecompile(requestName, wbsScope, includeDbOfEstimate, includeOverheadMinute, executionError, True, postCommandExecution, callingContext, False)

        ResetRestrictFieldsToSpeedUp()

        RefreshAll(False)

        If Not IsNothing(postCommandExecution) Then
            Dim errors As String = ""
            errors = postCommandExecution(0)
            QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, requestName, vbCrLf, errors), MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            Exit Sub
        ElseIf executionError.ErrorNumber <> 0 AndAlso executionError.ErrorMessage <> "" Then
            QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, requestName, vbCrLf, executionError.ErrorMessage), MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            Exit Sub
        End If


        If showAnomalies Then
            Dim anomaliesDisplayed As Dictionary(Of String, String) = Nothing
            anomaliesDisplayed = GetAnomalyList()

            If Not IsNothing(anomaliesDisplayed) AndAlso anomaliesDisplayed.Keys.Count > 0 Then
                If Not IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
                    CurrentEstimate._InterfaceFrmEstimate.DisplayAnomalyList(anomaliesDisplayed)
                Else
                    QDAPI.Common.MsgBox(String.Format(My.Resources.RequestReportedAnomalies, anomaliesDisplayed.Keys.Count.ToString, requestName), MsgBoxStyle.Exclamation, My.Resources.AnomaliesFound, CType(0, MsgBoxResult))
                End If
            End If

            anomaliesDisplayed = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Move the cursor to the row/column of WBS/Minute view
    ''' </summary>
    ''' <param name="HexID">The Hexa ID concerned.</param>
    ''' <param name="RowNumber">Line in Minute</param>
    ''' <param name="ColumnID">All column mnemonics (number or Hexa ID) concerned with "^" as separator.</param>
    ''' <remarks></remarks>
    Public Sub MoveCursorToMinuteRowColumn(Optional HexID As String = "", Optional RowNumber As Integer = -1, Optional ColumnID As String = "") Implements ILegacyQdvEstimate.MoveCursorToMinuteRowColumn, IEstimateForMicroLanguage.MoveCursorToMinuteRowColumnForMicroLang

        If IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("MoveCursorToMinuteRowColumn", My.Resources.MoveCursorToMinuteRowColumnMustBeCalledFromMacros, -1)
            Exit Sub
        End If

        Dim ErrorMessage As String = CurrentEstimate._InterfaceFrmEstimate.MoveCursorToMinuteRowColumn(HexID, RowNumber, ColumnID)

        If ErrorMessage <> "" Then ErrorHandling.SetGlobalErrorMessageIfEmpty("MoveCursorToMinuteRowColumn", ErrorMessage, -1)
    End Sub


    Private Sub MoveCursorToMinuteRowColumn(Optional Task As Ixdaza.UserApi.ITask = Nothing, Optional RowNumber As Integer = -1, Optional ColumnID As String = "") Implements IEstimate.MoveCursorToMinuteRowColumn
        If Task Is Nothing Then
            MoveCursorToMinuteRowColumn("", RowNumber, ColumnID)
        Else
            MoveCursorToMinuteRowColumn(Task.HexID, RowNumber, ColumnID)
        End If
    End Sub

    ''' <summary>
    ''' Used if you need to change the calculation mode runtime.
    ''' </summary>
    ''' <param name="CalculationMode">Value which represent a mode mnemonic : CalculationMode.MINUTES,  CalculationMode.WBS or  CalculationMode.UNSPECIFIED</param>
    ''' <param name="RestoreWhat"> Value which represent a restore mnemonic: RestoreWhatOnCalculationChange.ALL_FIELDS, RestoreWhatOnCalculationChange.HIDDEN_FIELDS, RestoreWhatOnCalculationChange.NO_FIELDS </param>
    ''' <remarks>For example if you want to change current calculation mode from WBS to minutes, fields of WBS concerned by the change and that are set in activated minutes will be passed to hidden.
    ''' On the contrary, if you change the calculation mode from minutes to WBS, fields of WBS concerned by the change and that are set in activated minutes will be passed to shown.
    ''' For that you must pass the value RestoreWhatOnCalculationChange.HIDDEN_FIELDS to the parametter RestoreWhat </remarks>
    Public Sub ChangeCalculationMode(CalculationMode As Integer, RestoreWhat As Integer) Implements ILegacyQdvEstimate.ChangeCalculationMode, IEstimateForMicroLanguage.ChangeCalculationMode

        ChangeCalculationMode(CType(CalculationMode, QDVAPIFunctions.CalculationMode), CType(RestoreWhat, QDVAPIFunctions.RestoreWhatOnCalculationChange))

    End Sub


    ''' <summary>
    ''' Repaint the current view after calling computing functions
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Check_And_Repaint() Implements ILegacyQdvEstimate.Check_And_Repaint, IEstimate.CheckAndRepaint

        If IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("Check_And_Repaint", "Must be called from macros or requests!", -1)
            Exit Sub
        End If

        Try

            CurrentEstimate._InterfaceFrmEstimate.ReIndexAll(False, Nothing)

        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("Check_And_Repaint", "Must be called from macros or requests!" + vbCrLf + vbCrLf + ex.Message, -1)
            Exit Sub
        End Try

    End Sub

    Private Sub RepaintCurrentView() Implements IEstimate.RepaintCurrentView

        If IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("Repaint_Current_View", "Must be called from macros or requests!", -1)
            Exit Sub
        End If

        Try
            CurrentEstimate._InterfaceFrmEstimate.RepaintCurrentView(bForceComputeAll:=False, ForceSynchroManagement:=True, ForceComputeAllVisibleLines:=True)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("Repaint_Current_View", "Must be called from macros or requests!" + vbCrLf + vbCrLf + ex.Message, -1)
        End Try
    End Sub

    Private Sub RunExcelMacroImpl(macroName As String, isStoredInEstimate As Boolean, context As ICallingContext) Implements IEstimate.RunExcelMacro

        If IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
            QDAPI.Common.MsgBox(My.Resources.RunExcelMacroMustBeFromEstimate, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            CType(context, ICommonCallingContext).MustCancel = True
            Exit Sub
        End If

        Dim strErrors() As String = Nothing
        CurrentEstimate._InterfaceFrmEstimate.RunExcelInternalMacroFromUserAPI(macroName, isStoredInEstimate, strErrors)

        If Not IsNothing(strErrors) Then
            Dim errors As String = ""
            errors = strErrors(0)
            QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, macroName, vbCrLf, errors), MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            CType(context, ICommonCallingContext).MustCancel = True
            Exit Sub
        End If
    End Sub

    Private Sub RunQdvMacro2(MacroName As String, ByRef e As MacroExecutionError, ByVal context As ICallingContext) Implements IEstimate.RunIxdazaMacro

        MacroName = LorsaTro.Common.CommonUtility.AdaptPathWithUserNameAndOtherStuff(MacroName)
        MacroOwner.RunCompiledNormalMacroWithRecompile(MacroName, e, context)

        If Not String.IsNullOrEmpty(e.ErrorMessage) Then
            Select Case e.ErrorNumber
                Case 0
                    'Do Nothing
                Case Else
                    QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, MacroName, vbCrLf, e.ErrorMessage), MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Refresh all the workbooks and the computing
    ''' </summary>
    ''' <param name="DontRefreshMinutesAndWBSLayouts"> Used for avoiding refreshing of all parts, such as fields in minutes for example (GLVs)</param>
    ''' <remarks></remarks>
    Public Sub RefreshAll(Optional DontRefreshMinutesAndWBSLayouts As Boolean = False) Implements ILegacyQdvEstimate.RefreshAll, IEstimate.RefreshAll

        CurrentEstimate.InitForProxy()

        If CurrentVersion Is Nothing Then
            _CurrentWBS = GetWBSForVersion(0)
        End If

        If EstimateVersions.Count <> CurrentEstimate.GetCollectionOfVersions().Count Then
            _CurrentWBS = GetWBSForVersion(0)
        End If

        CurrentWBS._underlyingEstimate = CurrentEstimate

        CurrentVersion.RefreshAll(DontRefreshMinutesAndWBSLayouts And Not _EstimateSchemaChanged)
        _EstimateSchemaChanged = False

        _EstimateVersions = CurrentEstimate.GetCollectionOfVersions()

        'Refresh distribution curve on user API side

        Dim dc = DistributionCurves
        Dim users = UserProfiles

        'Fix malfonctionning estimate.DistributionCurves.GetByLinearity. The result was not good because the caches were not updated. 
        _DistributionCurves.Refresh()
        _UserProfiles.Refresh()
    End Sub

    Private Function GetVersion(VersionId As Integer) As IEstimateVersion Implements IEstimate.GetVersion
        Return GetWBSForVersion(VersionId)
    End Function

    Private Sub RecordArticle(task As Ixdaza.UserApi.ITask, lineNr As Integer, databasePath As Integer, databaseSource As String, Optional overwriteIfExist As Boolean = True) Implements IEstimate.RecordArticle
        CurrentEstimate.RecordArticle(task.HexID, lineNr, databasePath, databaseSource, overwriteIfExist, False, False, False, CurrentEstimate.GetAllArticleFields(), False)
    End Sub

    Private Function StoreFileToEstimate(FullPathToFile As String, Optional FileId As String = "", Optional DisplayName As String = "") As String Implements IEstimate.StoreFileToEstimate
        Try
            Dim showableContent As String

            If Not FileId = "" Then
                ' Compliance to minimum length
                FileId = FileId.ToUpper
                Dim bWrongIfFormat As Boolean = False

                If FileId.Length <> 32 Then
                    bWrongIfFormat = True
                Else
                    For i As Integer = 1 To Len(FileId)
                        Select Case FileId.Substring(i - 1, 1)
                            Case "0" To "9"
                            Case "A" To "F"
                            Case Else
                                bWrongIfFormat = True
                        End Select
                    Next
                End If

                If bWrongIfFormat Then
                    Dim text As String = "Error in StoreFileToEstimate: " + String.Format("The ID: {0} must be 32 Hex chars!", FileId)
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("StoreFileToEstimate", String.Format("The ID: {0} must be 32 Hex chars!", FileId), -1)
                    Throw New Ixdaza.UserApi.IxdazaApiException(text, ErrorIDs.CannotStoreFileToEstimateWrongFileId)
                End If

            Else

                Dim strID As String = RandomID()

                ' Should at least exist!
                If Not System.IO.File.Exists(FullPathToFile) Then
                    Dim text As String = "Error in StoreFileToEstimate: " + String.Format("The file: {0} doesn't exist!", FullPathToFile)
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("StoreFileToEstimate", String.Format("The file: {0} doesn't exist!", FullPathToFile), -1)
                    Throw New Ixdaza.UserApi.IxdazaApiException(text, ErrorIDs.CannotStoreFileToEstimateFileDoesntExist)
                End If
                FileId = strID
            End If

            showableContent = QDAPI.CommonFunctions.GetChecksum(FullPathToFile)

            If DisplayName <> "" Then
                showableContent = DisplayName + "|" + showableContent
            Else
                showableContent = Path.GetFileName(FullPathToFile) + "|" + showableContent
            End If

            CurrentEstimate.SaveFileAddedToEstimate("FILES" + FileId, FullPathToFile, showableContent)
            Return FileId

        Catch ex As Exception
            Dim text As String = "Error in StoreFileToEstimate: " + String.Format("Error: {0}!", ex.Message)
            ErrorHandling.SetGlobalErrorMessageIfEmpty("StoreFileToEstimate", String.Format("Error: {0}!", ex.Message), -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(text, ErrorIDs.CannotStoreFileToEstimate, ex)
        End Try
    End Function

    Private Function RandomID() As String
        Dim s As String = Guid.NewGuid.ToString
        s = s.Replace("-", "")
        s = s.Trim()
        Return s.ToUpper
    End Function

    Private Sub ExtractFileFromEstimate(FileId As String, FullPathToFile As String, ReplaceIfExist As Boolean) Implements IEstimate.ExtractFileFromEstimate
        Try

            If Not ReplaceIfExist Then
                If File.Exists(FullPathToFile) Then
                    Dim text As String = "Error in ExtractFileFromEstimate: " + String.Format("The file: {0} already exists!", FullPathToFile)
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractFileFromEstimate", String.Format("The file: {0} already exists!", FullPathToFile), -1)
                    Throw New Ixdaza.UserApi.IxdazaApiException(text, ErrorIDs.CannotExtractFileFromEstimateFileExists)
                End If
            End If

            CurrentEstimate.GetFileAddedFromEstimate("FILES" + FileId, FullPathToFile, ReplaceIfExist)

        Catch ex As Exception
            Dim text As String = "Error in ExtractFileFromEstimate: " + String.Format("Error: {0}!", ex.Message)
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractFileFromEstimate", String.Format("Error: {0}!", ex.Message), -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(text, ErrorIDs.CannotExtractFileFromEstimate, ex)
        End Try
    End Sub

    Private Sub RemoveFileFromEstimate(FileId As String) Implements Ixdaza.UserApi.IEstimate.RemoveFileFromEstimate
        Try
            CurrentEstimate.RemoveFileAddedFromEstimate("FILES" + FileId)
        Catch ex As Exception
            Dim text As String = "Error in RemoveFileFromEstimate: " + String.Format("Error: {0}!", ex.Message)
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveFileFromEstimate", String.Format("Error: {0}!", ex.Message), -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(text, ErrorIDs.CannotRemoveFileFromEstimate, ex)
        End Try
    End Sub

    Private Function GetListOfEmbeddedFiles() As Dictionary(Of String, String) Implements IEstimate.GetListOfEmbeddedFiles
        Try
            Dim fullList As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Dim retList As Dictionary(Of String, String) = CurrentEstimate.GetAllFilesAddedFromEstimate

            For Each kvp As KeyValuePair(Of String, String) In retList
                Dim id As String = ""
                ' 37 first are the relevant chars.
                If kvp.Key.Length = 37 Then
                    id = kvp.Key.Substring(5)
                    Dim strs() As String = Split(kvp.Value, "|")
                    fullList.Add(id, strs(0))
                End If
            Next

            Return fullList
        Catch ex As Exception
            Dim text As String = "Error in GetListOfEmbeddedFiles: " + String.Format("Error: {0}!", ex.Message)
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetListOfEmbeddedFiles", String.Format("Error: {0}!", ex.Message), -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(text, ErrorIDs.CannotGetListOfEmbeddedFiles, ex)
        End Try
    End Function

    ''' <summary>
    ''' To check if the opened estimation has any BOQ data or not
    ''' </summary>
    ''' <returns>
    ''' True-Indicates that there is at least one BOQ line and False-Indicates that there are no BOQ lines
    ''' </returns>
    ''' <remarks></remarks>
    Public Function EstimateHasBOQ() As Boolean Implements ILegacyQdvEstimate.EstimateHasBOQ, IEstimate.HasBoq

        Return CurrentEstimate.WBSFeature

    End Function

    Private Function GetFormatFromFilename(FileName As String) As QDVAPIFunctions.ExportFormat
        Dim Ext As String = Path.GetExtension(FileName).ToLower()
        If Ext = ".xls" Then Return QDVAPIFunctions.ExportFormat.xls
        If Ext = ".xlsx" Then Return QDVAPIFunctions.ExportFormat.xlsx
        Return QDVAPIFunctions.ExportFormat.WrongFormat
    End Function


    Private Function GetReportWorkbook(exportType As QDAPI.IExportType, profileFile As String, customProperties As ReportProperties) As SpreadsheetGear.IWorkbook Implements IEstimate.GetReportWorkbook

        LicenseManager.CheckLicense()

        Dim props As Dictionary(Of String, Object) = Nothing
        If customProperties IsNot Nothing Then
            props = customProperties.ToDictionary()
        End If

        Try
            Return CurrentEstimate._InterfaceFrmEstimate.GetReport(Me.qdvApi, Me.CurrentEstimate, "", profileFile, props, exportType)
        Catch ex As Exception
            Throw New Ixdaza.UserApi.IxdazaApiException(My.Resources.CannotCreateReportProfile + vbCrLf + vbCrLf + ex.Message, ErrorIDs.CannotGetReportWorkbook, ex)
        End Try
    End Function


    ''' <summary>
    ''' Get Active Sheet as Spreadsheetgear WorkBook
    ''' </summary>
    ''' <param name="WithoutHiddenColumns">Return Workbook with/without hidden columns</param>
    ''' <returns>The spreadsheet representation of Active sheet, containing multiple rows and cells based on the Article Grid</returns>
    ''' <remarks></remarks>
    Public Function GetActiveMinuteWorkbook(WithoutHiddenColumns As Boolean) As SpreadsheetGear.IWorkbook Implements ILegacyQdvEstimate.GetActiveMinuteWorkbook, IEstimate.GetActiveMinuteWorkbook

        LicenseManager.CheckLicense()

        If IsNothing(CurrentEstimate._InterfaceFrmEstimate) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetActiveMinuteWorkbook", "Must be called from macros or requests!", -1)
            Return Nothing
        End If

        Try
            Return CurrentEstimate._InterfaceFrmEstimate.GetActiveMinuteWorkbook(WithoutHiddenColumns)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetActiveMinuteWorkbook", "Must be called from macros or requests!" + vbCrLf + vbCrLf + ex.Message, -1)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    '''  To get the definitions of all sets of fields of the estimation
    ''' </summary>
    ''' <returns>
    ''' A table composed of sets of fields' mnemonic code as the key and a SetOfFieldsDefinitions object as the value.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function GetSetOfFieldsInfo() As Dictionary(Of String, Ixdaza.CommonApi.SetOfFieldsInformation) Implements ILegacyQdvEstimate.GetSetOfFieldsInfo, IEstimate.GetSetOfFieldsInfo
        Return MelneRia.MinutesFieldAdmin.GetSetsOfFields(CurrentEstimate)
    End Function

 
    Private Function GetMinutesFieldManager() As IMinutesFieldManager Implements IEstimate.GetMinutesFieldManager
        Return New MelneRia.MinutesFieldAdmin(CurrentEstimate, "")
    End Function

    Private Function GetMinutesFieldManager(setOfFieldsMnemonic As String) As IMinutesFieldManager Implements IEstimate.GetMinutesFieldManager
        Return New MelneRia.MinutesFieldAdmin(CurrentEstimate, setOfFieldsMnemonic)
    End Function

    ''' <summary>
    ''' Returns the code for the type of Ganct of the estimate and the source its commanded
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetGanttMode2() As Ixdaza.UserApi.GanttMode Implements IEstimate.GetGanttMode

        Dim result As Ixdaza.UserApi.GanttMode

        Select Case CurrentEstimate.GanttFeature
            Case -1
                result = Ixdaza.UserApi.GanttMode.GanttControlledOnlyByMinutes
            Case 3
                result = Ixdaza.UserApi.GanttMode.GanttControlledByMinutesAndDatabaseOfEstimate
            Case 2
                result = Ixdaza.UserApi.GanttMode.GanttControlledByWBS
            Case 4
                result = Ixdaza.UserApi.GanttMode.GanttControlledByWBSWithPriorityToMinutes
            Case Else
                result = Ixdaza.UserApi.GanttMode.NoGantt
        End Select

        Return result
    End Function


    ''' <summary>
    ''' To read the information from management and also current version of estimation into QDV
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadFromManagementDatabase2() Implements IEstimate.ReadFromManagementDatabase

        Dim res As Boolean
        Try

            res = CurrentEstimate._InterfaceFrmEstimate.ReadProjectDataFromUserAPI()
        Catch ex As Exception
            Dim ErrMsg As String = My.Resources.CannotReadFromManagement + vbCrLf + vbCrLf + ex.Message
            Dim errNum As Integer = ErrorIDs.CannotReadFromManagementDatabase
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ReadFromManagementDatabase", ErrMsg, -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, errNum, ex)
        End Try

        If res = False Then
            Dim ErrMsg As String = My.Resources.CannotReadFromManagement
            Dim errNum As Integer = ErrorIDs.CannotReadFromManagementDatabase
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ReadFromManagementDatabase", ErrMsg, -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, errNum)
        End If

    End Sub

    ''' <summary>
    ''' To write the information of estimation from project data and also current version of estimation into QDVManagement
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub WriteToManagementDatabase2(Optional ByRef GlobalVariablesInError As List(Of String) = Nothing) Implements IEstimate.WriteToManagementDatabase

        Dim res As Boolean
        Try
            res = CurrentEstimate._InterfaceFrmEstimate.WriteProjectDataFromUserAPI(GlobalVariablesInError)
        Catch ex As Exception
            Dim ErrMsg As String = My.Resources.CannotWriteToManagement + vbCrLf + vbCrLf + ex.Message
            Dim errNum As Integer = ErrorIDs.CannotWriteToManagementDatabase
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteToManagementDatabase", ErrMsg, -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, errNum, ex)
        End Try

        If res = False Then
            Dim ErrMsg As String = My.Resources.CannotWriteToManagement
            Dim errNum As Integer = ErrorIDs.CannotWriteToManagementDatabase
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteToManagementDatabase", ErrMsg, -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, errNum)
        End If

    End Sub


    ''' <summary>
    ''' To Save the current Estimation and all its related versions to a specified path.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveEstimateToDisk2(Optional ByVal FullPath As String = "", Optional ByVal OverwriteExistingFile As Boolean = False) Implements IEstimate.SaveEstimateToDisk
        Try

            If QDAPI.Common.UsageOfAPI = QDAPI.Common.Usage.UsedFromExternalExe AndAlso Not String.IsNullOrEmpty(FullPath) Then
                Throw New InvalidOperationException("You cannot specify a path for saving when you access QDV from an external client via InterfaceQDV.")
            End If

            If FullPath Is Nothing Then FullPath = ""
            If FullPath <> "" AndAlso Not NormalizePath(FullPath) = NormalizePath(CurrentEstimate.RealName) Then
                Throw New InvalidOperationException("You cannot specify a path different than the original path.")
            End If

            ' If the estimate was saved, FullPathToReturn will contain the system/real path of the estimate
            Dim FullPathToReturn = CurrentEstimate.SaveEstimate(FullPath, OverwriteExistingFile, True)
            If IsNothing(FullPathToReturn) Then
                Dim ErrMsg As String = My.Resources.CannotSaveEstimateToDisk
                Dim errNum As Integer = ErrorIDs.CannotSaveEstimateToDisk
                ErrorHandling.SetGlobalErrorMessageIfEmpty("SaveEstimateToDisk", My.Resources.CannotSaveEstimateToDisk, -1)
                Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, errNum)
            End If

        Catch ex As Exception
            Dim ErrMsg As String = My.Resources.CannotSaveEstimateToDisk + vbCrLf + vbCrLf + ex.Message
            Dim errNum As Integer = ErrorIDs.CannotSaveEstimateToDisk
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SaveEstimateToDisk", My.Resources.CannotSaveEstimateToDisk + vbCrLf + vbCrLf + ex.Message, -1)
            Throw New Ixdaza.UserApi.IxdazaApiException(ErrMsg, errNum, ex)
        End Try
    End Sub

    Private Shared Function NormalizePath(path As String) As String
        Return System.IO.Path.GetFullPath(New Uri(path).LocalPath).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar).ToUpperInvariant()
    End Function

    Private Sub Save() Implements IEstimate.Save
        SaveEstimateToDisk2("", True)
    End Sub


    ''' <summary>
    ''' Allow to known if the minutes of the estimate are connected or not to the Management Database.
    ''' </summary>
    ''' <returns>True if the minutes are connected to the Management Database, False if not</returns>
    ''' <remarks></remarks>
    Public Function IsConnectedToManagement() As Boolean Implements ILegacyQdvEstimate.IsConnectedToManagement, IEstimate.IsConnectedToManagement
        Try
            Return CurrentEstimate._InterfaceFrmEstimate.IsConnectedToManagement
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("IsConnectedToManagement", My.Resources.CannotGetFlagIsConnectedToManagement + vbCrLf + vbCrLf + ex.Message, -1)
        End Try
        Return False
    End Function

    Private Sub PushNewVersion(Optional ClosingComment As String = "", Optional OpeningComment As String = "", Optional SaveBoQ As Boolean = True, Optional SaveWordTemplates As Boolean = False) Implements IEstimate.PushNewVersion
        LicenseManager.CheckLicense()

        Dim hasSucceeded As Boolean = False

        Try
            hasSucceeded = CurrentEstimate._InterfaceFrmEstimate.CreateNewVersion(ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)

            Initialize(CurrentEstimate, qdvApi, LicenseManager)
        Catch ex As Exception
            ' Raised when an exception occurs
            Dim errorMessage As String = "Failed to create version: " + ex.Message
            Dim errorId As Integer = 10104
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewVersion", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try

        If Not hasSucceeded Then
            ' Raised when the version creation failed for a reason unknown
            Dim errorMessage As String = "Failed to create version!"
            Dim errorId As Integer = 10105
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewVersion", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorId)
        End If
    End Sub

    Private Sub PushNewProgress(Optional ClosingComment As String = "", Optional OpeningComment As String = "", Optional SaveBoQ As Boolean = True, Optional SaveWordTemplates As Boolean = False) Implements IEstimate.PushNewProgress
        LicenseManager.CheckLicense()

        Dim hasSucceeded As Boolean = False

        Try
            hasSucceeded = CurrentEstimate._InterfaceFrmEstimate.CreateNewProgress(ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)

            Initialize(CurrentEstimate, qdvApi, LicenseManager)
        Catch ex As Exception
            ' Raised when an exception occurs
            Dim errorMessage As String = "Failed to create progress: " + ex.Message
            Dim errorId As Integer = 10106
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewProgress", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try

        If Not hasSucceeded Then
            ' Raised when the progress creation failed for a reason unknown
            Dim errorMessage As String = "Failed to create progress!"
            Dim errorId As Integer = 10107
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewProgress", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorId)
        End If
    End Sub

    Private Sub FreezeCurrentVersion(Optional ClosingComment As String = "") Implements IEstimate.FreezeCurrentVersion
        LicenseManager.CheckLicense()

        Dim hasSucceeded As Boolean = False

        Try
            hasSucceeded = CurrentEstimate._InterfaceFrmEstimate.FreezeVersion(ClosingComment)
        Catch ex As Exception
            ' Raised when an exception occurs
            Dim errorMessage As String = "Failed to freeze current version: " + ex.Message
            Dim errorId As Integer = 10109
            ErrorHandling.SetGlobalErrorMessageIfEmpty("FreezeCurrentVersion", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try

        If Not hasSucceeded Then
            ' Raised when the version freeze failed for a reason unknown
            Dim errorMessage As String = "Failed to freeze current version!"
            Dim errorId As Integer = 10111
            ErrorHandling.SetGlobalErrorMessageIfEmpty("FreezeCurrentVersion", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorId)
        End If

    End Sub

    Private Function IsCurrentVersionFrozen() As Boolean Implements IEstimate.IsCurrentVersionFrozen
        Return CurrentEstimate.VersionFrozen
    End Function


    ''' <obsolete>Use Qdv.UserApi.DistributionCurves.IDistributionCurve.SplitValueAccordingToCurve method instead.</obsolete>
    '''<summary>
    ''' Divide a value according to a given distribution curve
    ''' </summary>
    ''' <param name="value">Value to be divided</param>
    ''' <param name="curveID">Hexid of the desired distribition curve.</param>
    ''' <param name="periodsCount">Number of periods</param>
    ''' <param name="firstPeriodPart">Percentage of value in first period</param>
    ''' <param name="endPeriodPart">Percentage of value in end period</param>
    ''' <param name="curveDoesntExist"> Indicates if given curve doesn't exist</param>
    ''' <remarks>To divide value in function of a given Distribution curve</remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use Qdv.UserApi.DistributionCurves.IDistributionCurve.SplitValueAccordingToCurve method instead.")>
    Private Function SplitValueAccordingToDistributionCurve(value As Double, curveID As String, periodsCount As Integer, firstPeriodPart As Double, endPeriodPart As Double, Optional ByRef curveDoesntExist As Boolean = False) As Double() Implements IEstimate.SplitValueAccordingToDistributionCurve

        If curveID = "" Then curveID = "LINEAR"

        Dim curve = DistributionCurves.GetCurveByMnemonic(curveID)
        If curve Is Nothing Then
            curveDoesntExist = True
            Return Nothing
        End If

        Return curve.SplitValueAccordingToCurve(value, periodsCount, firstPeriodPart, endPeriodPart)
    End Function


    ''' <obsolete>Use Qdv.UserApi.DistributionCurves.IDistributionCurves.Curves property instead.</obsolete>
    '''<summary>
    ''' Retrieve HexIDs of existing distribution Curves
    ''' </summary>
    ''' <returns> Return the list of curves HexIDs</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use Qdv.UserApi.DistributionCurves.IDistributionCurves.Curves property instead.")>
    Private Function GetIDsOfAllDistributionCurves() As List(Of String) Implements IEstimate.GetIDsOfAllDistributionCurves
        Try
            CurrentEstimate.EsClReadCurves.EnsureRepartitionCurvesAreLoaded(CurrentEstimate)
            Return CurrentEstimate.EsClReadCurves.GetMnemonicsOfCurves(CurrentEstimate)

        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            Dim errorId As Integer = 10852
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetIDsOfAllDistributionCurves", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorId, ex)
        End Try
    End Function

    Public Function MacroExists(macroID As String) As Boolean Implements Ixdaza.UserApi.IEstimate.MacroExists
        Return MacroOwner.MacroExists(macroID)
    End Function

    Public Sub GetMacro(macroID As String, savingLocation As String, Optional replace As Boolean = True) Implements IEstimate.GetMacro
        MacroOwner.GetMacroZipFile(macroID, savingLocation, replace)
    End Sub

    Public Sub SaveMacro(macroID As String, sourceLocation As String, Optional displayName As String = "") Implements IEstimate.SaveMacro
        MacroOwner.SaveMacroFromZipFile(macroID, sourceLocation, displayName)
    End Sub

    Public Sub RenameMacro(macroID As String, newMacroName As String) Implements IEstimate.RenameMacro
        MacroOwner.RenameMacro(macroID, newMacroName)
    End Sub

    Public Sub RemoveMacro(macroID As String) Implements IEstimate.RemoveMacro
        MacroOwner.RemoveMacro(macroID)
    End Sub

    ''' <summary>
    ''' Current WBS (<see cref="QDVWBS"/>) (Tasks of a given Estimate / Version)
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentWBS() As QDVWBS
        Get
            Return _CurrentWBS
        End Get
    End Property


    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <param name="FilePath">Path to a QDE file</param>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateFactory.GetEstimate instead. The full code is context.QdvManager.EstimateFactory.GetEstimate(String). 
   ")>
    Public Sub New(FilePath As String)
#Enable Warning BC40000 ' Type or member is obsolete

        Dim qdvApi As QDAPI.Common
        qdvApi = QDAPI.Common.SingleAPI()

        If IsNothing(qdvApi) Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("New", My.Resources.CannotInitializeInterface, -1)
            Return
        End If

        Try
            Dim estimate As QDAPI.Estimate = Nothing
            If Not String.IsNullOrWhiteSpace(FilePath) Then
                estimate = qdvApi.OpenEstimate(FilePath, 1, True, 0, "", "", False)
            End If
            Initialize(estimate, qdvApi, Nothing)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("New", String.Format(My.Resources.CannotOpenEstimate, FilePath) + vbCrLf + vbCrLf + ex.Message, -1)
        End Try

    End Sub

#Disable Warning BC40000 ' Type or member is obsolete
	<Obsolete("Use Qdv.UserApi.IOverhead.GetLockOnWorkbook, Qdv.UserApi.IBoq.GetLockOnWorkbook or Qdv.UserApi.IWbs.GetLockOnWorkbook instead.
    You can obtain these objects from IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
	Public Function GetLockOnWorkbook(WhichWorkbook As SelectWorkbook) As Boolean
#Enable Warning BC40000 ' Type or member is obsolete
		Select Case WhichWorkbook
			Case SelectWorkbook.OverheadWorkbook
				Return CurrentVersion.Overhead.GetLockOnWorkbook()
			Case SelectWorkbook.WBSWorkbook
				Return False
			Case SelectWorkbook.BOQWorkbook
				Return False
            Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbook

                Return False
            Case Else

                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetLockOnWorkbook", "Unknown workbook provided!", -1)
				Return False
		End Select
	End Function


    ''' <summary>
    ''' To release the lock on either WBS workbook or Minutes workbook or BOQ workbook.
    ''' </summary>
    ''' <returns>True if success and False otherwise </returns>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
	<Obsolete("Use Qdv.UserApi.IOverhead.ReleaseLockOnWorkbook, Qdv.UserApi.IBoq.ReleaseLockOnWorkbook or Qdv.UserApi.IWbs.ReleaseLockOnWorkbook instead.
    You can obtain these objects from IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
    Public Function ReleaseLockOnWorkbook(WhichWorkbook As SelectWorkbook) As Boolean
#Enable Warning BC40000 ' Type or member is obsolete
        Select Case WhichWorkbook
            Case SelectWorkbook.OverheadWorkbook
                Return CurrentVersion.Overhead.ReleaseLockOnWorkbook()
            Case SelectWorkbook.WBSWorkbook
                Return False
            Case SelectWorkbook.BOQWorkbook
                Return False
            Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbook
                Return False

            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    '''   A wrapper for Qdv.UserApi.IOverhead.GetWorkbook, Qdv.UserApi.IBoq.GetWorkbook and Qdv.UserApi.IWbs.GetWorkbook depending on the value of the parameter. 
    ''' </summary>
    ''' <param name="WhichWorkbook">Specify which workbook you want: WBS, Minutes or BoQ.</param>
    ''' <returns>The requestedworkbook. For WBS and Minutes, you obtain the original workbook since the class of Qdv.UserApi.IBoq gives you a ready-only copy. We announce to you that the workbook is unlocked by using <see cref="ReleaseLockOnWorkbook"/></returns>
    ''' <remarks>This function is obsoleted. Use Qdv.UserApi.IOverhead.GetWorkbook, Qdv.UserApi.IBoq.GetWorkbook or Qdv.UserApi.IWbs.GetWorkbook instead of your call to this function. </remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IOverhead.GetWorkbook, Qdv.UserApi.IBoq.GetWorkbook or Qdv.UserApi.IWbs.GetWorkbook instead.
    You can obtain these objects from IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
    Public Function GetWorkbook(WhichWorkbook As SelectWorkbook) As SpreadsheetGear.IWorkbook
#Enable Warning BC40000 ' Type or member is obsolete
        Select Case WhichWorkbook
            Case SelectWorkbook.OverheadWorkbook
                Return CurrentVersion.Overhead.GetWorkbook()
            Case SelectWorkbook.WBSWorkbook
                Return Nothing
            Case SelectWorkbook.BOQWorkbook
                Return Nothing
            Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbook
                Return Nothing
            Case Else
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetWorkbook", "Unknown workbook provided!", -1)
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' A wrapper for Qdv.UserApi.IOverhead.GetReadOnlyCopyOfWorkbook, Qdv.UserApi.IBoq.GetReadOnlyCopyOfWorkbook and Qdv.UserApi.IWbs.GetReadOnlyCopyOfWorkbook.
    ''' </summary>
    ''' <param name="WhichWorkbook">Specify which workbook you want: WBS, Minutes or BoQ.</param>
    ''' <param name="UseXLSX">Specify whether you want to obtain the workbook as XLS (97-2003) or XLSX file.</param>
    ''' <param name="VersionIndex">Specify which version you want to obtain the workbook from.</param>
    ''' <param name="KeepProtected">Specify whether the workbook is protected or not. Will work only if the estimate is protected.</param>
    ''' <returns>The ready-only image of the workbook.</returns>
    ''' <remarks>This function is obsoleted. Use Qdv.UserApi.IOverhead.GetReadOnlyCopyOfWorkbook, Qdv.UserApi.IBoq.GetReadOnlyCopyOfWorkbook or Qdv.UserApi.IWbs.GetReadOnlyCopyOfWorkbook instead of your call to this function. 
    ''' You can obtain these objects from IEstimateVersion.Overhead, Boq and Wbs properties.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IOverhead.GetReadOnlyCopyOfWorkbook, Qdv.UserApi.IBoq.GetReadOnlyCopyOfWorkbook or Qdv.UserApi.IWbs.GetReadOnlyCopyOfWorkbook instead.
    You can obtain these objects from IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
    Public Function GetReadOnlyImageOfWorkbook(ByVal WhichWorkbook As SelectWorkbook, Optional UseXLSX As Boolean = False, Optional VersionIndex As Integer = 0, Optional KeepProtected As Boolean = False) As SpreadsheetGear.IWorkbook
#Enable Warning BC40000 ' Type or member is obsolete
        Try

            Dim params As New WorkbookParameters()
            If UseXLSX Then params.FileFormat = WorkbookFileFormat.Xlsx Else params.FileFormat = WorkbookFileFormat.Xls
            params.KeepProtected = KeepProtected
            params.KeepFormulas = True
            params.ShowHeadingsAndGridlines = False

            Select Case WhichWorkbook
                Case SelectWorkbook.OverheadWorkbook
                    Dim version = CurrentVersion

                    If version.Version <> VersionIndex Then version = GetVersion(VersionIndex)

                    Return version.Overhead.GetReadOnlyCopyOfWorkbook(params)
                Case SelectWorkbook.WBSWorkbook
                    Dim version = CurrentVersion

                    If version.Version <> VersionIndex Then version = GetVersion(VersionIndex)

                    Return version.Wbs.GetReadOnlyCopyOfWorkbook(params, Ixdaza.UserApi.WbsSheets.MinutesView, True)
                Case SelectWorkbook.BOQWorkbook
                    Return CType(New Boq(Me.CurrentEstimate, VersionIndex:=VersionIndex, licenseMgr:=Me.LicenseManager), Ixdaza.UserApi.IBoq).GetReadOnlyCopyOfWorkbook(Ixdaza.UserApi.BoqWorkbookType.SimplifiedContentWithoutFormulas, params)
                Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbook
                    Return CType(New Boq(Me.CurrentEstimate, VersionIndex:=VersionIndex, licenseMgr:=Me.LicenseManager), Ixdaza.UserApi.IBoq).GetReadOnlyCopyOfWorkbook(Ixdaza.UserApi.BoqWorkbookType.OriginalContent, params)
                Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbookWithFormulas
                    Return CType(New Boq(Me.CurrentEstimate, VersionIndex:=VersionIndex, licenseMgr:=Me.LicenseManager), Ixdaza.UserApi.IBoq).GetReadOnlyCopyOfWorkbook(Ixdaza.UserApi.BoqWorkbookType.OriginalContentWithFormulas, params)
                Case Else
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("GetReadOnlyImageOfWorkbook", "Unknown workbook provided!", -1)
                    Return Nothing
            End Select
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetReadOnlyImageOfWorkbook", ex.Message, -1)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    '''  clears the contents of a given row in the Minutes
    ''' </summary>
    ''' <param name="LineNumber"> line number to be cleared</param>
    ''' <param name="HexIndex"> HexID of the Hexa ID concerned</param>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IMinute.ClearRowValues instead.")>
    Public Sub ClearRowValues(HexIndex As String, LineNumber As Integer) Implements ILegacyQdvEstimate.ClearRowValues
#Enable Warning BC40000 ' Type or member is obsolete

        CurrentVersionForMicroLang.WbsForMicroLang.ClearRowValues(HexIndex, LineNumber)

    End Sub

    Private Function GetTask(hexId As String) As Ixdaza.UserApi.ITask
        Return WbsInternal.GetTask(hexId)
    End Function

    ''' <summary>
    ''' Returns the code for the type of Ganct of the estimate and the source its commanded
    ''' </summary>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.GetGanttMode instead.")>
    Public Function GetGanttMode() As QDVEstimate.GanttMode
#Enable Warning BC40000 ' Type or member is obsolete

        Select Case CurrentEstimate.GanttFeature
            Case -1
                Return QDVEstimate.GanttMode.GanttControlledOnlyByMinutes
            Case 3
                Return QDVEstimate.GanttMode.GanttControlledByMinutesAndDatabaseOfEstimate
            Case 2
                Return QDVEstimate.GanttMode.GanttControlledByWBS
            Case 4
                Return QDVEstimate.GanttMode.GanttControlledByWBSWithPriorityToMinutes
            Case Else
                Return QDVEstimate.GanttMode.NoGantt
        End Select
    End Function


    ''' <summary>
    ''' Create a workbook based on the given Excel profile.
    ''' </summary>
    ''' <param name="FullPathToProfile">The complete path to the profile used for the export.</param>
    ''' <param name="ProfileInfo">An optional dictionary for information that haven't any place in the estimate (e.g: User name).</param>
    ''' <returns>A workbook generated, filled and calculated</returns>
    ''' <remarks>This function is obsoleted. Now, you can use <see cref="GetReportWorkbook"/> to obtain a workbook. This is a wrapper of this function for backward compatibility.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.GetReportWorkbook instead.")>
    Public Function GetWorkbookFromProfile(FullPathToProfile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing, Optional ExportType As QDVEstimate.ExportType = QDVEstimate.ExportType.WithoutFormulas) As SpreadsheetGear.IWorkbook
#Enable Warning BC40000 ' Type or member is obsolete
        Dim toExport As QDAPI.IExportType = QDAPI.IExportType.RawData
        Select Case ExportType
            Case QDVEstimate.ExportType.WithFormulas
                toExport = QDAPI.IExportType.WithFormulas
            Case QDVEstimate.ExportType.WithoutFormulas
                toExport = QDAPI.IExportType.WithoutFormulas
            Case QDVEstimate.ExportType.RawData
                toExport = QDAPI.IExportType.RawData
            Case Else
                toExport = QDAPI.IExportType.RawData
        End Select

        Return GetWorkbookFromProfile(toExport, FullPathToProfile, ProfileInfo)
    End Function

    ''' <summary>
    ''' Create a workbook based on the given Excel profile.
    ''' </summary>
    ''' <param name="ProfileInfo">An optional dictionary for information that haven't any place in the estimate (e.g: User name).</param>
    ''' <returns>A workbook generated, filled and calculated</returns>
    ''' <remarks>This function is obsoleted. Now, you can use <see cref="GetReportWorkbook"/> to obtain a workbook. This is a wrapper of this function for backward compatibility.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.GetReportWorkbook instead.")>
    Public Function GetWorkbookFromProfile(ExportType As QDAPI.IExportType, FullPathToProfile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing) As SpreadsheetGear.IWorkbook Implements ILegacyQdvEstimate.GetWorkbookFromProfile
#Enable Warning BC40000 ' Type or member is obsolete

        LicenseManager.CheckLicense()

        Try
            Dim props As ReportProperties = Nothing
            If ProfileInfo IsNot Nothing Then
                props = New ReportProperties()
                props.LoadFromDictionary(ProfileInfo)
            End If

            Return GetReportWorkbook(ExportType, FullPathToProfile, props)

        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetWorkbookFromProfile", My.Resources.CannotCreateReportProfile + vbCrLf + vbCrLf + ex.Message, -1)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' This method is deprecated because the call to <see cref="RecordArticle"/>(QDVEstimate,Integer,Integer,String) is replacing it.
    ''' </summary>
    ''' <param name="taskindex">The HexID of the task where you want to register an article</param>
    ''' <param name="linenr">The line where you want to register an article</param>
    ''' <param name="DatabasePath">The database path where will be saved the future article</param>
    ''' <param name="DatabaseSource">The database where will be saved the future article</param>
    ''' <distributions> On the disk, in the same folder that in the user API.</distributions>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.RecordArticle instead.")>
    Public Sub RecordArticle(taskindex As String, linenr As Integer, DatabasePath As Integer, DatabaseSource As String, Optional OverwriteIfExist As Boolean = True) Implements ILegacyQdvEstimate.RecordArticle
#Enable Warning BC40000 ' Type or member is obsolete

        Dim task = GetTask(taskindex)
        If task IsNot Nothing Then
            RecordArticle(task, linenr, DatabasePath, DatabaseSource, OverwriteIfExist)
        End If
    End Sub


    ''' <summary>
    ''' <para>Repaint the current view after having executed the macro.
    ''' And check the datas validity</para>
    ''' </summary>
    ''' <param name="ForceComputeAll">Not supported Old name</param>
    ''' <param name="ForceSynchroManagement">Not supported anymore</param>
    ''' <remarks>This function is deprecated as the call to RepaintCurrentView is replacing it.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.RepaintCurrentView instead.")>
    Public Sub Repaint_Current_View(Optional ForceComputeAll As Integer = 0, Optional ForceSynchroManagement As Integer = 0) Implements ILegacyQdvEstimate.Repaint_Current_View
#Enable Warning BC40000 ' Type or member is obsolete

        RepaintCurrentView()
    End Sub


    ''' <summary>
    ''' <para>Runs an Excel macro stored in the estimate or in a macro file called MacroExcel.xlsm stored in <PathOfEstimation>\Macros\Usermacros\Excel_macros.
    ''' The Excel macro file is stored in the same place that the estimation which means that it should be stored either in <Local UserName>\Documents\Quick.Devis\Data\Estimations, 
    ''' or on Windows XP, in <Local UserName >\Mes Documents\Quick.Devis\Data\Estimations.</para>
    ''' <para>This function is obsoleted. Use Qdv.UserApi.IEstimate.RunExcelMacro instead of your calls to this function.</para>
    '''<para>Note: In Quick.Devis the macro file is named GeneralMacrosExcel.xlsm.</para>
    '''</summary>
    ''' <param name="MacroName">Macro to execute saved in a workbook named MacroExcel saved in <EstimationPath>\Macros\Usermacros\Excel_macros</param>
    ''' <param name="IsStoredToEstimate">Indicates if macro module stored in estimate [1] (Spreadsheetgear is used to run macro) or stored outside estimate (Excel is used to run macro) [0]</param>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.RunExcelMacro instead.")>
    Public Sub RunEXCELMacro(MacroName As String, IsStoredToEstimate As Integer, ByRef e As RunMacroEvent, ByRef context As QDVAPIFunctions.CallingContext)
#Enable Warning BC40000 ' Type or member is obsolete
        RunExcelMacroImpl(MacroName, IsStoredToEstimate <> 0, context)
    End Sub

    Private Sub RunExcelMacro(MacroName As String, IsStoredToEstimate As Integer, ByRef e As MacroExecutionError, context As ICallingContext) Implements IEstimateForMicroLanguage.RunExcelMacro
        RunExcelMacroImpl(MacroName, IsStoredToEstimate <> 0, context)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub ActivateTab(tabIndex As Integer) Implements IEstimateForMicroLanguage.ActivateTab
        CurrentEstimate._InterfaceFrmEstimate.ActivateTheTab(tabIndex)
    End Sub

    Private Shared Sub CopyToLegacyApi(ByVal sourceData As MacroExecutionError, ByRef destinationData As RunMacroEvent)
        destinationData.ErrorMessage = sourceData.ErrorMessage
        destinationData.ErrorNumber = sourceData.ErrorNumber
    End Sub

    Private Shared Function ConvertFromLegacyApi(sourceData As RunMacroEvent) As MacroExecutionError
        Return New MacroExecutionError() With {.ErrorMessage = sourceData.ErrorMessage, .ErrorNumber = sourceData.ErrorNumber}
    End Function

    ''' <summary>
    '''  Run the compiled and saved Qdv macro creating undoable event from <paramref name="MacroName"/>
    ''' </summary>
    ''' <param name="MacroName">Macro to execute (including full path) storing information like copy/paste linked column to do, hidden columns to do</param>
    ''' <param name="e">Arguments used to refine and refresh when required uncondionally</param>
    ''' <param name="context"></param>
    ''' <remarks>This function is obsoleted. Use Qdv.UserApi.IEstimate.RunQdvMacro instead of your calls to this function.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.RunQdvMacro instead.")>
    Public Sub RunQDVMacro(MacroName As String, ByRef e As RunMacroEvent, ByRef context As QDVAPIFunctions.CallingContext)
#Enable Warning BC40000 ' Type or member is obsolete
        Dim convertedArg = ConvertFromLegacyApi(e)
        RunQdvMacro2(MacroName, convertedArg, context)
        CopyToLegacyApi(convertedArg, e)
    End Sub


    ''' <summary>
    ''' Run the QDV request <paramref name="RequestName"/> and <paramref name="ScopeWBS"/>,<paramref name="ScopeDatabaseOfEstimate"/> and <paramref name="ScopeOverheadMinute"/> are not used anymore in OfficeXP's versions
    ''' <para>This function is obsoleted. Use Qdv.UserApi.IEstimate.RunQdvRequest instead of your calls to this function.</para>
    ''' </summary>
    ''' <param name="RequestName">Request to execute (including full path) to access to data</param>
    ''' <param name="e">Arguments used to refine and refresh when required unconditionally</param>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.RunQdvRequest instead.")>
    Public Sub RunQDVRequest(RequestName As String, ScopeWBS As Integer, ScopeDatabaseOfEstimate As Integer, ScopeOverheadMinute As Integer, ByRef e As RunMacroEvent)
#Enable Warning BC40000 ' Type or member is obsolete
        Dim convertedArg = ConvertFromLegacyApi(e)
        RunQdvRequest2(RequestName, ScopeWBS, ScopeDatabaseOfEstimate, ScopeOverheadMinute, convertedArg)
        CopyToLegacyApi(convertedArg, e)
    End Sub


    ''' <summary>
    ''' To read the information from management and also current version of estimation into QDV
    ''' </summary>
    ''' <remarks>This is an alias for <see cref="ReadFromManagementDatabase"/> kept for backward compatibility. You should not invoke this function but the other one instead.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.ReadFromManagementDatabase instead.")>
    Public Function ReadFromManagementDatabase() As Boolean Implements ILegacyQdvEstimate.ReadFromManagementDatabase
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            ReadFromManagementDatabase2()
        Catch e As Ixdaza.UserApi.IxdazaApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ReadFromManagementDatabase", e.Message, -1)
            Return False
        Catch e As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ReadFromManagementDatabase", e.Message, -1)
            Return False
        End Try
        Return True
    End Function

#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.WriteToManagementDatabase instead.")>
    Public Function WriteToManagementDatabase(Optional ByRef GlobalVariablesInError As List(Of String) = Nothing) As Boolean Implements ILegacyQdvEstimate.WriteToManagementDatabase
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            WriteToManagementDatabase2(GlobalVariablesInError)
        Catch e As Ixdaza.UserApi.IxdazaApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteToManagementDatabase", e.Message, -1)
            Return False
        Catch e As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("WriteToManagementDatabase", e.Message, -1)
            Return False
        End Try
        Return True
    End Function

#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.SaveEstimateToDisk instead.")>
    Public Function SaveEstimateToDisk(Optional ByRef FullPath As String = "", Optional OverwriteExistingFile As Boolean = False) As Boolean Implements ILegacyQdvEstimate.SaveEstimateToDisk
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            SaveEstimateToDisk2(FullPath, OverwriteExistingFile)
        Catch e As Ixdaza.UserApi.IxdazaApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SaveEstimateToDisk", e.Message, -1)
            Return False
        Catch e As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SaveEstimateToDisk", e.Message, -1)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Store a file to be saved without any preparation of the code. SuggestedFileName can be decided to be exposed to the end-user.
    ''' </summary>
    ''' <param name="FullPathToFile">Includes information about the file, including name. Path is not kept.</param>
    ''' <param name="PassedID">If empty, an ID will be created randomly. Otherwise, checks of pattern is performed, though it doesn't mean that it's not re-used.</param>
    ''' <param name="DisplayName">To display another name than the real name of the file.</param>
    ''' <param name="ErrorNumber">Trace back under IS error code</param>
    ''' <param name="ErrorMessage">Clarify the type of the errror</param>
    ''' <returns> The ID of file created (Either the passed one (or created randomly). A message desribiing the problem when there is one</returns>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.StoreFileToEstimate instead.")>
    Public Function StoreFileToEstimate(FullPathToFile As String, Optional PassedID As String = "", Optional DisplayName As String = "", Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As String Implements ILegacyQdvEstimate.StoreFileToEstimate
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            Return StoreFileToEstimate(FullPathToFile, PassedID, DisplayName)
        Catch e As Ixdaza.UserApi.IxdazaApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("StoreFileToEstimate", e.Message, -1)
            Return ""
        Catch e As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("StoreFileToEstimate", e.Message, -1)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Extract file according to the path passed in parameter. Replace has to be set to true to replace file if already exist.
    ''' </summary>
    ''' <param name="IDofFile">The file id, in hexadecimal code.</param>
    ''' <param name="FullPathToFile">file path</param>
    ''' <param name="ReplaceIfExist">replace if exist</param>
    ''' <param name="ErrorMessage">Clarify the type of the error</param>
    ''' <returns>0 if no problem, >0 if problem</returns>
    ''' <remarks>Extract a file from an estimate. And it saved it where you decide.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.ExtractFileFromEstimate instead.")>
    Public Function ExtractFileFromEstimate(IDofFile As String, FullPathToFile As String, ReplaceIfExist As Boolean, Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvEstimate.ExtractFileFromEstimate
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            ExtractFileFromEstimate(IDofFile, FullPathToFile, ReplaceIfExist)
        Catch ex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractFileFromEstimate", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractFileFromEstimate", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Remove a file from an estimate.
    ''' </summary>
    ''' <param name="IDofFile">IDofFile</param>
    ''' <param name="ErrorMessage">Clarify the type of the errror</param>
    ''' <returns>0 if no problem, >0 if problem</returns>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.RemoveFileFromEstimate instead.")>
    Public Function RemoveFileFromEstimate(IDofFile As String, Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvEstimate.RemoveFileFromEstimate
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            RemoveFileFromEstimate(IDofFile)
        Catch ex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveFileFromEstimate", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveFileFromEstimate", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Get a table on the current estimate of all files added from Outside Estimate
    ''' </summary>
    ''' <returns>A dictionary of files id and display</returns>
    ''' <param name="ErrorNumber">Trace back under IS error code</param>
    ''' <param name="ErrorMessage">Clarify the type of the errror</param>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.GetListOfEmbeddedFiles instead.")>
    Public Function GetListOfEmbeddedFiles(Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Dictionary(Of String, String) Implements ILegacyQdvEstimate.GetListOfEmbeddedFiles
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            Return GetListOfEmbeddedFiles()
        Catch ex As Ixdaza.UserApi.IxdazaApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetListOfEmbeddedFiles", ErrorMessage, -1)
            ErrorNumber = ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetListOfEmbeddedFiles", ErrorMessage, -1)
            ErrorNumber = -1
        End Try
        Return Nothing
    End Function


    ''' <summary>
    '''  This function is obsoleted. Use Qdv.UserApi.IEstimateVersion.ComputeAll instead of your calls to this function.
    ''' </summary>
    ''' <param name="ForceComputeAll">If equals to 1 then compute formula even if already computed</param>
    ''' <param name="ForceSynchroManagement">If equals to 1 then force to copy everything to management (requires ForceComputeAll = 1)</param>
    ''' <remarks>Allow to apply quantities and compute all</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.ComputeAll instead.")>
    Public Sub ComputeAll(Optional ByVal ForceComputeAll As Integer = 0, Optional ByVal ForceSynchroManagement As Integer = 0) Implements ILegacyQdvEstimate.ComputeAll
#Enable Warning BC40000 ' Type or member is obsolete
        CurrentVersionForMicroLang.ComputeAllForMicroLang(ForceComputeAll, ForceSynchroManagement)
    End Sub

    ''' <summary>
    '''  This function is obsoleted. Use Qdv.UserApi.IEstimateVersion.ComputeCostsOnly instead of your calls to this function.
    ''' </summary>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.ComputeCostsOnly instead.")>
    Public Sub ComputeCostsOnly() Implements ILegacyQdvEstimate.ComputeCostsOnly
#Enable Warning BC40000 ' Type or member is obsolete
        CurrentVersionForMicroLang.ComputeCostsOnlyForMicroLang()
    End Sub


    ''' <summary>
    ''' Used if you need to change the calculation mode runtime.
    ''' This function is obsoleted. Use Qdv.UserApi.IEstimateVersion.SetCalculationMode instead of your calls to this function.
    ''' </summary>
    ''' <param name="CalculationMode">Value which represent a mode mnemonic : CalculationMode.MINUTES,  CalculationMode.WBS or  CalculationMode.UNSPECIFIED</param>
    ''' <param name="RestoreWhat"> Value which represent a restore mnemonic: RestoreWhatOnCalculationChange.ALL_FIELDS, RestoreWhatOnCalculationChange.HIDDEN_FIELDS, RestoreWhatOnCalculationChange.NO_FIELDS </param>
    ''' <remarks>For example if you want to change current calculation mode from WBS to minutes, fields of WBS concerned by the change and that are set in activated minutes will be passed to hidden.
    ''' On the contrary, if you change the calculation mode from minutes to WBS, fields of WBS concerned by the change and that are set in activated minutes will be passed to shown.
    ''' For that you must pass the value RestoreWhatOnCalculationChange.HIDDEN_FIELDS to the parametter RestoreWhat </remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetCalculationMode instead.")>
    Public Sub ChangeCalculationMode(CalculationMode As QDVAPIFunctions.CalculationMode, RestoreWhat As QDVAPIFunctions.RestoreWhatOnCalculationChange) Implements ILegacyQdvEstimate.ChangeCalculationMode
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            Me.CurrentVersion.SetCalculationMode(Converter.ConvertEnumByName(Of Ixdaza.UserApi.CalculationMode)(CalculationMode), Converter.ConvertEnumByName(Of Ixdaza.UserApi.RestoreWhatOnCalculationChange)(RestoreWhat))
        Catch ex As QdvApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ChangeCalculationMode", ex.Message, -1)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ChangeCalculationMode", ex.Message, -1)
        End Try

    End Sub


    ''' <summary>
    ''' To update sales and gross margin based on selling prices of estimation.
    ''' This function is obsoleted. Use Qdv.UserApi.IEstimateVersion.ForceSellingPrices instead of your calls to this function.
    ''' </summary>
    ''' <param name="MustForceWhat">
    ''' Define if we should force selling prices of BoQ and Minute or only one of them. 
    ''' Instead of passed value as argument, this function will return value which takes one of three states 
    ''' (MustForceWhat.BOQ_AND_MINUTE, MustForceWhat.BOQ_ONLY, MustForceWhat.MINUTE_ONLY)
    ''' </param>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.ForceSellingPrices instead.")>
    Public Sub ForceSellingPrices(MustForceWhat As QDVAPIFunctions.MustForceWhat) Implements ILegacyQdvEstimate.ForceSellingPrices
#Enable Warning BC40000 ' Type or member is obsolete
        CurrentVersionForMicroLang.ForceSellingPricesForMicroLang(CInt(MustForceWhat))
    End Sub

    ''' <summary>
    ''' Legacy call to the nomenclature module of QDV. Sadly not yet available in API
    ''' </summary>
    ''' <param name="GroupBy">Define the columns against which you want to group the values in nomenclatures.</param>
    ''' <param name="SortBy">Define the columns against which you want to sort the values in nomenclatures.</param>
    ''' <param name="MnemonicsOfFields">List of column IDs to be shown in the nomelanture, if missing, then the content of the needed GLV and the cost of articles</param>
    ''' <param name="Filter">Value which represent a mode mnemonic : NomenclatureFilterIDs.ALL, NomenclatureFilterIDs.ARTICLES_WITH_COST_AND_QUANTITY, NomenclatureFilterIDs.ARTICLES_WITH_QUANTITY, NomenclatureFilterIDs.ARTICLES_WITH_COST, NomenclatureFilterIDs.ARTICLES_WITHOUT_COST_NOR_QUANTITY</param>
    ''' <param name="Color">Value which represents the output wanted for the nomenclature : NomenclatureColorMarking.NONE, CL_QDV_NO_COLOR, NomenclatureColorMarking.MARKED_AREAS, CL_QDV_COLOR_USED_ARTICLE, NomenclatureColorMarking.BACKGROUND_ONLY, CL_QDV_ONLY_BACKGROUND, NomenclatureColorMarking.CHARACTERS_ONLY, CL_QDV_ONLY_CHARACTERS, NomenclatureColorMarking.ALL_COLORS, NomenclatureColorMarking.DEFAULT</param>
    ''' <param name="Mode">Value to know if you want items in multiple column, or not. It is also possible to give articles in groupes of identical articles. Value can be : NomenclatureModeIds.NORMALROWS, NomenclatureModeIds.GROUPED_ROWS, NomenclatureModeIds.MULTIPLE_COL, NomenclatureModeIds.MULTIPLE_COL_GROUPED_ROWS</param>
    ''' <param name="Scope">Control scope of the wbs to retrieve the list of items need to be included (It is a string composed of 000 or 001 or 011). If missing, use scope from  the same of  sheet</param>
    ''' <param name="IncludeOverheadMinute">If true include items on overhead minute</param>
    ''' <param name="WithFormulas">True if we need to convert GLV to Formula (Formulas)</param>
    ''' <param name="FontName">The font of items extrated to the nomenclature</param>
    ''' <param name="FontSize">The font size of items extrated to the nomenclature</param>
    ''' <param name="ShowGridLines">True if we need to show gradlines</param>
    ''' <param name="HeadColor">The color of headers (For example 65535 represents Yellow). Empty for the same as spreadsheet</param>
    ''' <param name="VersionIndex">-1 to extract distinct from all versions (if user select version tab)</param>
    ''' <returns>The IWorkbook instance (or nothing if error) containing the resulting nomenclatures </returns>
    ''' <remarks>Return instance of nomenclatures workbook checked, filtered and assembled with quantities</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.GetNomenclaturesWorkbook instead.")>
    Public Function GetNomenclaturesWorkbook(
                                            GroupBy As String,
                                            SortBy As String,
                                            Optional MnemonicsOfFields As List(Of String) = Nothing,
                                            Optional Filter As QDVAPIFunctions.NomenclatureFilterIDs = QDVAPIFunctions.NomenclatureFilterIDs.ArticlesWithCostAndQuantity,
                                            Optional Color As QDVAPIFunctions.NomenclatureColorMarking = QDVAPIFunctions.NomenclatureColorMarking.AllColors,
                                            Optional Mode As QDVAPIFunctions.NomenclatureModeIds = QDVAPIFunctions.NomenclatureModeIds.GroupedRows,
                                            Optional Scope As String = "001000000000000000000000",
                                            Optional IncludeOverheadMinute As Boolean = False,
                                            Optional WithFormulas As Boolean = False,
                                            Optional FontName As String = "Calibri", Optional FontSize As Integer = 11,
                                            Optional ShowGridLines As Boolean = True, Optional HeadColor As Integer = 13619151,
                                            Optional VersionIndex As Integer = 0
                                            ) As SpreadsheetGear.IWorkbook Implements ILegacyQdvEstimate.GetNomenclaturesWorkbook
#Enable Warning BC40000 ' Type or member is obsolete
        Try
            Dim ver = CurrentVersion
            If ver.Version <> VersionIndex Then ver = GetVersion(VersionIndex)

            Dim props As New Ixdaza.UserApi.NomenclaturesProperties()
            props.Color = Converter.ConvertEnumByName(Of Ixdaza.UserApi.NomenclatureColorMarking)(Color)
            props.Filter = Converter.ConvertEnumByName(Of Ixdaza.UserApi.NomenclatureFilterType)(Filter)
            props.GroupBy = GroupBy
            props.IncludedColumns = MnemonicsOfFields
            props.IncludeOverheadMinute = IncludeOverheadMinute
            props.Mode = Converter.ConvertEnumByName(Of Ixdaza.UserApi.NomenclatureMode)(Mode)
            props.SortBy = SortBy

            Return ver.Nomenclatures.GetWorkbook(props, Scope, WithFormulas, FontName, FontSize, ShowGridLines, HeadColor)
        Catch ex As Ixdaza.UserApi.IxdazaApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetNomenclaturesWorkbook", ex.Message, -1)
            Return Nothing
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetNomenclaturesWorkbook", ex.Message, -1)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Release locks fro workbooks
    ''' This function is obsoleted. Use Qdv.UserApi.IEstimateVersion.ReleaseLocksOnAllWorkbooks instead of your calls to this function.
    ''' </summary>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.ReleaseLocksOnAllWorkbooks instead.")>
    Public Sub ReleaseLocksOnAllWorkbooks() Implements ILegacyQdvEstimate.ReleaseLocksOnAllWorkbooks
#Enable Warning BC40000 ' Type or member is obsolete
        CurrentVersion.ReleaseLocksOnAllWorkbooks()
    End Sub

    ''' <summary>
    ''' Get Tools for Specifications sheet reading/writing
    ''' This function is obsoleted. Use Qdv.UserApi.IEstimateVersion.GetAnalyticReportingTools instead of your calls to this function.
    ''' </summary>
    ''' <param name="Version">0 - current version</param>
    ''' <returns>A class usable to manage analytic specifications sheets. For Examples of use, see: <see cref="Qdv.UserApi.Reporting.IAnalyticReportingTools"/></returns>
    ''' <remarks>This function is obsoleted. Please consult Qdv.UserApi.Reporting.IAnalyticReportingTools for more details. Description of columns is stored in Profiles.GlobalJson.</remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.GetAnalyticReportingTools instead.")>
    Public Function AnalyticReportingTools(Optional Version As Integer = 0) As AnalyticReporting
#Enable Warning BC40000 ' Type or member is obsolete
        Dim ver = CurrentVersion
        If ver.Version <> Version Then ver = GetVersion(Version)
        Return TryCast(ver.GetAnalyticReportingTools(), AnalyticReporting)
    End Function


    ''' <summary>
    ''' Return the wbs from the version number
    ''' This function is obsoleted. Use Qdv.UserApi.IEstimate.GetVersion instead of your calls to this function.
    ''' </summary>
    ''' <returns>The related WBS</returns>
    ''' <param name="VersionID"></param>
    ''' <remarks></remarks>
#Disable Warning BC40000 ' Type or member is obsolete
    <Obsolete("Use Qdv.UserApi.IEstimate.GetVersion instead.")>
    Public Function GetWBSForVersion(VersionID As Integer) As QDVWBS
#Enable Warning BC40000 ' Type or member is obsolete
        Dim wbsForVersion As New QDVWBS(Me, LicenseManager) With {._underlyingEstimate = CurrentEstimate, .Version = VersionID}
        wbsForVersion.RefreshAll(False)

        Return wbsForVersion
    End Function

End Class
