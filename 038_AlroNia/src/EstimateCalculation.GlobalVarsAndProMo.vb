' Keeps an estimate's global variables in step with other data and with the ProMo management
' server. The overhead workbook's output names are written into the GlobalVars table, and variable
' values are pushed into a ProMo project's fields. Computed totals are checked against the
' overhead summary sheet, which can trigger a cleanup and a fresh ComputeAll. Child estimates are
' created, deleted, locked and read through the IPMEstimateWorkflow interface, but only when Mgmt
' is a ProMoManagement. All of this works through the shared estimate, Mgmt and ProjectID members
' of the class.
Imports System.Data.SQLite
Imports LorsaTro.ManagementBridge
Partial Public Class EstimateCalculation

    ''' <summary>
    ''' Écrit toutes les variables globales dans le fichier
    ''' Met à jour les variables globales en lecture seule
    ''' </summary>
    ''' <returns>True si il y a eu des changements dans le fichier, sinon false</returns>
    ''' <remarks></remarks>
    Public Function WriteGlobalVars(Optional ByVal ShowMessages As Boolean = True, _
                                    Optional ByVal SettingOfCalculationFlags As Boolean = True, _
                                    Optional ByVal ErrorGlobalVars As List(Of String) = Nothing) As Boolean

        ' The record, repaint and recalc flags are saved here and put back just before the return,
        ' so the writes below leave them as they were. If an exception escapes the loop, they are
        ' not restored.
        Dim mustrecord As Boolean = estimate.mustrecord
        Dim reportMustRepaint As Boolean = estimate.MustRepaintReport
        Dim reportMustRecalc As Boolean = estimate.MustRecalcReport

        Dim ProMoVariablesBitOfTrue As New List(Of String)
        Dim wb As SpreadsheetGear.IWorkbook = estimate.GetOverheadWorkbook
        Dim gvdt As DataTable = estimate.GlobalVars
        Dim IsThereChanges As Boolean = False
        ' Once the user picks the third button, every later unknown output name is deleted without
        ' asking again.
        Dim AnswerToAll As Boolean = False
        ' Starts as a lone line break, and each bad name is appended to it. It is compared with
        ' vbCrLf after the loop to tell whether anything was added.
        Dim notficationmsg As String = vbCrLf

        ' Enregistrement des variables globales
        For Each n As SpreadsheetGear.IName In wb.Names
            ' Output names are mapped to variable names by prefix. For example, GLVOUT_Rate is
            ' looked up as GLV_Rate. Names without one of the four prefixes are ignored entirely.
            Dim TagName As String = n.Name
            Dim FoundName As Boolean = False
            Dim ReadOnlyVariable As Boolean = False

            If n.Name.StartsWith("GLVOUT_") Then
                TagName = TagName.Replace("GLVOUT_", "GLV_")
                FoundName = True
            ElseIf n.Name.StartsWith("PMPOUT_") Then
                TagName = TagName.Replace("PMPOUT_", "PMP_")
                ' Only the GLVOUT_ branch leaves ReadOnlyVariable False. The PMP, MGT and SYS
                ' outputs are flagged so that the access check below can refuse to overwrite them.
                ProMoVariablesBitOfTrue.Add(TagName.ToUpper)

                FoundName = True
                ReadOnlyVariable = True
            ElseIf n.Name.StartsWith("MGTOUT_") Then
                TagName = TagName.Replace("MGTOUT_", "MGT_")
                ProMoVariablesBitOfTrue.Add(TagName.ToUpper)

                FoundName = True
                ReadOnlyVariable = True
            ElseIf n.Name.StartsWith("SYSOUT_") Then
                TagName = TagName.Replace("SYSOUT_", "SYS_")
                ProMoVariablesBitOfTrue.Add(TagName.ToUpper)
                FoundName = True
                ReadOnlyVariable = True
            End If

            ' si trouvé mettre à jour dans le table GlobalVars
            If FoundName Then
                ' Rows.Find looks the row up by the table's primary key, which here is the
                ' variable name.
                Dim dr As DataRow = gvdt.Rows.Find(TagName)

                ' The output name points at a variable that does not exist in the table.
                If dr Is Nothing Then
                    'Check if the brand New Output variables we didn't see before doesn't call the Name of a read-only input variable
                    If AnswerToAll Then
                        n.Delete()
                        Continue For
                    Else
                        ' With messages off, unknown names stay in the workbook untouched.
                        If Not ShowMessages Then
                            Continue For
                        End If
                        'Ask the user what to do
                        MelneRia.CustomMessageBox.CustomMsgBox({My.Resources.Resources.General_Yes, My.Resources.Resources.General_No, My.Resources.Resources.General_All})
                        ' The default answer is No, which keeps the name. Yes deletes only this
                        ' name. Any other result is treated as All, which deletes this name and
                        ' every later unknown one.
                        Select Case QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.DoYouWantToRemoveReference, TagName), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.No)
                            Case MsgBoxResult.No
                                'Do nothing just get to next Name
                                Continue For
                            Case MsgBoxResult.Yes
                                'Remove the reference
                                n.Delete()
                                Continue For
                            Case Else
                                AnswerToAll = True
                                'Remove the reference
                                n.Delete()
                                Continue For
                        End Select

                    End If
                ElseIf ReadOnlyVariable AndAlso dr("Access") = QDAPI.Estimate.EGlobalVarAccess.ReadOnly_FromFile_Pro Then
                    If ShowMessages Then
                        QDAPI.Common.MyMsgBoxForAPI(String.Format(My.Resources.Resources.ReferenceToReadonlyVariable, TagName, n.Name), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    End If
                Else ' il existe et donc mettre à jour pour s'assurer qu'elle est à jour au cas ou et le type si il a changé.
                    ' Only names that refer to exactly one cell are written. Names with no range
                    ' or with several cells are gathered into the warning shown after the loop.
                    If Not n.RefersToRange Is Nothing AndAlso n.RefersToRange.CellCount = 1 Then
                        ' voir si c'est un nombre ou une date ou une chaîne
                        Select Case n.RefersToRange.ValueType
                            Case SpreadsheetGear.ValueType.Number
                                ' voir si c'est une date ou un simple nombre
                                Select Case n.RefersToRange.NumberFormatType
                                    Case SpreadsheetGear.NumberFormatType.Date, SpreadsheetGear.NumberFormatType.Time, SpreadsheetGear.NumberFormatType.DateTime
                                        ' ecrire la date
                                        If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                         QDAPI.Estimate.EGlobalVarType.DateTime_Time, _
                                                                         Date.FromOADate(n.RefersToRange.Value), _
                                                                         QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                         DontRecord:=False, _
                                                                         SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                            ' A False result from the write does not set
                                            ' IsThereChanges. Only a True result counts as a
                                            ' change.
                                            Continue For
                                        Else
                                            IsThereChanges = True
                                        End If
                                    Case Else
                                        'ecrit la valeur seulement quelque soit la précision de la cellule
                                        If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                         QDAPI.Estimate.EGlobalVarType.Double, _
                                                                         CDbl(n.RefersToRange.Value), _
                                                                         QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                         DontRecord:=False, _
                                                                         SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                            Continue For
                                        Else
                                            IsThereChanges = True
                                        End If
                                End Select
                            Case SpreadsheetGear.ValueType.Text
                                'C'est une chaine donc stocker le texte
                                If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                     QDAPI.Estimate.EGlobalVarType.String, _
                                                                     n.RefersToRange.Text, _
                                                                     QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                     DontRecord:=False, _
                                                                     SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                    Continue For
                                Else
                                    IsThereChanges = True
                                End If
                            ' Booleans are stored as String, so a TRUE cell becomes the text True.
                            Case SpreadsheetGear.ValueType.Logical
                                If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                     QDAPI.Estimate.EGlobalVarType.String, _
                                                                     n.RefersToRange.Value.ToString, _
                                                                     QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                     DontRecord:=False, _
                                                                     SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                    Continue For
                                Else
                                    IsThereChanges = True
                                End If
                            ' An empty cell always stores an empty String, whatever the variable
                            ' held before.
                            Case SpreadsheetGear.ValueType.Empty
                                ' c'est une cellule vide donc ecrire une chaine vide
                                If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                     QDAPI.Estimate.EGlobalVarType.String, _
                                                                     "", _
                                                                     QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                     DontRecord:=False, _
                                                                     SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                    Continue For
                                Else
                                    IsThereChanges = True
                                End If
                            ' An error cell keeps the variable's stored type and writes a marker
                            ' value for that type: #Error for String, -999999999 for Double, and
                            ' 1901-01-01 for DateTime_Time. Any other type is left unchanged.
                            Case SpreadsheetGear.ValueType.Error
                                ' reporter un message d'erreur et ne pas modifier le type et garder le default à chaine
                                Dim t As QDAPI.Estimate.EGlobalVarType = CType(dr("Type"), QDAPI.Estimate.EGlobalVarType)
                                If Not ErrorGlobalVars Is Nothing Then
                                    ' The workbook name, not the variable name, is reported to the
                                    ' caller.
                                    ErrorGlobalVars.Add(n.Name)
                                End If
                                Select Case t
                                    Case QDAPI.Estimate.EGlobalVarType.String
                                        If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                         QDAPI.Estimate.EGlobalVarType.String, _
                                                                         "#Error", _
                                                                         QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                         DontRecord:=False, _
                                                                         SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                            Continue For
                                        Else
                                            IsThereChanges = True
                                        End If
                                    Case QDAPI.Estimate.EGlobalVarType.Double
                                        If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                        QDAPI.Estimate.EGlobalVarType.Double, _
                                                                        -999999999, _
                                                                        QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                        DontRecord:=False, _
                                                                        SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                            Continue For
                                        Else
                                            IsThereChanges = True
                                        End If
                                    Case QDAPI.Estimate.EGlobalVarType.DateTime_Time
                                        If Not estimate.WriteGlobalVariableNoTypeChange(TagName, _
                                                                       QDAPI.Estimate.EGlobalVarType.DateTime_Time, _
                                                                       New DateTime(1901, 1, 1), _
                                                                       QDAPI.Estimate.EGlobalVarAccess.ReadWrite, _
                                                                       DontRecord:=False, _
                                                                       SettingOfCalculationFlags:=SettingOfCalculationFlags) Then
                                            Continue For
                                        Else
                                            IsThereChanges = True
                                        End If
                                    Case Else
                                        Continue For
                                End Select
                            ' Any other value type is skipped without a write or a warning.
                            Case Else
                                Continue For
                        End Select
                    Else
                        notficationmsg &= n.Name & vbCrLf
                    End If
                End If

            End If
        Next

        ' notify about the bad names
        If notficationmsg <> vbCrLf Then
            QDAPI.Common.MyMsgBoxForAPI(String.Format(My.Resources.Resources.InvalidReference, notficationmsg), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
        End If

        ' GlobalVarsChanged is called once after all the writes instead of once per variable.
        If IsThereChanges Then
            estimate.GlobalVarsChanged()
        End If


        ' Restores the flags captured at entry.
        estimate.mustrecord = mustrecord
        estimate.MustRepaintReport = reportMustRepaint
        estimate.MustRecalcReport = reportMustRecalc
        Return IsThereChanges
    End Function

    ''' <summary>
    ''' Updates a ProMo project with all the data from the model
    ''' </summary>
    ''' <param name="ProjectID">The GUID of the ProMo project in string format</param>
    ''' <param name="Columns">List of ProMo columns used by the current ProMo report</param>
    ''' <param name="MyProjectColumns">All ALL the columns no matter what Columns on a Dictionary(of String, DataColumn)</param>
    ''' <param name="Unassign">Tu verify if tou remove the link qdv between the estimate and the project in ProMo</param>
    ''' <remarks></remarks>
    Sub UpdateProjectData(ByVal ProgressStatement As Integer, ByVal VersionInProMo As Integer, _
                          ByVal ProjectID As String, _
                          ByRef Columns As List(Of String), _
                           ByRef MyProjectColumns As Dictionary(Of String, QDAPI.ColumnDefiner), _
                          Optional ByVal Unassign As Boolean = False)

        Dim VarsDT As DataTable
        'Get all of the variables
        If Columns Is Nothing Or MyProjectColumns Is Nothing Then
            Columns = New List(Of String)
            MyProjectColumns = New Dictionary(Of String, QDAPI.ColumnDefiner)
            Dim listOfChilds As New List(Of String)
            Dim columnsDict As Dictionary(Of String, QDAPI.ColumnDefiner)
            'Retrieve all fields (through calls of WS)
            columnsDict = Mgmt.GetProjectColumns("")

            'Remove columns of type grid
            For Each col As QDAPI.ColumnDefiner In columnsDict.Values
                If col.FieldFormat = Ixdaza.CommonApi.FieldFormat.GRID Then
                    listOfChilds.Add(col.ColumnId)
                Else
                    ' Dictionary.Add throws if the same ColumnId appears twice across the top
                    ' level and the grids.
                    MyProjectColumns.Add(col.ColumnId, col)
                    Columns.Add(col.ColumnId)
                End If
            Next

            'Handles columns from childs
            For Each child In listOfChilds
                columnsDict = Mgmt.GetProjectColumns(child)

                For Each col As QDAPI.ColumnDefiner In columnsDict.Values
                    ' GRID columns found inside a grid are dropped, not expanded further.
                    If col.FieldFormat <> Ixdaza.CommonApi.FieldFormat.GRID Then
                        MyProjectColumns.Add(col.ColumnId, col)
                        Columns.Add(col.ColumnId)
                    End If
                Next
            Next
        End If

        ' if ProgressStatement is zero write all variables
        ' if progressstatement is not 1 filter for only for progressstatement variables
        If ProgressStatement = 0 Then
            VarsDT = estimate.GlobalVars
        Else
            ' filter out by progress statement
            Dim varsSetAdptr As SQLiteDataAdapter

            Dim varsCmd As New SQLiteCommand("Select * from GlobalVars Where ProgressStatementItBelongs = @ProgressStatement ORDER BY VarName", estimate.EstimateConnection)
            varsCmd.Parameters.AddWithValue("@ProgressStatement", ProgressStatement)
            varsSetAdptr = New SQLiteDataAdapter(varsCmd)
            VarsDT = New DataTable
            varsSetAdptr.Fill(VarsDT)
            varsSetAdptr.Dispose()
            varsCmd.Dispose()
            Dim prmryk(0) As DataColumn
            prmryk(0) = VarsDT.Columns("VarName")
            ' The key on VarName is what makes Rows.Find below work. Without a primary key, Find
            ' throws.
            VarsDT.PrimaryKey = prmryk

        End If

        Dim EstimateGuid As Guid
        ' ensuite A partir de la liste de propriete de ProMo col
        ' faire correspondance a partir du name d'embedded rangename
        Dim updatedFields As New Dictionary(Of String, Object)

        ' lastqdvpath is always sent. Unassign sends an empty path, and the loop skips this column
        ' so it is not added twice.
        If Unassign Then
            updatedFields.Add("projects.lastqdvpath", "")
        Else
            updatedFields.Add("projects.lastqdvpath", estimate.FullPathOnDisk)
        End If

        For Each ProjMoCol As String In Columns
            ' create embeddedrangename

            If ProjMoCol.ToLower <> "projects.lastqdvpath" Then
                Dim curName As String = ""
                ' The variable name comes from the column id. For example, projects.budget becomes
                ' PMP_budget on ProMo Plus and MGT_budget otherwise. The Replace is
                ' case-sensitive, unlike the ToLower check above.
                If Mgmt.IsProMoPlus Then
                    curName = "PMP_" & ProjMoCol.Replace("projects.", "")
                Else
                    curName = "MGT_" & ProjMoCol.Replace("projects.", "")
                End If

                'read Property type from MyProjectColums
                Dim defPro As QDAPI.ColumnDefiner = MyProjectColumns(ProjMoCol)
                ' Columns whose AllowEntry is not 1 or 3 are never sent.
                If defPro.AllowEntry = 3 Or defPro.AllowEntry = 1 Then
                    ' Ecrire seulement dans ProMo une propriete lié à partir du .qdv seulement si elle est en ecriture
                    ' et pas en lecture seulement.
                    Dim value As Object = Nothing
                    ' find matching Name in GlobalVars
                    Dim dr As DataRow = VarsDT.Rows.Find(curName)
                    ' Columns with no matching variable are not included in the update.
                    If Not dr Is Nothing Then
                        ' tableau comparatif entre les types de QDV et ProMo
                        '  ProMo Costing Models and Projects:
                        '  number, numberformula, text, textformula, date, boolean, list  ,image
                        '  LorsaTro Costing:
                        '      int        float   string     date     boolean

                        Select Case CType(dr("Type"), QDAPI.Estimate.EGlobalVarType)
                            Case QDAPI.Estimate.EGlobalVarType.Double
                                value = dr("DoubleValue")
                            Case QDAPI.Estimate.EGlobalVarType.String
                                value = dr("StringValue")
                            Case QDAPI.Estimate.EGlobalVarType.DateTime_Time
                                Try
                                    value = Date.FromOADate(dr("DoubleValue"))

                                Catch ex As Exception
                                End Try
                        End Select

                        If Not value Is Nothing Then
                            ' verify that it is compatible in type
                            Select Case defPro.FieldFormat
                                ' CInt rounds, so 3.7 is sent as 4. A non-numeric value is sent as
                                ' 0. FORMULA columns keep the full Double.
                                Case Ixdaza.CommonApi.FieldFormat.NUM
                                    If IsNumeric(value) Then
                                        updatedFields.Add(ProjMoCol, CInt(value))
                                    Else
                                        updatedFields.Add(ProjMoCol, 0)
                                    End If
                                Case Ixdaza.CommonApi.FieldFormat.FORMULA
                                    If IsNumeric(value) Then
                                        updatedFields.Add(ProjMoCol, CDbl(value))
                                    Else
                                        updatedFields.Add(ProjMoCol, 0)
                                    End If
                                Case Ixdaza.CommonApi.FieldFormat.TXT
                                    updatedFields.Add(ProjMoCol, value.ToString())
                                Case Ixdaza.CommonApi.FieldFormat.DT
                                    ' A DT column gets the date itself, or OA date 1 for an empty
                                    ' string. Any other non-date value is not sent.
                                    If TypeOf (value) Is DateTime Then
                                        updatedFields.Add(ProjMoCol, value)
                                    ElseIf value.ToString = "" Then
                                        updatedFields.Add(ProjMoCol, Date.FromOADate(1)) 'December 31, 1899

                                    End If
                                Case Ixdaza.CommonApi.FieldFormat.LOGICAL
                                    ' A value that CBool cannot convert shows a warning, and only
                                    ' that column is skipped.
                                    Try
                                        Dim tempBool As Boolean
                                        tempBool = CBool(value.ToString)
                                        updatedFields.Add(ProjMoCol, tempBool)
                                    Catch ex As Exception
                                        QDAPI.Common.MyMsgBoxForAPI(String.Format(My.Resources.Resources.WritingBooleanToPMFailed, ProjMoCol), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    End Try
                                ' Columns with other field formats, such as list or image, are
                                ' never sent.
                                Case Else
                                    ' do nothing 
                            End Select
                        End If
                    End If
                End If
            End If
        Next

        ' An invalid ProjectID throws here, after the fields are built but before anything is
        ' sent.
        EstimateGuid = New Guid(ProjectID)

        ' Every field goes to ProMo in a single call together with VersionInProMo.
        Mgmt.UpdateProject(updatedFields, EstimateGuid, VersionInProMo)

    End Sub

    ''' <summary>
    ''' The workflow methods below each call InitializeMgmtBridge before they use Mgmt.
    ''' </summary>
    Public Sub RemoveManagementConnection()
        Mgmt = Nothing
    End Sub

    Private Function CheckForMisMatch(ByVal SellingToo As Boolean, ByVal Forced As Boolean, ByVal ForcedSynchroToPM As Boolean, ByVal WhereAmI As String, ByVal Count As Integer) As Boolean
        ' When this check is disabled, it always reports success.
        If estimate.doNotCheckForMismatch Then
            Return True
        End If
        ' If either SYS total variable is missing, nothing is compared and the result stays True.
        CheckForMisMatch = True 'Default is success

        'Check if mismatch
        Dim GVs As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = estimate.GetGlobalVariables
        Dim TotalCost As Double
        Dim TotalBiddedPrice As Double
        If GVs.ContainsKey("SYS_TotalCost") AndAlso GVs.ContainsKey("SYS_TotalSellingPrice") Then
            TotalCost = CDbl(GVs("SYS_TotalCost").Value)
            TotalBiddedPrice = CDbl(GVs("SYS_TotalSellingPrice").Value)
            Dim WbWBS As SpreadsheetGear.IWorkbook = estimate.GetWBSWorkbook()
            ' These checks read the first WBS worksheet at zero-based row 2, columns 5 and 8. Any
            ' non-number there forces the error paths below.
            Dim ForceWBSError As Boolean = WbWBS.Worksheets(0).Cells(2, 5).ValueType <> SpreadsheetGear.ValueType.Number
            Dim ForceBiddedPriceWBSError As Boolean = WbWBS.Worksheets(0).Cells(2, 8).ValueType <> SpreadsheetGear.ValueType.Number
            Dim TotalCostOverhead As Double = 0
            Dim TotalBiddedPriceOverhead As Double = 0
            ' The summary sheet is the one whose IV2 cell reads SUMMARY, with cost in C19 and
            ' bidded price in F19. If no sheet matches, both overhead totals stay 0.
            For Each Ws As SpreadsheetGear.IWorksheet In estimate.GetOverheadWorkbook.Worksheets
                If Ws.Cells("IV2").Text = "SUMMARY" Then
                    TotalCostOverhead = CDbl(Ws.Cells("C19").Value)
                    TotalBiddedPriceOverhead = CDbl(Ws.Cells("F19").Value)
                    Exit For
                End If
            Next
            'Add to overhead the differences pushed by the Forced minutes (only if not edition made in Overhead since last calculation)
            If Not estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.EditionMadeInOverheadSinceLastCalculation) Then
                ' The forced-minutes and forced-WBS differences are added only when that area has
                ' not been edited since the last calculation.
                TotalBiddedPriceOverhead += estimate.DiffInducedByForcedMinutes
            End If

            'Add to overhead the differences pushed by the Forced Selling Price in the WBS  (only if not edition made in WBS since last calculation)
            If Not estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.EditionMadeInWBSSinceLastCalculation) Then
                TotalBiddedPriceOverhead += estimate.DiffInducedByForcedWBS
            End If

            TotalBiddedPriceOverhead = Math.Round(TotalBiddedPriceOverhead, 2)

            ' The relative tolerance is 1e-5. A cost of 100000 against 100000.5 gives 5e-6 and
            ' passes, while 100002 gives 2e-5 and fails. If both totals are 0, the result is NaN
            ' and it passes. A zero overhead with a non-zero cost gives Infinity and fails.
            If ForceWBSError OrElse Math.Abs((TotalCost - TotalCostOverhead) / TotalCostOverhead) > 0.00001 Then
                ' Unforced runs clean up and recompute without asking. Forced runs ask only while
                ' Count is below 2. Count is raised by one on each ComputeAll call made here, and
                ' success means ComputeAll returned 0.
                If Not Forced Then
                    estimate.CleanUp()
                    CheckForMisMatch = ComputeAll(True, ForcedSynchroToPM, WhereAmI, Count + 1) = 0 'ComputeAll should take care of writing vars and report if full calc and not partial calc
                ElseIf Count < 2 AndAlso Not ForceWBSError AndAlso QDAPI.Common.MyMsgBoxForAPI(String.Format(My.Resources.Resources.CostsNotMatching, TotalCostOverhead.ToString, TotalCost.ToString, vbCrLf), MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, My.Resources.Resources.CalculationMismatch, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    'Launch recalculation after cleanup of costing model
                    estimate.CleanUp()
                    estimate.CleanUpOptionalTasks()
                    ' ReIndex is called only when it has been set.
                    If Not ReIndex Is Nothing Then ReIndex()

                    CheckForMisMatch = ComputeAll(True, ForcedSynchroToPM, WhereAmI, Count + 1) = 0 'ComputeAll should take care of writing vars and report if full calc and not partial calc
                ElseIf Count < 2 AndAlso ForceWBSError Then
                    QDAPI.Common.MsgBox(My.Resources.Resources.TotalCostInWBSNotANumber, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
                    CheckForMisMatch = False
                Else
                    CheckForMisMatch = False
                End If
            Else
                If SellingToo Then
                    ' Selling prices above 100 allow 1% and those above 1 allow 10%. For example,
                    ' overhead 50 against 56 is 12% and fails, and 1000 against 1015 is 1.5% and
                    ' fails. An overhead of 1 or less fails only when the WBS cell is not a
                    ' number.
                    If ForceBiddedPriceWBSError OrElse ((TotalBiddedPriceOverhead > 100) AndAlso Math.Abs((TotalBiddedPrice - TotalBiddedPriceOverhead) / TotalBiddedPriceOverhead) > 0.01) OrElse ((TotalBiddedPriceOverhead > 1) AndAlso Math.Abs((TotalBiddedPrice - TotalBiddedPriceOverhead) / TotalBiddedPriceOverhead) > 0.1) Then
                        ' Unlike the cost branch, this recompute has no Count limit.
                        If Not Forced Then
                            estimate.CleanUp()
                            CheckForMisMatch = ComputeAll(True, ForcedSynchroToPM, WhereAmI, Count + 1) = 0 'ComputeAll should take care of writing vars and report if full calc and not partial calc
                        ElseIf ForceBiddedPriceWBSError Then
                            QDAPI.Common.MsgBox(My.Resources.Resources.TotalSellingPriceInWBSNotANumber, MsgBoxStyle.Critical, My.Resources.Resources.General_Error)
                            CheckForMisMatch = False
                        Else
                            QDAPI.Common.MyMsgBoxForAPI(String.Format(My.Resources.Resources.SellingPricesNotMatching, vbCrLf), MsgBoxStyle.Critical, My.Resources.Resources.CalculationMismatch)
                            CheckForMisMatch = False
                        End If
                    End If
                End If
            End If
        End If

    End Function


    ''' <summary> Insert childs
    ''' </summary>
    Public Function RegisterChilds(Users As Dictionary(Of String, String)) As Boolean
        ' Only a ProMoManagement bridge provides the workflow calls. With any other bridge, the
        ' method returns False and changes nothing.
        InitializeMgmtBridge()

        Dim workflow As IPMEstimateWorkflow = Nothing
        If TypeOf Mgmt Is ProMoManagement Then
            workflow = DirectCast(Mgmt, IPMEstimateWorkflow)
        Else
            Return False
        End If
        Try
            Dim children As List(Of PMEstimate)
            ' Check if there is a problem with the child existence
            For Each user As String In Users.Keys
                ' Bracketed keys are groups and other keys are users. For example, [Estimators] is
                ' checked as group Estimators. The first unknown entry stops the method before
                ' anything is created or deleted.
                If user.StartsWith("[") AndAlso user.EndsWith("]") Then
                    Dim group As String = user.TrimStart("[").TrimEnd("]")
                    If Not workflow.GroupExists(group) Then
                        QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.GroupDoesNotExist, group), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    End If
                Else
                    If Not workflow.UserExists(user) Then
                        QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.UserDoesNotExist, user), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    End If
                End If
            Next


            children = workflow.GetChildEstimates(New Guid(ProjectID))

            For Each child As PMEstimate In children
                ' Existing children that have never been opened and are assigned to a requested
                ' user or group can be replaced. Yes deletes the child in ProMo and its file, and
                ' a failed file delete is ignored.
                If Not child.IsOpenedOnce Then
                    If (Not child.IssuedForGroup AndAlso Users.ContainsKey(child.IssuedFor)) OrElse
                        (child.IssuedForGroup AndAlso Users.ContainsKey("[" & child.IssuedFor & "]")) Then
                        If QDAPI.Common.MsgBox(String.Format(My.Resources.Resources.ProjectAlreadyExists, child.IssuedFor), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "", MsgBoxResult.Yes) = MsgBoxResult.Yes Then

                            workflow.DeleteChildEstimate(child.ProjectID)
                            ' Remove the child file since it is still present in Windows folder and DB does not allow same group to be selected
                            Try
                                IO.File.Delete(child.EstimatePath)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            Next
            ' The keys are copied first because each value is overwritten inside the loop.
            ' Afterwards, every value holds the new child's ProjectID as text.
            For Each user As String In Users.Keys.ToArray
                Dim group = user.TrimStart("[").TrimEnd("]")
                Dim estimate As PMEstimate
                estimate = workflow.CreateChildEstimate(New Guid(ProjectID), Users(user), group, user.StartsWith("["))
                Users(user) = estimate.ProjectID.ToString()
            Next
        Catch exception As Exception
            QDAPI.Common.MsgBox(My.Resources.Resources.ChildsCannotBeCreated, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return False
        End Try
        Return True
    End Function

    Public Sub DeleteChildInProMo(ChildProjectID As String)

        InitializeMgmtBridge()

        If TypeOf Mgmt Is ProMoManagement Then

            Dim workflow As IPMEstimateWorkflow = DirectCast(Mgmt, IPMEstimateWorkflow)
            Try
                ' Errors, including an invalid GUID string, are swallowed, and a non-ProMo bridge
                ' makes this call do nothing.
                workflow.DeleteChildEstimate(New Guid(ChildProjectID))
            Catch exception As Exception
            End Try
        End If
    End Sub

    Public Function SetLockedStatusInProMo(ChildProjectID As String, IsLocked As Boolean) As Boolean

        InitializeMgmtBridge()

        If TypeOf Mgmt Is ProMoManagement Then

            Dim workflow As IPMEstimateWorkflow = DirectCast(Mgmt, IPMEstimateWorkflow)
            Try
                workflow.SetLockedStatus(New Guid(ChildProjectID), IsLocked)
                ' True is returned only when the bridge is ProMo and the call does not throw.
                Return True
            Catch exception As Exception
            End Try
        End If
        Return False
    End Function

    Public Function GetPMEstimate() As PMEstimate

        InitializeMgmtBridge()
        If TypeOf Mgmt Is ProMoManagement Then
            ' The Guid conversion and the call are not inside a Try, so their exceptions reach the
            ' caller. A non-ProMo bridge returns Nothing.
            Return DirectCast(Mgmt, IPMEstimateWorkflow).GetEstimate(New Guid(ProjectID))
        End If
        Return Nothing
    End Function

    Public Sub SetOpened_once()

        InitializeMgmtBridge()

        If TypeOf Mgmt Is ProMoManagement Then
            Try
                ' Sets the status flag to True and ignores any failure.
                DirectCast(Mgmt, IPMEstimateWorkflow).SetEstimateStatus(New Guid(ProjectID), True)
            Catch exception As Exception
            End Try
        End If

    End Sub

End Class
