' Lists installed Visual Studio instances through the setup configuration COM API, lets a user
' pick a devenv.exe, and opens a macro in Visual Studio. GetInstalledVsInstances supplies both the
' selector's list and the fallback used when no devenv path is configured. OpenMacroInVisualStudio
' first looks for the path in the API's common settings, then in the first instance found. It then
' writes the macro package into a folder of the temporary directory named after the macro, unpacks
' it there and starts devenv on that folder. Outside the assembly, VsConnectorProvider is the only
' way to create a VsConnector, because its constructor is Friend.
Imports System.IO
Imports Ixdaza.Macro

Namespace Global.QDV_VsConnector

    ''' <summary>
    ''' An installed Visual Studio: its name, version and the path of its devenv.exe.
    ''' </summary>
    Public Class VsSetupInstance
        ''' <summary>
        ''' The defaults are empty strings, so callers never see Nothing from an instance built
        ''' without values.
        ''' </summary>
        Public Property DisplayName As String = ""
        Public Property Version As String = ""
        Public Property DevenvPath As String = ""
    End Class

    ''' <summary>
    ''' The Visual Studio instances installed on the machine, as the setup query API lists them (none
    ''' where the API is not registered).
    ''' </summary>
    Public NotInheritable Class VsSetupConfiguration

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns an empty list where the API is missing; if an error occurs partway, the
        ''' instances gathered before it are still returned.
        ''' </summary>
        Public Shared Function GetInstalledVsInstances() As IList(Of VsSetupInstance)
            Dim instances As New List(Of VsSetupInstance)
            Try
                Dim query As New Microsoft.VisualStudio.Setup.Configuration.SetupConfiguration()
                Dim query2 As Microsoft.VisualStudio.Setup.Configuration.ISetupConfiguration2 = CType(query, Microsoft.VisualStudio.Setup.Configuration.ISetupConfiguration2)
                Dim e As Microsoft.VisualStudio.Setup.Configuration.IEnumSetupInstances = query2.EnumAllInstances()
                ' A one-element buffer: Next fetches one instance per call, and fetched drops to 0
                ' once the enumeration is exhausted.
                Dim found(0) As Microsoft.VisualStudio.Setup.Configuration.ISetupInstance
                Dim fetched As Integer
                Do
                    e.Next(1, found, fetched)
                    If fetched <= 0 Then Exit Do
                    Dim instance As Microsoft.VisualStudio.Setup.Configuration.ISetupInstance2 = CType(found(0), Microsoft.VisualStudio.Setup.Configuration.ISetupInstance2)
                    Dim devenv As String = Path.Combine(instance.GetInstallationPath(), "Common7", "IDE", "devenv.exe")
                    ' Instances whose installation folder has no devenv.exe are left out, so every
                    ' listed path exists at the time of the query.
                    If File.Exists(devenv) Then
                        instances.Add(New VsSetupInstance With {.DisplayName = instance.GetDisplayName(), .Version = instance.GetInstallationVersion(), .DevenvPath = devenv})
                    End If
                Loop
            Catch ex As Exception
                ' No setup query API on this machine: no instance.
            End Try
            Return instances
        End Function

    End Class

    ''' <summary>
    ''' Chooses the devenv.exe that opens the macros: one of the installed instances or a file.
    ''' </summary>
    Public Class DevenvSelector
        Inherits Form

        ''' <summary>
        ''' The controls are built in code, and the constructor arranges them.
        ''' </summary>
        Private ReadOnly lstInstances As New ListBox With {.Dock = DockStyle.Top, .Height = 120}
        Private ReadOnly txtPath As New TextBox With {.Dock = DockStyle.Top}
        Private ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
        Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Private ReadOnly btnBrowse As New Button With {.Text = "..."}
        Private ReadOnly instances As IList(Of VsSetupInstance)

        ''' <summary>
        ''' The devenv.exe chosen (after OK), or the one given before the dialog opens.
        ''' </summary>
        Public Property SelectedDevenvPath As String

        Public Sub New()
            Text = "Visual Studio"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(460, 200)
            AcceptButton = btnOK
            CancelButton = btnCancel
            ' In a right-to-left flow the first control added sits at the right, so Cancel is
            ' rightmost, then OK, then the browse button.
            pnlButtons.Controls.AddRange(New Control() {btnCancel, btnOK, btnBrowse})
            ' Docking is laid out from the last control added back to the first: the button panel
            ' takes the bottom, the list the top, and the path box sits just below the list.
            Controls.Add(txtPath)
            Controls.Add(lstInstances)
            Controls.Add(pnlButtons)
            ' List positions match the positions in instances, which the selection handler relies
            ' on.
            instances = VsSetupConfiguration.GetInstalledVsInstances()
            For Each instance In instances
                lstInstances.Items.Add(instance.DisplayName & " (" & instance.Version & ")")
            Next
            AddHandler lstInstances.SelectedIndexChanged, Sub(s, a)
                                                               ' Selecting an instance copies its path into the
                                                               ' box, where it can still be edited.
                                                               If lstInstances.SelectedIndex >= 0 Then txtPath.Text = instances(lstInstances.SelectedIndex).DevenvPath
                                                           End Sub
            AddHandler btnBrowse.Click, Sub(s, a)
                                            Using dlg As New OpenFileDialog With {.Filter = "devenv.exe|devenv.exe", .CheckFileExists = True}
                                                If dlg.ShowDialog(Me) = DialogResult.OK Then txtPath.Text = dlg.FileName
                                            End Using
                                        End Sub
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' SelectedDevenvPath must be set before the dialog is shown in order to appear here;
            ' Nothing shows as an empty box.
            txtPath.Text = If(SelectedDevenvPath, "")
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            ' Only OK replaces the property, with the trimmed text, which may be empty; cancelling
            ' keeps the earlier value.
            If DialogResult = DialogResult.OK Then SelectedDevenvPath = txtPath.Text.Trim
            MyBase.OnFormClosing(e)
        End Sub

    End Class

    ''' <summary>
    ''' Opens a macro of an owner in Visual Studio: the macro package is unpacked into a folder of the
    ''' temporary directory and devenv opens that folder.
    ''' </summary>
    Public Class VsConnector

        ''' <summary>
        ''' The owner must also implement IMacroContainer, because OpenMacroInVisualStudio casts it
        ''' with DirectCast, which throws otherwise.
        ''' </summary>
        Private ReadOnly macroOwner As QDVUserAPI.IMacroOwner
        Private ReadOnly macroName As String
        Private ReadOnly macroID As String

        Friend Sub New(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String)
            Me.macroOwner = macroOwner
            Me.macroName = macroName
            Me.macroID = macroID
        End Sub

        Public Sub OpenMacroInVisualStudio()
            Dim api As QDAPI.Common = DirectCast(macroOwner, IMacroContainer).QdvApi
            Dim devenv As String = api.CommonSettings.DevenvPathForMacros
            ' With no configured path, the first instance is taken in the order the setup API
            ' enumerates them.
            If String.IsNullOrEmpty(devenv) Then
                Dim instances As IList(Of VsSetupInstance) = VsSetupConfiguration.GetInstalledVsInstances()
                If instances.Count > 0 Then devenv = instances(0).DevenvPath
            End If
            ' A configured path is also checked for existence before anything is unpacked.
            If String.IsNullOrEmpty(devenv) OrElse Not File.Exists(devenv) Then
                QDAPI.Common.MsgBox("Visual Studio was not found.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            ' "#" in the ID becomes "_", so an ID "A#1" gives folder VS_A_1; the same ID reuses
            ' the same folder on later calls.
            Dim folder As String = Path.Combine(api.GeneralTempDirectory, "VS_" & macroID.Replace("#", "_"))
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Dim package As String = Path.Combine(folder, macroName & ".QDVMACRO")
            DirectCast(macroOwner, IMacroContainer).GetMacro(macroID, package, True)
            api.ExpandFile(package, folder, "*.*", "", True, "", "", False, Nothing)
            ' The folder is quoted so that spaces in the temporary path stay inside a single
            ' argument.
            Process.Start(devenv, """" & folder & """")
        End Sub

    End Class

    Public NotInheritable Class VsConnectorProvider

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Builds a connector for one macro; nothing is opened until OpenMacroInVisualStudio is
        ''' called.
        ''' </summary>
        Public Shared Function GetConnector(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String) As VsConnector
            Return New VsConnector(macroOwner, macroName, macroID)
        End Function

    End Class

End Namespace
