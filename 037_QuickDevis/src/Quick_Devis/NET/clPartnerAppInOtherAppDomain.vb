' Runs inside a separate application domain and drives an add-in type named InterfaceSPIGAO purely
' through reflection, using the domain's named data slots as the only channel to the caller.
' InitSPIGAO must run first: it copies the add-in DLLs into a temp folder, loads the entry
' assembly from there, creates one instance and records the outcome in the SPIGAOInitialized slot.
' Every other public Sub checks the initialized state, reads its inputs from slots, invokes one
' add-in method by name and writes the result or an error string back to a slot.
' ListAllProjectsSPIGAO fills the DealGot and ProjectGot slots that the view, data and BPX calls
' read later.
Imports System.IO
Imports QDVUserAPI
Imports LorsaTro.Common.Out

Namespace Quick_Devis.NET
Module clPartnerAppInOtherAppDomain
    ''' <summary>
    ''' Assembly loaded by InitSPIGAO from the temp copy; every later call looks up the
    ''' InterfaceSPIGAO type in it again.
    ''' </summary>
    Private assemblyIULM As System.Reflection.Assembly = Nothing
    ''' <summary>
    ''' Set only when the instance was created; together with _instanceSPIGAO it gates each other
    ''' public call, which otherwise writes an error string to its slot and returns.
    ''' </summary>
    Private _SpigaoIsInitialized As Boolean = False
    Private _instanceSPIGAO As Object = Nothing
    Public Sub InitSPIGAO()
        Try
            ' The host puts the add-in folder and the entry assembly file name into these slots
            ' before calling in; an absent slot yields Nothing.
            Dim folder As String = System.AppDomain.CurrentDomain.GetData("IULMFolder")

            Dim entryAssemblyName As String = System.AppDomain.CurrentDomain.GetData("EntryAssembly")
            ' Returns Nothing after showing a message box when any copy or load fails, so the
            ' GetType call below then throws and the Catch records that message in
            ' SPIGAOInitialized.
            assemblyIULM = loadAllAssembliesInFolder(folder, entryAssemblyName)

            Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
            Dim MMe As System.Reflection.MethodInfo = type.GetMethod("InitSPIGAO")

            ' The constructor takes one string argument; after construction the first element of
            ' the array is read back as the text reported to the host.
            Dim arguments() As Object = New Object() {""}
            _instanceSPIGAO = Activator.CreateInstance(type, arguments)
            If Not IsNothing(_instanceSPIGAO) Then
                Dim retError As String = arguments(0)
                ' The host reads SPIGAOInitialized: here it holds the text returned through the
                ' argument, while the Else and Catch branches store a failure message instead.
                System.AppDomain.CurrentDomain.SetData("SPIGAOInitialized", retError)
                _SpigaoIsInitialized = True
            Else
                System.AppDomain.CurrentDomain.SetData("SPIGAOInitialized", My.Resources.CannotCreateSPIGAOInstance)
            End If
        Catch ex As Exception
            System.AppDomain.CurrentDomain.SetData("SPIGAOInitialized", ex.Message)
        End Try
    End Sub

    Public Sub EditUserSettings()
        ' Cleared first so a value from an earlier call is not mistaken for this call's result.
        System.AppDomain.CurrentDomain.SetData("Returned", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("Returned", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If
        Try
            Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
            ' MMe is typed Object, so Invoke is late-bound; the dialog result is converted to
            ' Integer but not passed to the host, and only exceptions are reported.
            Dim MMe As Object = type.GetMethod("ShowUserSettings")

            Dim arguments() As Object = New Object() {}
            Dim returnValue = MMe.Invoke(_instanceSPIGAO, arguments)
            Dim retDialog As Integer = returnValue
        Catch ex As Exception
            System.AppDomain.CurrentDomain.SetData("Returned", My.Resources.CannotLoadUserSettingsForm & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    Public Sub ListAllProjectsSPIGAO()
        ' Both slots are reset so a cancelled listing leaves DealGot at 0 rather than an earlier
        ' deal id.
        System.AppDomain.CurrentDomain.SetData("DealGot", 0)
        System.AppDomain.CurrentDomain.SetData("Returned", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("Returned", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If
        Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
        Dim MMe As Object = type.GetMethod("ListAllProjects")

        Dim projecArg As Object = Nothing
        ' Invoke copies ByRef parameter values back into the argument array, so after the call
        ' arguments(0) holds the selected project's information.
        Dim arguments() As Object = New Object() {projecArg}
        Dim returnValue = MMe.Invoke(_instanceSPIGAO, arguments)
        Dim retDialog As Integer = returnValue
        Dim vtInfoProjectRetrieved As Object = arguments(0)

        ' A positive return is taken as the chosen deal id: a return of 42 stores 42 in DealGot
        ' and the project info in ProjectGot, while 0 or a negative value leaves DealGot at 0 and
        ' puts CANCELLED in Returned.
        If retDialog > 0 Then
            System.AppDomain.CurrentDomain.SetData("DealGot", retDialog)
            System.AppDomain.CurrentDomain.SetData("ProjectGot", vtInfoProjectRetrieved)
        Else
            System.AppDomain.CurrentDomain.SetData("Returned", "CANCELLED")
        End If
    End Sub

    Public Sub AboutSPIGAOinCD()
        System.AppDomain.CurrentDomain.SetData("ReturnedError", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("ReturnedError", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If

        Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
        Dim MMe As Object = type.GetMethod("AboutSPIGAO")

        Dim arguments() As Object = New Object() {}
        ' The add-in's return value is converted to String and passed to the host unchanged.
        Dim retError As String = MMe.Invoke(_instanceSPIGAO, arguments)
        System.AppDomain.CurrentDomain.SetData("ReturnedError", retError)
    End Sub
    Public Sub View360SPIGAOinCD()
        System.AppDomain.CurrentDomain.SetData("ReturnedError", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("ReturnedError", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If

        ' Depends on ListAllProjectsSPIGAO having filled these slots; an absent slot converts to
        ' Nothing for the project and 0 for the deal id.
        Dim projectnumber As String = System.AppDomain.CurrentDomain.GetData("ProjectGot")
        Dim idDeal As Integer = System.AppDomain.CurrentDomain.GetData("DealGot")

        Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
        Dim MMe As Object = type.GetMethod("View360SPIGAO")

        Dim arguments() As Object = New Object() {projectnumber, idDeal}
        Dim retError As String = MMe.Invoke(_instanceSPIGAO, arguments)
        System.AppDomain.CurrentDomain.SetData("ReturnedError", retError)
    End Sub

    Public Sub ExportDataToSPIGAO()
        ' These inputs are read before the initialization check and come from host-set slots,
        ' unlike ProjectGot, which comes from the project listing.
        Dim dealID As Integer = System.AppDomain.CurrentDomain.GetData("DealID")
        Dim projectID As String = System.AppDomain.CurrentDomain.GetData("ProjectID")
        Dim dataToExport As String = System.AppDomain.CurrentDomain.GetData("DataForExport")

        System.AppDomain.CurrentDomain.SetData("Returned", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("Returned", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If

        Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
        Dim MMe As Object = type.GetMethod("ExportData")

        Dim arguments() As Object = New Object() {dealID, projectID, dataToExport}
        Dim ret As String = MMe.Invoke(_instanceSPIGAO, arguments)
        System.AppDomain.CurrentDomain.SetData("Returned", ret)
    End Sub

    Public Sub GetDataForProjectSPIGAO()
        System.AppDomain.CurrentDomain.SetData("ReturnedError", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("ReturnedError", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If

        ' Combines the host-supplied DealID with the ProjectGot value from the last project
        ' listing.
        Dim idDeal As Integer = System.AppDomain.CurrentDomain.GetData("DealID")
        Dim projectnumber As String = System.AppDomain.CurrentDomain.GetData("ProjectGot")

        Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
        Dim MMe As Object = type.GetMethod("GetDataForProject")

        Dim arguments() As Object = New Object() {idDeal, projectnumber}
        Dim retStr As String = MMe.Invoke(_instanceSPIGAO, arguments)
        ' The result goes to DataForProject, so ReturnedError stays empty when the call succeeds.
        System.AppDomain.CurrentDomain.SetData("DataForProject", retStr)
    End Sub

    Public Sub ShowTheSPIGAOBPX()
        System.AppDomain.CurrentDomain.SetData("ReturnedError", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("ReturnedError", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If

        Dim projectID As String = System.AppDomain.CurrentDomain.GetData("ProjectGot")
        ' The work item id is passed as the string read from the WorkitemID slot.
        Dim idbpx As String = System.AppDomain.CurrentDomain.GetData("WorkitemID")

        Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
        Dim MMe As Object = type.GetMethod("ShowSPIGAOBPX")

        Dim arguments() As Object = New Object() {projectID, idbpx}
        Dim retStr As String = MMe.Invoke(_instanceSPIGAO, arguments)
        System.AppDomain.CurrentDomain.SetData("Returned", retStr)
    End Sub

    Public Sub ImportLocalProjectSPIGAO()
        System.AppDomain.CurrentDomain.SetData("ReturnedError", "")
        If Not _SpigaoIsInitialized OrElse IsNothing(_instanceSPIGAO) Then
            System.AppDomain.CurrentDomain.SetData("ReturnedError", "ERROR: SPIGAO Interface not initialized!")
            Exit Sub
        End If

        Dim type As Type = assemblyIULM.[GetType]("InterfaceSPIGAO.InterfaceSPIGAO")
        Dim MMe As Object = type.GetMethod("ImportLocalProject")

        Dim arguments() As Object = New Object() {}
        ' ImportLocalProject takes no arguments; its string result goes to Returned.
        Dim retStr As String = MMe.Invoke(_instanceSPIGAO, arguments)
        System.AppDomain.CurrentDomain.SetData("Returned", retStr)
    End Sub

    ''' <summary>
    ''' Copies the add-in files into a fixed folder under the user's temp path, then loads the named
    ''' assembly from there, so it and the other copied files sit side by side in the folder
    ''' LoadFrom loads from.
    ''' </summary>
    Private Function loadAllAssembliesInFolder(ByVal folder As String, ByVal returnedAssemblyName As String) As System.Reflection.Assembly
        Dim monAppPath = Application.StartupPath
        Dim myIULMFolder = IO.Path.GetTempPath & "\" & "EDISYSIULM"

        Try
            ' Each failure is shown in a message box and the function returns Nothing instead of
            ' throwing.
            If Not System.IO.Directory.Exists(myIULMFolder) Then
                Directory.CreateDirectory(myIULMFolder)
            End If
        Catch ex As Exception
            Call MsgBox(String.Format("Unable to create folder {0}", myIULMFolder) & vbCrLf & vbCrLf & ex.Message, vbCritical, "", Nothing)
            Return Nothing
        End Try

        Try
            ' The fr subfolder receives the French satellite resource assembly, placed in the
            ' culture folder next to the copied InterfaceSPIGAO.dll.
            If Not System.IO.Directory.Exists(myIULMFolder & "\fr") Then
                Directory.CreateDirectory(myIULMFolder & "\fr")
            End If
        Catch ex As Exception
            Call MsgBox(String.Format("Unable to create folder {0}", myIULMFolder & "\fr") & vbCrLf & vbCrLf & ex.Message, vbCritical, "", Nothing)
            Return Nothing
        End Try

        Dim dllToCopy As New List(Of String)
        ' Names are lowercased and trimmed because CopySPIGAODLLsToMyFolder matches them against
        ' lowercased, trimmed file names.
        dllToCopy.Add("InterfaceSPIGAO.dll".ToLower.Trim)
        Dim retError As String = CopySPIGAODLLsToMyFolder(monAppPath, myIULMFolder, dllToCopy)
        If retError <> "" Then
            Call MsgBox(retError, vbCritical, "", Nothing)
            Return Nothing
        End If

        dllToCopy.Clear()
        dllToCopy.Add("InterfaceSPIGAO.resources.dll".ToLower.Trim)
        retError = CopySPIGAODLLsToMyFolder(monAppPath & "\fr", myIULMFolder & "\fr", dllToCopy)
        If retError <> "" Then
            Call MsgBox(retError, vbCritical, "", Nothing)
            Return Nothing
        End If


        ' Passing Nothing copies every file of the host-supplied folder; it runs after the two
        ' startup-folder copies, so a file of the same name there is compared with the one just
        ' copied and may replace it.
        retError = CopySPIGAODLLsToMyFolder(folder, myIULMFolder, Nothing)
        If retError <> "" Then
            Call MsgBox(retError, vbCritical, "", Nothing)
            Return Nothing
        End If

        Dim returedAssembly As System.Reflection.Assembly = Nothing
        Try
            ' The assembly name is joined to the temp folder path as a plain file name.
            returedAssembly = Reflection.Assembly.LoadFrom(myIULMFolder & "\" & returnedAssemblyName)
        Catch ex As Exception
            Call MsgBox(String.Format("Unable to load add-in assembly: {0}", IO.Path.GetFileNameWithoutExtension(returnedAssemblyName)) & vbCrLf & vbCrLf & ex.Message, vbCritical, "", Nothing)
            Return Nothing
        End Try

        Return returedAssembly
    End Function

    ''' <summary>
    ''' Returns an empty string on success or a formatted error message; a Nothing restrictedList
    ''' means every file qualifies, otherwise only files whose lowercased, trimmed name is in the
    ''' list.
    ''' </summary>
    Private Function CopySPIGAODLLsToMyFolder(ByVal pathForSpigaoDLLs As String, ByVal MyFolder As String, Optional ByVal restrictedList As List(Of String) = Nothing) As String
        Dim di As New IO.DirectoryInfo(pathForSpigaoDLLs)
        ' GetFiles runs outside the Try, so a missing source folder throws to the caller instead
        ' of returning an error string.
        Dim aryFi As IO.FileInfo() = di.GetFiles("*.*")

        Dim copyFromStr As String = ""
        Dim copyToStr As String = ""
        Try
            For Each fi As IO.FileInfo In aryFi
                Dim ok As Boolean = False
                If Not IsNothing(restrictedList) Then
                    If restrictedList.Contains(fi.Name.ToLower.Trim) Then
                        ok = True
                    End If
                Else
                    ok = True
                End If
                If ok Then
                    copyFromStr = fi.FullName
                    copyToStr = MyFolder & "\" & fi.Name

                    ' The -1 defaults make a missing destination always count as different, since
                    ' real lengths and version parts are never negative, so new files are always
                    ' copied.
                    Dim ml As Long = -1
                    Dim majorpart As Integer = -1
                    Dim minorpart As Integer = -1
                    Dim buildpart As Integer = -1
                    Dim majorpartToCopy As Integer = -1
                    Dim minorpartToCopy As Integer = -1
                    Dim buildpartToCopy As Integer = -1

                    If System.IO.File.Exists(MyFolder & "\" & fi.Name) Then
                        Dim file As New System.IO.FileInfo(MyFolder & "\" & fi.Name)
                        ml = file.Length

                        Dim myFileInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(MyFolder & "\" & fi.Name)
                        majorpart = myFileInfo.FileMajorPart
                        minorpart = myFileInfo.FileMinorPart
                        buildpart = myFileInfo.FileBuildPart

                        Dim myInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(copyFromStr)
                        majorpartToCopy = myInfo.FileMajorPart
                        minorpartToCopy = myInfo.FileMinorPart
                        buildpartToCopy = myInfo.FileBuildPart
                    End If

                    ' Copies when the length or the major, minor or build part of the file version
                    ' differs; the revision part is not compared. Example: a 5000-byte 1.2.3
                    ' source over an existing 5000-byte 1.2.3 is skipped, while an existing 1.2.2
                    ' is overwritten.
                    If (fi.Length <> ml) OrElse (majorpart <> majorpartToCopy) OrElse (minorpart <> minorpartToCopy) OrElse (buildpart <> buildpartToCopy) Then
                        fi.CopyTo(MyFolder & "\" & fi.Name, True)
                    End If
                End If
            Next
        Catch ex As Exception
            ' The first failure ends the loop; copyFromStr and copyToStr still name the file being
            ' handled and supply the two format arguments.
            Return String.Format(My.Resources.CannotCopyfileSPIGAO & vbCrLf & vbCrLf & ex.Message, copyFromStr, copyToStr)
        End Try
        Return ""
    End Function

End Module
End Namespace
