' Imports a project's WBS from SPIGAO by running the work in a child application domain and
' passing values through that domain's named data slots. ImportFromSpigao first has the child
' domain list the projects and return a chosen deal and project. It then hands them to
' GetDataForProject, which fetches that project's data, deserializes it and passes it to
' populateWBSSpigao. Both methods clear the GUID-to-SPIGAO-ID dictionary first and report failures
' in a message box instead of throwing.
Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports System.Deployment.Application
Imports System.Runtime.InteropServices.Marshal
Imports Quick_Devis.NET.modCommandLineInstructions
Imports QDVSharedEnums

Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications
    Private Myestimate As QDAPI.Estimate
    Private clMinutes As clMinutes
    Private theAPI As QDAPI.Common
    Private TruePlanningFileBeingEdited_Date As DateTime

#Region "SPIGAO"
    ''' <summary>
    ''' Maps GUIDs to SPIGAO IDs. It is reset to Nothing before each listing or fetch, so entries
    ''' from an earlier project do not carry over.
    ''' </summary>
    Private _GUIDsVsSPIGAOIDs As Dictionary(Of String, String)

    Friend Sub ImportFromSpigao()
        If InitializeSPIGAO() Then
            _GUIDsVsSPIGAOIDs = Nothing
            Try
                ' The callback leaves its outcome in the "Returned" slot. Empty means a project
                ' was chosen and its IDs sit in "DealGot" and "ProjectGot"; "CANCELLED" ends
                ' quietly; any other text is an error message.
                childDomain.DoCallBack(AddressOf clPartnerAppInOtherAppDomain.ListAllProjectsSPIGAO)
                Dim Returned As String = childDomain.GetData("Returned")
                If Returned = "" Then
                    _dealGot = CInt(childDomain.GetData("DealGot"))
                    _projectGot = childDomain.GetData("ProjectGot")
                    GetDataForProject(_dealGot, _projectGot)
                    Exit Sub
                Else
                    If Returned = "CANCELLED" Then
                        Exit Sub
                    Else
                        MsgBox(My.Resources.CannotAccessSPIGAO & vbNewLine & vbNewLine & Returned, MsgBoxStyle.Critical)
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                MsgBox(My.Resources.CannotAccessSPIGAO & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            End Try
        End If

    End Sub
    Private Sub GetDataForProject(dealID As Integer, projectGot As String)
        _GUIDsVsSPIGAOIDs = Nothing
        Try
            ' Inputs travel through the domain's data slots because DoCallBack's delegate takes no
            ' arguments, so both slots must be set before the call.
            childDomain.SetData("DealID", dealID)
            childDomain.SetData("ProjectGot", projectGot)
            childDomain.DoCallBack(AddressOf clPartnerAppInOtherAppDomain.GetDataForProjectSPIGAO)
            Dim ReturnedError As String = childDomain.GetData("ReturnedError")
            If ReturnedError = "" Then
                Dim DataForProject As String = childDomain.GetData("DataForProject")
                ' Errors can also arrive inside the data text itself, marked by an "ERROR" prefix,
                ' so this check must come before deserializing.
                If DataForProject.StartsWith("ERROR") Then
                    MsgBox(My.Resources.CannotReadWBSFromSpigao & vbNewLine & vbNewLine & DataForProject, MsgBoxStyle.Critical)
                    Exit Sub
                End If
                If DataForProject <> "" Then
                    Dim WBSs As returnedSPIGAOWBS = deserialize(DataForProject)
                    populateWBSSpigao(WBSs)
                Else
                    MsgBox(My.Resources.CannotReadWBSFromSpigao, MsgBoxStyle.Critical)
                End If
            Else
                MsgBox(My.Resources.CannotReadWBSFromSpigao & vbNewLine & vbNewLine & ReturnedError, MsgBoxStyle.Critical)
            End If

        Catch ex As Exception
            MsgBox(My.Resources.CannotAccessSPIGAO & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


End Class
End Namespace
