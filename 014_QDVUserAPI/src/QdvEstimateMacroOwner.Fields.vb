' Exposes the estimate's minute fields and global variables to mini-macros, and generates the VB
' source that wraps a mini-macro's custom lines. GetMiniMacrosFieldsList filters the cost-view
' columns into the field list, and GetGlobalVariablesList converts the estimate's global
' variables. GetMiniMacroDeclarationAndEndCode turns both into editing-time helper classes, plus a
' QDV_Macro.Startup class. Its EntryMethod takes the same arguments that CompileAndRunMiniMacro
' and RunCompiledNormalOrMiniMacro build. The generated declaration code keeps a marker line,
' which SpeedUpMiniMacroCode later replaces with the lists of used fields.
Imports Ixdaza.UserApi
Imports System.Text
Imports QDAPI
Imports MelneRia

Partial Friend Class QdvEstimateMacroOwner
    Inherits MacroOwnerBase

#Region "Fields management"

    ''' <summary>
    ''' Returns an empty dictionary when there is no estimate or no cost-view column. Otherwise it
    ''' returns one entry per exposed column, keyed by the map's key, holding the column format and
    ''' whether macros may not write it.
    ''' </summary>
    Public Overrides Function GetMiniMacrosFieldsList() As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
        If Me.underlyingEstimate Is Nothing Then
            Return New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
        End If

        Dim fields = underlyingEstimate.GetColumnDefinitionMap(Estimate.View.CostView, True, "")

        If fields.Count <= 0 Then
            Return New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)
        End If

        Dim result As New Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType)

        ' Values and Keys are read at the same index i, so each key is paired with its own column
        ' definition.
        For i As Integer = 0 To fields.Count - 1
            Dim embeddedObject As Boolean = False

            ' Embedded Excel and Word columns are matched regardless of case, while the Periods
            ' suffix check below is case-sensitive.
            If fields.Values(i).ColumnId.ToLower = "embeddedexcel" OrElse fields.Values(i).ColumnId.ToLower = "embeddedword" Then
                embeddedObject = True
            End If

            If fields.Values(i).ColumnId.EndsWith("Periods") Then
                embeddedObject = True
            End If

            ' A column is exposed only when it is not embedded, not reserved for the system, and
            ' its key is not in MinutesFieldsNotToExposeToAPIs.
            If Not embeddedObject And Not fields.Values(i).ReservedForSystem _
                    AndAlso Not underlyingEstimate.MinutesFieldsNotToExposeToAPIs.Contains(fields.Keys(i)) Then

                Dim fieldToAdd As MiniMacroPreprocessor.FieldAssociatedType

                fieldToAdd.FieldType = fields.Values(i).FieldFormat
                ' DatabaseSource and DatabasePath follow the Editable setting of the user
                ' profile's M column profile. IsGroupHeader is always writable, and every other
                ' column is read-only when AllowEntry is 0.
                Select Case fields.Values(i).ColumnId
                    Case "DatabaseSource", "DatabasePath"
                        fieldToAdd.IsReadOnly = Not underlyingEstimate.UserProfile.GetColumnProfile("M", fields.Values(i).ColumnId, "", "").Editable
                    Case "IsGroupHeader"
                        fieldToAdd.IsReadOnly = False
                    Case Else
                        fieldToAdd.IsReadOnly = fields.Values(i).AllowEntry = 0
                End Select

                result.Add(fields.Keys(i), fieldToAdd)

            End If

        Next

        Return result
    End Function

    Public Overrides Function GetGlobalVariablesList() As Dictionary(Of String, GlobalVariableInfo)
        Dim globalVars = underlyingEstimate.GetGlobalVariables(-1)
        Return ConvertGlobalVarsFromEstimate(globalVars)
    End Function

    Private Function ConvertGlobalVarsFromEstimate(globalVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)) As Dictionary(Of String, GlobalVariableInfo)
        ' A Nothing map from the estimate comes back as Nothing, not as an empty dictionary.
        If globalVars Is Nothing Then
            Return Nothing
        End If
        Dim result As New Dictionary(Of String, GlobalVariableInfo)
        ' Each entry keeps its key and copies Access, Value, VarName and VarType into the UserApi
        ' structure.
        For Each key In globalVars.Keys
            Dim value = globalVars(key)
            Dim cv As GlobalVariableInfo
            cv.Access = value.Access
            cv.Value = value.Value
            cv.VarName = value.VarName
            cv.VarType = value.VarType
            result.Add(key, cv)
        Next

        Return result
    End Function

    ''' <summary>
    ''' DeclarationCode is the source placed before the custom lines, and EndCode the source after
    ''' them. They only compile together, since the loops, Sub, Class and Namespace blocks opened in
    ''' one are closed in the other. FieldList and GlobalVariables must not be Nothing, because
    ''' their Count is read.
    ''' </summary>
    Public Overrides Sub GetMiniMacroDeclarationAndEndCode(ByRef DeclarationCode As String, ByRef EndCode As String, ByVal ForEventsMacro As Boolean,
                                            ByVal FieldList As Dictionary(Of String, MiniMacroPreprocessor.FieldAssociatedType),
                                            ByVal GlobalVariables As Dictionary(Of String, GlobalVariableInfo))

        ' The same FieldAccessPrefix also names the instance field declared inside Startup.
        Dim FieldsClass As String = MiniMacroProcessor.FieldAccessPrefix & "FieldsClass"

        Dim CodeHead As New StringBuilder
        ' The fields class is emitted only for ordinary mini-macros with at least one field; its
        ' members come from CreateFieldsDeclaration.
        If Not ForEventsMacro AndAlso FieldList.Count > 0 Then
            CodeHead.Append($"Public Class {FieldsClass}")
            CodeHead.AppendLine()
            CodeHead.Append("'This class contains the minutes FieldNames.")
            CodeHead.Append("'It is used only during editing, for Intellisense.")
            CodeHead.AppendLine()
            For Each Fieldtoadd In FieldList
                CodeHead.Append(CreateFieldsDeclaration(Fieldtoadd))
                CodeHead.AppendLine()
            Next
            CodeHead.Append("End Class")
            CodeHead.AppendLine()
        End If

        ' The global variables class is emitted for both kinds whenever there is at least one
        ' variable.
        If GlobalVariables.Count > 0 Then
            CodeHead.Append("Public Class GlobalVariablesClass")
            CodeHead.AppendLine()
            CodeHead.Append("'This class contains the global variable names.")
            CodeHead.Append("'It is used only during editing, for Intellisense.")
            CodeHead.AppendLine()
            For Each ThisGlobalVariable In GlobalVariables
                CodeHead.Append(CreateGlobalVariablesDeclaration(ThisGlobalVariable))
                CodeHead.AppendLine()
            Next
            CodeHead.Append("End Class")
            CodeHead.AppendLine()
        End If
        Dim CodeDeclaration As New StringBuilder
        CodeDeclaration.Append("Imports QDVUserAPI")
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append("Imports System.Windows.Forms")
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append("Imports System")
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append("Imports System.Collections.Generic")
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append("NameSpace QDV_Macro")
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append(CodeHead.ToString)
        CodeDeclaration.Append("Public Class Startup")
        CodeDeclaration.AppendLine()
        ' SpeedUpMiniMacroCode replaces this marker line with the WBSFields and MinuteFields
        ' declarations, which the RestrictFieldsToSpeedUp call emitted below refers to.
        CodeDeclaration.Append("'TO BE REPLACED BY USED FIELDS")
        CodeDeclaration.AppendLine()
        If Not ForEventsMacro AndAlso FieldList.Count > 0 Then
            CodeDeclaration.AppendLine("' used for IntelliSense")
            ' With prefix P this emits "Private P as PFieldsClass = New PFieldsClass", where
            ' format argument 1 is the prefix and 0 the class name.
            CodeDeclaration.Append(String.Format("Private {1} as {0} = New {0}", FieldsClass, MiniMacroProcessor.FieldAccessPrefix))
            CodeDeclaration.AppendLine()
        End If
        If GlobalVariables.Count > 0 Then
            CodeDeclaration.Append("Private GlobalVariables as GlobalVariablesClass = New GlobalVariablesClass")
            CodeDeclaration.AppendLine()
        End If
        ' Shared flag set through the Tick handshake in the end code. EntryMethod resets it and
        ' checks it after each scope.
        CodeDeclaration.Append("Private Shared _RequestForExit as Boolean = False")
        CodeDeclaration.AppendLine()
        If ForEventsMacro Then
            CodeDeclaration.Append("Private Shared _ReturnedError As QDVUserAPI.QDVEstimate.RunMacroEvent")
            CodeDeclaration.AppendLine()
        End If
        If Not ForEventsMacro Then
            CodeDeclaration.Append("Public Shared Event Tick(currentTick as Decimal, maxTick As Integer, ByRef exitRequested As Boolean)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByVal SelectedScope As String, ByVal IncludeDbOfEstimate As Boolean, ByVal IncludeOverheadMinute As Boolean)")
        Else
            ' The events EntryMethod takes WasCanceled ByRef and clears it first, so every events
            ' run starts uncancelled.
            CodeDeclaration.Append("Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByVal EventName as String, ByRef WasCanceled as boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("WasCanceled = False")
        End If
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append("Es.ResetCounterDataWritten()")
        CodeDeclaration.AppendLine()
        If Not ForEventsMacro Then
            CodeDeclaration.Append("Es.RestrictFieldsToSpeedUp(WBSFields, MinuteFields)")
            CodeDeclaration.AppendLine()
        End If
        CodeDeclaration.Append("ErrorHandling.EmptyGlobalErrorMessage()")
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append("Es.ClearAnomalyList()")
        CodeDeclaration.AppendLine()
        CodeDeclaration.Append("_RequestForExit = False")
        CodeDeclaration.AppendLine()
        If Not ForEventsMacro Then
            ' Runs the selected scope first, then the fixed scope strings when IncludeDbOfEstimate
            ' or IncludeOverheadMinute is set. It stops as soon as a run has requested exit.
            CodeDeclaration.Append("If SelectedScope <> """" Then")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("ProceedWithWBS(Es, SelectedScope)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("End If")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("If _RequestForExit = True then Exit Sub")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("If IncludeDbOfEstimate = True Then")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("ProceedWithWBS(Es, ""YYYYYYYYYYYYYYYYYYYYYYYY"")")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("End If")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("If _RequestForExit = True then Exit Sub")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("If IncludeOverheadMinute = True Then")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("ProceedWithWBS(Es, ""ZZZZZZZZZZZZZZZZZZZZZZZZ"")")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("End If")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("If _RequestForExit = True then Exit Sub")
            CodeDeclaration.AppendLine()
        Else
            CodeDeclaration.Append("_ReturnedError = Nothing")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("ProceedWithEvents(Es, EventName, WasCanceled, context)")
            CodeDeclaration.AppendLine()
        End If
        CodeDeclaration.Append("End Sub")
        CodeDeclaration.AppendLine()
        If Not ForEventsMacro Then
            CodeDeclaration.Append("Private Shared Sub ProceedWithWBS(ByRef Es As QDVUserAPI.QDVEstimate, ByVal SelectedScope As String)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Dim wbs As QDVWBS = Es.CurrentWBS")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Dim hexIds As New List(Of String)")
            CodeDeclaration.AppendLine()
            ' The two fixed scope strings are used directly as single ids. Any other scope is
            ' expanded by GetHexIDForScope, and its branch minutes are preloaded.
            CodeDeclaration.Append("If SelectedScope = ""ZZZZZZZZZZZZZZZZZZZZZZZZ"" OrElse SelectedScope = ""YYYYYYYYYYYYYYYYYYYYYYYY"" Then")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("hexIds.Add(SelectedScope)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Else 'WBS")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("hexIds = wbs.GetHexIDForScope(SelectedScope)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("wbs.PreLoadAllMinuteForABranch(SelectedScope)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("End If")
            CodeDeclaration.AppendLine()
            ' Each id is worth 1000 ticks. With 2 ids hexMax is 2000, and an id with 4 rows adds
            ' 250 per row, so the first id ends at tick 1000. An id with no rows leaves tickVal
            ' unchanged, and its row loop does not run.
            CodeDeclaration.Append("Dim hexMax As Integer = hexIds.Count * 1000")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Dim tickVal As Decimal = 0")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Dim tick As Decimal = 0")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("For Each hexID As String In hexIds")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Dim i As Integer = wbs.GetMinuteRowsCount(hexID)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("If i > 0 Then tickVal = 1000 / i")
            CodeDeclaration.AppendLine()
            ' The custom lines are placed inside this per-row loop, which the end code closes.
            CodeDeclaration.Append("For x As Integer = 1 To i")
            CodeDeclaration.AppendLine()
        Else
            CodeDeclaration.AppendLine()
            ' Events macros get no loops; the custom lines form the body of ProceedWithEvents once
            ' the returned error is reset.
            CodeDeclaration.Append("Private Shared Sub ProceedWithEvents(ByRef Es As QDVUserAPI.QDVEstimate, ByVal EventName As String, ByRef WasCanceled As Boolean, context as QDVUserAPI.QDVAPIFunctions.CallingContext)")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("Dim wbs As QDVWBS = Es.CurrentWBS")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("_ReturnedError.ErrorMessage = """"")
            CodeDeclaration.AppendLine()
            CodeDeclaration.Append("_ReturnedError.ErrorNumber = 0")
            CodeDeclaration.AppendLine()
        End If
        CodeDeclaration.Append("'Custom lines start here")
        CodeDeclaration.AppendLine()
        Dim codeend As New StringBuilder
        codeend.Append("'Custom lines end here")
        codeend.AppendLine()
        If Not ForEventsMacro Then
            ' After each row the Tick event is raised, and a handler can set exitRequested ByRef.
            ' That sets _RequestForExit: the remaining rows of the current id still run, then the
            ' outer loop exits and EntryMethod skips the later scopes.
            codeend.Append("tick += tickVal")
            codeend.AppendLine()
            codeend.AppendLine("Dim exitRequested As Boolean = false")
            codeend.Append("RaiseEvent Tick(tick, hexMax, exitRequested)")
            codeend.AppendLine()
            codeend.AppendLine("If exitRequested Then")
            codeend.AppendLine("  _RequestForExit = True")
            codeend.AppendLine("End If")
            codeend.Append("Next")
            codeend.AppendLine()
            codeend.Append("If _RequestForExit = True Then Exit For")
            codeend.AppendLine()
            codeend.Append("Next")
            codeend.AppendLine()
        End If
        codeend.Append("End Sub")
        codeend.AppendLine()
        If Not ForEventsMacro Then
            ' Emitted for ordinary mini-macros so custom lines can add anomalies through Es.
            codeend.Append("Private Shared Sub AppendToAnomalyList (Es As QDVUserAPI.QDVEstimate, ByVal HexID as string, ByVal LineNumber as integer, ByVal Message as string)")
            codeend.AppendLine()
            codeend.Append("es.AppendToAnomalyList(HexID, LineNumber, Message)")
            codeend.AppendLine()
            codeend.Append("End Sub")
            codeend.AppendLine()
        Else
            codeend.AppendLine()
            ' Events macros get two helpers that read the shared _ReturnedError.
            codeend.Append("Private Shared Function ReturnGlobalErrorMessage() As String")
            codeend.AppendLine()
            codeend.Append("Return _ReturnedError.ErrorMessage")
            codeend.AppendLine()
            codeend.Append("End function")
            codeend.AppendLine()
            codeend.AppendLine()
            codeend.Append("Private Shared Function ReturnGlobalErrorNumber() As Integer")
            codeend.AppendLine()
            codeend.Append("Return _ReturnedError.ErrorNumber")
            codeend.AppendLine()
            codeend.Append("End function")
            codeend.AppendLine()
        End If
        codeend.Append("End Class")
        codeend.AppendLine()
        codeend.Append("End Namespace")
        DeclarationCode = CodeDeclaration.ToString
        EndCode = codeend.ToString

    End Sub

#End Region

End Class
