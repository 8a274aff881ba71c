' Supplies the fixed name lists that tell macro tooling which mini-macro verbs and which events an
' Estimate owner accepts. GetAllowedMiniMacroVerbs builds its list from the forEvents flag alone.
' GetAllowedEvents returns the same event names on every call. Neither method reads the estimate
' or any instance state, so every owner returns identical lists for identical arguments.
Partial Friend Class QdvEstimateMacroOwner
    Inherits MacroOwnerBase

#Region "Allowed verbs management"
    ''' <summary>
    ''' Returns 30 verb names when forEvents is True and 5 otherwise. A new List is built on each
    ''' call, so a caller may change the result without affecting later calls.
    ''' </summary>
    Public Overrides Function GetAllowedMiniMacroVerbs(ByVal forEvents As Boolean) As IList(Of String)
        Dim result As New List(Of String)

        ' The events branch holds the computation, repaint, column, grouping and link verbs. None
        ' of these 28 names appears in the non-events branch.
        If forEvents Then
            result.Add("Mini_Verb_pRUNMACRO")
            result.Add("Mini_Verb_pRUNREQUEST")
            result.Add("Mini_Verb_pCANCELOPERATION")
            result.Add("Mini_Verb_pSETMACROBUTTON")
            result.Add("Mini_Verb_pRUNMACROEXCEL")
            result.Add("Mini_Verb_pCOMPUTEALL")
            result.Add("Mini_Verb_pCOMPUTECOSTSONLY")
            result.Add("Mini_Verb_pREPAINTCURRENTVIEW")
            result.Add("Mini_Verb_pCHECKANDREPAINTALL")
            result.Add("Mini_Verb_pGETERRORMESSAGE")
            result.Add("Mini_Verb_pGETERRORNUMBER")
            result.Add("Mini_Verb_pFORCESELLINGPRICES")
            result.Add("Mini_Verb_pCHANGECALCULATIONMODE")
            result.Add("Mini_Verb_pCHANGETARGETVALUEFLAG")
            result.Add("Mini_Verb_pSETVALUETOWBSCOLUMN")
            result.Add("Mini_Verb_pSETVALUETOMINUTECOLUMN")
            result.Add("Mini_Verb_pMAKEGROUPSSETS")
            result.Add("Mini_Verb_pREMOVEROWSWITHNOSELLINGPRICE")
            result.Add("Mini_Verb_pSETWBSCOLUMNCOPYTOQUANTITY")
            result.Add("Mini_Verb_pSETWBSCOLUMNVISIBLEMODE")
            result.Add("Mini_Verb_pSETMINUTECOLUMNVISIBLEMODE")
            result.Add("Mini_Verb_pSETMINUTECOLUMNFORMULA")
            result.Add("Mini_Verb_pREMOVEALLLINKSTODBOFESTIMATE")
            result.Add("Mini_Verb_pCOPYWBSCOLUMNVALUES")
            result.Add("Mini_Verb_pREMOVETOTALMODEEVERYWHERE")
            result.Add("Mini_Verb_pREMOVEALLWBSLINKS")
            result.Add("Mini_Verb_pREFRESHALL")
            result.Add("Mini_Verb_pACTIVATETAB")
        Else
            ' These three verbs, for anomalies, exit requests and row clearing, are listed only
            ' when forEvents is False.
            result.Add("Mini_Verb_pADDTOANOMALY")
            result.Add("Mini_Verb_pEXITREQUEST")
            result.Add("Mini_Verb_pCLEARROWVALUES")
        End If
        ' Both kinds share these two verbs. They are appended after the branch, so they always end
        ' the list.
        result.Add("Mini_Verb_pSHOWMESSAGE")
        result.Add("Mini_Verb_pMOVETOCOLUMN")

        Return result
    End Function

    ''' <summary>
    ''' It returns the list of events the Estimate macro can react to
    ''' </summary>
    ''' <remarks>This list is quite stable and can be hardly coded in the client process.
    ''' It will not evolve very often and no big fuss to be made if changed while installed clients remain in
    ''' their previous state.</remarks>
    Public Overrides Function GetAllowedEvents() As IList(Of String)

        ' The collection initializer creates a new list on every call, so callers cannot alter
        ' what later calls return. The order is as written, so event_On_Macro_Button_10 sits
        ' between buttons 1 and 2.
        Dim allEvents = New List(Of String) From {
            "event_On_After_Create_DataSource",
            "event_On_Before_Create_Analytic_Report",
            "event_On_After_Delete_Estimate",
            "event_On_After_Delete_Progress",
            "event_On_After_Delete_Version",
            "event_On_After_DeleteRestore_Estimate",
            "event_On_After_DeleteRestore_Progress",
            "event_On_After_DeleteRestore_Version",
            "event_On_After_Estimate_Opened",
            "event_On_After_Insert_Article_Reference",
            "event_On_After_Push_Estimate",
            "event_On_After_Push_Progress",
            "event_On_After_Push_Version",
            "event_On_After_Freeze",
            "event_On_After_Save_Estimate",
            "event_On_Before_Create_File_For_Parent",
            "event_On_Before_Delete_Estimate",
            "event_On_Before_Delete_Progress",
            "event_On_Before_Delete_Version",
            "event_On_Before_DeleteRestore_Estimate",
            "event_On_Before_DeleteRestore_Progress",
            "event_On_Before_DeleteRestore_Version",
            "event_On_Before_Insert_Article_Reference",
            "event_On_Before_Push_Estimate",
            "event_On_Before_Push_Progress",
            "event_On_Before_Push_Version",
            "event_On_Before_Freeze",
            "event_On_Before_Save_Estimate",
            "event_On_Save_Estimate_As",
            "event_On_Close_Estimate",
            "event_On_Custom_Read_From_Management",
            "event_On_Custom_Write_To_Management",
            "event_On_End_Compute_Costs",
            "event_On_End_Compute_SP",
            "event_On_End_Produce_Word_Document",
            "event_On_Macro_Button_1",
            "event_On_Macro_Button_10",
            "event_On_Macro_Button_2",
            "event_On_Macro_Button_3",
            "event_On_Macro_Button_4",
            "event_On_Macro_Button_5",
            "event_On_Macro_Button_6",
            "event_On_Macro_Button_7",
            "event_On_Macro_Button_8",
            "event_On_Macro_Button_9",
            "event_On_Open_Estimate",
            "event_On_Open_Estimate_After_Read_Management",
            "event_On_Open_Sharing_Dialog",
            "event_On_Start_Compute_Costs",
            "event_On_Start_Compute_SP",
            "event_On_Start_Produce_Word_Document"
        }
        Return allEvents
    End Function
#End Region

End Class
