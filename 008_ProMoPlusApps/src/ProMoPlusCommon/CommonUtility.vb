Imports System.Globalization
Imports LorsaTro.Data
Imports SpreadsheetGear

Namespace Global.ProMoPlus.Common

    ''' <summary>
    ''' Helpers of the ProMo+ applications. Being a module, its members are reached unqualified
    ''' through "Imports ProMoPlus.Common" as well as through "CommonUtility.". Logging, error
    ''' reporting, file deletion and column letters are those of LorsaTro.Common.CommonUtility; the
    ''' rest reads and writes the defined names of the ProMo+ template workbooks.
    ''' </summary>
    Public Module CommonUtility

        Public Sub HandleGeneralError(ex As Exception, Optional showMessage As Boolean = True, Optional context As String = "")
            LorsaTro.Common.CommonUtility.HandleGeneralError(ex, showMessage, context)
        End Sub

        Public Sub WriteToLog(text As String)
            LorsaTro.Common.CommonUtility.WriteToLog(text)
        End Sub

        Public Sub SafeDeleteFile(fileName As String, Optional throwException As Boolean = False)
            LorsaTro.Common.CommonUtility.SafeDeleteFile(fileName, throwException)
        End Sub

        Public Function GetSpreadsheetLetters(column As Integer) As String
            Return LorsaTro.Common.CommonUtility.GetSpreadsheetLetters(column)
        End Function

        ''' <summary>
        ''' Zero-based index of the last row of the range: Row 2 with RowCount 3 gives 4.
        ''' </summary>
        Public Function RangeLastRow(range As IRange) As Integer
            Return range.Row + range.RowCount - 1
        End Function

        ''' <summary>
        ''' Empty text gives defaultValue; "True"/"False" (any case) and numbers (non-zero is True)
        ''' are read, anything else gives defaultValue.
        ''' </summary>
        Public Function String2Boolean(value As String, defaultValue As Boolean) As Boolean
            If String.IsNullOrWhiteSpace(value) Then Return defaultValue
            Dim result As Boolean
            If Boolean.TryParse(value.Trim(), result) Then Return result
            Dim number As Double
            If Double.TryParse(value.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return number <> 0
            Return defaultValue
        End Function

        ''' <summary>
        ''' The member of enumType named value (any case), or defaultValue when there is none.
        ''' </summary>
        Public Function String2Enum(enumType As Type, value As String, Optional defaultValue As Object = Nothing) As Object
            If Not String.IsNullOrEmpty(value) Then
                For Each name As String In [Enum].GetNames(enumType)
                    If String.Equals(name, value.Trim(), StringComparison.OrdinalIgnoreCase) Then Return [Enum].Parse(enumType, name)
                Next
            End If
            Return defaultValue
        End Function

        Public Sub SafeCloseWorkbook(workbook As IWorkbook)
            If workbook Is Nothing Then Exit Sub
            Try
                workbook.Close()
            Catch ex As Exception
                WriteToLog("SafeCloseWorkbook: " & ex.Message)
            End Try
        End Sub

#Region "Defined names"

        ''' <summary>
        ''' Defines (or redefines) a workbook name. Text starting with "=" is taken as the formula
        ''' the name refers to ("='General Settings'!$C$3", "=TRUE"); any other value becomes a
        ''' constant: numbers, dates (as serial numbers) and booleans as they are, text quoted,
        ''' Nothing or DBNull as empty text.
        ''' </summary>
        Public Sub AddWorkbookName(workbook As IWorkbook, name As String, refersTo As Object)
            workbook.Names.Add(name, ToNameFormula(refersTo))
        End Sub

        ''' <summary>
        ''' Removes the workbook-level name; a sheet-level name of the same name is left.
        ''' </summary>
        Public Sub DeleteWorkbookName(workbook As IWorkbook, name As String)
            For Each n As IName In workbook.Names
                If n.Worksheet Is Nothing AndAlso String.Equals(n.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    n.Delete()
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes the name defined at the level of this sheet, if any.
        ''' </summary>
        Public Sub DeleteWorksheetName(worksheet As IWorksheet, name As String)
            Dim n As IName = worksheet.Names(name)
            If n IsNot Nothing Then n.Delete()
        End Sub

        ''' <summary>
        ''' The value of the name: the value of the (first) cell it refers to, or the value of its
        ''' formula when it refers to no cell. A missing name or an empty value gives defaultValue.
        ''' </summary>
        Public Function GetWorkbookDefinedName(workbook As IWorkbook, name As String, defaultValue As Object) As Object
            Dim n As IName = workbook.Names(name)
            If n Is Nothing Then Return defaultValue
            Dim value As Object
            Dim target As IRange = n.RefersToRange
            If target IsNot Nothing Then
                value = target(0, 0).Value
            Else
                value = workbook.Worksheets(0).EvaluateValue(n.RefersTo)
            End If
            If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then Return defaultValue
            Return value
        End Function

        ''' <summary>
        ''' A name referring to cells gets the value in its (first) cell; any other name, or a
        ''' missing one, is defined as the constant value.
        ''' </summary>
        Public Sub SetWorkbookDefinedName(workbook As IWorkbook, name As String, value As Object)
            Dim n As IName = workbook.Names(name)
            Dim target As IRange = If(n Is Nothing, Nothing, n.RefersToRange)
            If target IsNot Nothing Then
                target(0, 0).Value = value
            Else
                AddWorkbookName(workbook, name, value)
            End If
        End Sub

        Private Function ToNameFormula(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return "="""""
            If TypeOf value Is String Then
                Dim text As String = CStr(value)
                If text.StartsWith("=") Then Return text
                Return "=""" & text.Replace("""", """""") & """"
            End If
            If TypeOf value Is Boolean Then Return If(CBool(value), "=TRUE", "=FALSE")
            If TypeOf value Is Date Then Return "=" & CDate(value).ToOADate().ToString(CultureInfo.InvariantCulture)
            If TypeOf value Is Guid Then Return "=""" & value.ToString() & """"
            Return "=" & Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

#End Region

#Region "Template"

        ''' <summary>
        ''' The TEMPLATE_VERSION of the template; the first templates have none and are version 1.
        ''' </summary>
        Public Function GetPMTemplateVersion(workbook As IWorkbook) As Double
            Dim value As Object = GetWorkbookDefinedName(workbook, "TEMPLATE_VERSION", 1.0)
            Dim version As Double
            If Double.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, version) Then Return version
            Return 1.0
        End Function

        ''' <summary>
        ''' Reads the connection written by PMApplication.SaveConfigToTemplate: the names
        ''' DatabaseType (an EProvider name), server, Database, pmuser ("_USE_WIN_AUTH_" for Windows
        ''' authentication) and password, kept as they were written (encrypted). Names the template
        ''' lacks leave the setting unchanged.
        ''' </summary>
        Public Sub LoadConfig(config As PMConfig, workbook As IWorkbook)
            Dim providerName As String = CStr(GetWorkbookDefinedName(workbook, "DatabaseType", ""))
            Dim provider As EProvider
            If [Enum].TryParse(providerName, True, provider) Then config.DatabaseType = CInt(provider)
            config.Remote_Address = CStr(GetWorkbookDefinedName(workbook, "server", config.Remote_Address))
            config.Remote_Database = CStr(GetWorkbookDefinedName(workbook, "Database", config.Remote_Database))
            Dim login As String = CStr(GetWorkbookDefinedName(workbook, "pmuser", config.Remote_Login))
            config.WindowsAuthentication = (login = "_USE_WIN_AUTH_")
            config.Remote_Login = If(config.WindowsAuthentication, "", login)
            config.Remote_Password = CStr(GetWorkbookDefinedName(workbook, "password", config.Remote_Password))
        End Sub

#End Region

    End Module

End Namespace
