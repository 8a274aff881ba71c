Imports System.Data
Imports System.Data.SQLite
Imports System.Globalization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Information (settings of the estimate, table GlobalOptions)"

        ' The information of the estimate: key = profile & "|" & upper-case label.
        Private ReadOnly _Information As New Dictionary(Of String, KeyValuePair(Of Double, String))

        ''' <summary>The profile the per-profile settings belong to (the global variable SYS_ProfileID).</summary>
        Friend Function CurrentProfileID() As String
            Dim id As String = ""
            If _GlobalVars IsNot Nothing Then
                Dim row = _GlobalVars.Rows.Find("SYS_ProfileID")
                If row IsNot Nothing Then id = CStr(row("StringValue"))
            End If
            If id = "" Then id = "Admin"
            Return id
        End Function

        Private Shared Function InformationKey(profile As String, label As String) As String
            Return profile & "|" & label.ToUpperInvariant()
        End Function

        ''' <summary>Reads every setting of the estimate into memory.</summary>
        Private Sub LoadInformation()
            _Information.Clear()
            Using dt = GetDataTable("SELECT Profile, OptionLabel, OptionText, OptionValue FROM GlobalOptions")
                For Each row As DataRow In dt.Rows
                    _Information(InformationKey(CStr(row("Profile")), CStr(row("OptionLabel")))) =
                        New KeyValuePair(Of Double, String)(CDbl(row("OptionValue")), CStr(row("OptionText")))
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Writes a setting of the estimate: a number (Value) and a text (isValue) under a label. With
        ''' ForCurrentProfile the setting belongs to the current user profile only. TransactionHasBegun
        ''' tells that the caller's transaction is pending (no transaction of its own is opened).
        ''' </summary>
        Public Sub SetInformation(Label As String, Optional Value As Double = 0, Optional isValue As String = "", Optional ForCurrentProfile As Boolean = False, Optional TransactionHasBegun As Boolean = False)
            Dim profile As String = If(ForCurrentProfile, CurrentProfileID(), "")
            Dim upperLabel As String = Label.ToUpperInvariant()
            Dim owned = If(TransactionHasBegun, False, BeginOwnTransaction())
            Try
                ExecSql("INSERT OR REPLACE INTO GlobalOptions (Profile, OptionLabel, OptionText, OptionValue) VALUES (@Profile, @Label, @Text, @Value)",
                        P("@Profile", profile), P("@Label", upperLabel), P("@Text", If(isValue, "")), P("@Value", Value))
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            _Information(InformationKey(profile, upperLabel)) = New KeyValuePair(Of Double, String)(Value, If(isValue, ""))
            mustrecord = True
        End Sub

        Private Function FindInformation(label As String, forCurrentProfile As Boolean, ByRef found As KeyValuePair(Of Double, String)) As Boolean
            If forCurrentProfile AndAlso _Information.TryGetValue(InformationKey(CurrentProfileID(), label), found) Then Return True
            Return _Information.TryGetValue(InformationKey("", label), found)
        End Function

        ''' <summary>The number of a setting (0 when it was never written). Per profile, the file-wide value stands in for a missing one.</summary>
        Public Function GetInformationValue(Label As String, Optional ForCurrentProfile As Boolean = False) As Double
            Dim found As KeyValuePair(Of Double, String)
            If FindInformation(Label, ForCurrentProfile, found) Then Return found.Key
            Return 0
        End Function

        ''' <summary>The text of a setting ("" when it was never written).</summary>
        Public Function GetInformationText(Label As String, Optional ForCurrentProfile As Boolean = False) As String
            Dim found As KeyValuePair(Of Double, String)
            If FindInformation(Label, ForCurrentProfile, found) Then Return found.Value
            Return ""
        End Function

        ''' <summary>True when the setting was written.</summary>
        Public Function InformationExists(Label As String, Optional ForCurrentProfile As Boolean = False) As Boolean
            Dim found As KeyValuePair(Of Double, String)
            Return FindInformation(Label, ForCurrentProfile, found)
        End Function

        Private Function InformationFlag(label As String) As Boolean
            Return GetInformationValue(label) <> 0
        End Function

        Private Sub SetInformationFlag(label As String, value As Boolean)
            SetInformation(label, If(value, -1, 0), "")
        End Sub

#End Region

#Region "Options, profile and sharing"

        Private _EditingOptions As New clEditingOptions
        Private _CalculationFlags As New clCalculationFlags
        Private _DisplayOptions As New clDisplayOptions
        Private _SecurityOptions As New clSecurityOptions

        ''' <summary>Reads the options of the estimate (editing, calculation, display, security) from its information.</summary>
        Private Sub LoadOptions()
            _EditingOptions.FromStorageString(GetInformationText("#EditingOptions#"))
            _CalculationFlags.FromStorageString(GetInformationText("#CalculationFlags#"))
            _DisplayOptions.FromStorageString(GetInformationText("#DisplayOptions#"))
            _SecurityOptions.FromStorageString(GetInformationText("#SecurityOptions#"))
            ' A changed flag is written at once.
            _EditingOptions.OnChanged = Sub() SetInformation("#EditingOptions#", 0, _EditingOptions.ToStorageString())
            _CalculationFlags.OnChanged = Sub() SetInformation("#CalculationFlags#", 0, _CalculationFlags.ToStorageString())
            _DisplayOptions.OnChanged = Sub() SetInformation("#DisplayOptions#", 0, _DisplayOptions.ToStorageString())
            _SecurityOptions.OnChanged = Sub() SetInformation("#SecurityOptions#", 0, _SecurityOptions.ToStorageString())
        End Sub

        ''' <summary>Writes the options of the estimate into its information.</summary>
        Friend Sub StoreOptions()
            SetInformation("#EditingOptions#", 0, _EditingOptions.ToStorageString())
            SetInformation("#CalculationFlags#", 0, _CalculationFlags.ToStorageString())
            SetInformation("#DisplayOptions#", 0, _DisplayOptions.ToStorageString())
            SetInformation("#SecurityOptions#", 0, _SecurityOptions.ToStorageString())
        End Sub

        ''' <summary>What the user may edit in this estimate.</summary>
        Public ReadOnly Property EditingOptions As clEditingOptions
            Get
                Return _EditingOptions
            End Get
        End Property

        ''' <summary>How this estimate is calculated.</summary>
        Public ReadOnly Property CalculationFlags As clCalculationFlags
            Get
                Return _CalculationFlags
            End Get
        End Property

        ''' <summary>How this estimate is shown.</summary>
        Public ReadOnly Property DisplayOptions As clDisplayOptions
            Get
                Return _DisplayOptions
            End Get
        End Property

        ''' <summary>What the profiles of this estimate may see.</summary>
        Public ReadOnly Property SecurityOptions As clSecurityOptions
            Get
                Return _SecurityOptions
            End Get
        End Property

        Private _UserProfile As UserProfile

        ''' <summary>
        ''' The profile the estimate is worked with: the one the window selected or, for an estimate opened without it
        ''' (user API, outside programs), the profile chosen without a prompt (DefaultProfileID, else Admin).
        ''' </summary>
        Public Property UserProfile As UserProfile
            Get
                If _UserProfile Is Nothing Then _UserProfile = New UserProfile(If(DefaultProfileID <> "", DefaultProfileID, "Admin"), Me, True)
                Return _UserProfile
            End Get
            Set(value As UserProfile)
                _UserProfile = value
            End Set
        End Property

        ''' <summary>The profile chosen without a prompt when the estimate is opened ("" = none).</summary>
        Public Property DefaultProfileID As String
            Get
                Return GetInformationText("DefaultProfileID")
            End Get
            Set(value As String)
                SetInformation("DefaultProfileID", 0, If(value, ""))
            End Set
        End Property

        ''' <summary>
        ''' In a shared (child) estimate, the owner path of its user, ending with "\" (for example
        ''' "Parent\Child\"). "" in an estimate that is not a child.
        ''' </summary>
        Public Property UserPath As String
            Get
                Return GetInformationText("UserPath")
            End Get
            Set(value As String)
                SetInformation("UserPath", 0, If(value, ""))
            End Set
        End Property

        ''' <summary>True when a child estimate shows the full content of its parent (and in an estimate that never set it: no child).</summary>
        Public Property Transparency As Boolean
            Get
                If Not InformationExists("Transparency") Then Return True
                Return InformationFlag("Transparency")
            End Get
            Set(value As Boolean)
                SetInformationFlag("Transparency", value)
            End Set
        End Property

        ''' <summary>The IDIQ mode of the estimate.</summary>
        Public Property IdiqMode As IdiqModeKind
            Get
                Return CType(CInt(GetInformationValue("IdiqMode")), IdiqModeKind)
            End Get
            Set(value As IdiqModeKind)
                SetInformation("IdiqMode", CInt(value), "")
            End Set
        End Property

        ''' <summary>True when the estimate has the WBS feature (a separate WBS beside the BoQ).</summary>
        Public Property WBSFeature As Boolean
            Get
                Return InformationFlag("WBSFeature")
            End Get
            Set(value As Boolean)
                SetInformationFlag("WBSFeature", value)
            End Set
        End Property

        ''' <summary>True when the estimate is driven by the workflow of the project management.</summary>
        Public Property WorkFlowControlled As Boolean
            Get
                Return InformationFlag("WorkFlowControlled")
            End Get
            Set(value As Boolean)
                SetInformationFlag("WorkFlowControlled", value)
            End Set
        End Property

        ''' <summary>True when this child estimate is registered in the project management.</summary>
        Public Property ChildIsRegistered As Boolean
            Get
                Return InformationFlag("ChildIsRegistered")
            End Get
            Set(value As Boolean)
                SetInformationFlag("ChildIsRegistered", value)
            End Set
        End Property

        ''' <summary>Set when the link of the estimate to the project management was broken in this session.</summary>
        Public Property DisconnectedFromPM As Boolean

        ''' <summary>The deepest nesting of sets the minutes show as normal (deeper ones are marked).</summary>
        Public ReadOnly Property MaxDepth As Integer
            Get
                Return 8
            End Get
        End Property

        ''' <summary>The project the estimate is linked to: ProjectSource -1 = none.</summary>
        Public Sub GetProjectInfo(ByRef ProjectSource As Integer, ByRef MgmtDatabase As String, ByRef ProjectID As String)
            If InformationExists("ProjectSource") Then
                ProjectSource = CInt(GetInformationValue("ProjectSource"))
            Else
                ProjectSource = -1
            End If
            MgmtDatabase = GetInformationText("ProjectMgmtDatabase")
            ProjectID = GetInformationText("ProjectID")
        End Sub

        ''' <summary>Links the estimate to a project (ProjectSource -1 = no link).</summary>
        Public Sub StoreProjectInfo(ProjectSource As Integer, MgmtDatabase As String, ProjectID As String, Optional MarkAsChanged As Boolean = True)
            SetInformation("ProjectSource", ProjectSource, "")
            SetInformation("ProjectMgmtDatabase", 0, If(MgmtDatabase, ""))
            SetInformation("ProjectID", 0, If(ProjectID, ""))
            If Not MarkAsChanged Then mustrecord = False
        End Sub

        ''' <summary>When the project data is exchanged with the project management.</summary>
        Public Sub GetProjectSettings(ByRef Enabled As Boolean, ByRef WhenMenuButtonClicked As Boolean, ByRef WhenCalculating As Boolean, ByRef WhenSaving As Boolean)
            Enabled = InformationFlag("ProjectHandlingEnabled")
            WhenMenuButtonClicked = InformationFlag("ProjectHandlingWhenMenuButtonClicked")
            WhenCalculating = InformationFlag("ProjectHandlingWhenCalculating")
            WhenSaving = InformationFlag("ProjectHandlingWhenSaving")
        End Sub

        Public Sub StoreProjectSettings(Enabled As Boolean, WhenMenuButtonClicked As Boolean, WhenCalculating As Boolean, WhenSaving As Boolean)
            SetInformationFlag("ProjectHandlingEnabled", Enabled)
            SetInformationFlag("ProjectHandlingWhenMenuButtonClicked", WhenMenuButtonClicked)
            SetInformationFlag("ProjectHandlingWhenCalculating", WhenCalculating)
            SetInformationFlag("ProjectHandlingWhenSaving", WhenSaving)
        End Sub

#End Region

#Region "Roundings"

        ''' <summary>The roundings of the estimate (defaults: 2 decimals everywhere, no proportional rounding).</summary>
        Public Function GetRoundingLevels() As RoundingsStruc
            Dim result As New RoundingsStruc
            result.RoundingDecimalsInBoQ = CInt(If(InformationExists("RoundingDecimalsInBoQ"), GetInformationValue("RoundingDecimalsInBoQ"), 2))
            result.ShownDecimalsInBoQ = CInt(If(InformationExists("ShownDecimalsInBoQ"), GetInformationValue("ShownDecimalsInBoQ"), 2))
            result.RoundingDecimalsInDetail = CInt(If(InformationExists("RoundingDecimalsInDetail"), GetInformationValue("RoundingDecimalsInDetail"), 2))
            result.ShownDecimalsInDetail = CInt(If(InformationExists("ShownDecimalsInDetail"), GetInformationValue("ShownDecimalsInDetail"), 2))
            result.NoRoundInMinutes = InformationFlag("NoRoundInMinutes")
            result.ProportionalRounding = InformationFlag("ProportionalRounding")
            ReDim result.ProportionalRoundings(9)
            Dim stored() As String = GetInformationText("ProportionalRoundings").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            For i As Integer = 0 To 9
                Dim value As Integer
                If i < stored.Length AndAlso Integer.TryParse(stored(i), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then
                    result.ProportionalRoundings(i) = value
                Else
                    result.ProportionalRoundings(i) = 2
                End If
            Next
            Return result
        End Function

        Public Sub SetRoundingLevels(Roundings As RoundingsStruc)
            SetInformation("RoundingDecimalsInBoQ", Roundings.RoundingDecimalsInBoQ, "")
            SetInformation("ShownDecimalsInBoQ", Roundings.ShownDecimalsInBoQ, "")
            SetInformation("RoundingDecimalsInDetail", Roundings.RoundingDecimalsInDetail, "")
            SetInformation("ShownDecimalsInDetail", Roundings.ShownDecimalsInDetail, "")
            SetInformationFlag("NoRoundInMinutes", Roundings.NoRoundInMinutes)
            SetInformationFlag("ProportionalRounding", Roundings.ProportionalRounding)
            If Roundings.ProportionalRoundings IsNot Nothing Then
                SetInformation("ProportionalRoundings", 0, String.Join(";", Roundings.ProportionalRoundings.Select(Function(v) v.ToString(CultureInfo.InvariantCulture))))
            End If
        End Sub

#End Region

    End Class

End Namespace
