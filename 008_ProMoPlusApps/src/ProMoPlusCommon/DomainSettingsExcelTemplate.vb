Imports SpreadsheetGear
Imports LorsaTro.Common

Namespace Global.ProMoPlus.Common

    ''' <summary>
    ''' The domain settings block of a ProMo+ template: one row per setting on a settings sheet,
    ''' the description in one column and the value, under a workbook name, in another. The texts
    ''' are kept as DomainSettings holds them (encrypted).
    ''' </summary>
    Public NotInheritable Class DomainSettingsExcelTemplate

        Private Shared ReadOnly Settings As String(,) = {
            {"PM_DOMAIN_DEFAULT_SETTINGS", "Domain: use the domain of the current user"},
            {"PM_DOMAIN_CONTEXT_TYPE", "Domain: context type (0 machine, 1 domain, 2 application directory)"},
            {"PM_DOMAIN_NAME", "Domain: name"},
            {"PM_DOMAIN_CONTAINER", "Domain: container"},
            {"PM_DOMAIN_USER", "Domain: user name"},
            {"PM_DOMAIN_PASSWORD", "Domain: password"},
            {"PM_DOMAIN_CONTEXT_OPTIONS", "Domain: context options"}}

        Public Shared Function Exists(workbook As IWorkbook) As Boolean
            Return workbook.Names(Settings(0, 0)) IsNot Nothing
        End Function

        ''' <summary>
        ''' Adds the block from the zero-based row rowIdx on, as the other template settings are
        ''' added: a row whose description cell already holds the description is kept as it is.
        ''' Returns the row after the block. New rows get the default settings.
        ''' </summary>
        Public Shared Function UpdateTemplate(worksheet As IWorksheet, descriptionColumn As String, valueColumn As String, rowIdx As Integer) As Integer
            Dim defaults As Object() = Values(New DomainSettings)
            For i As Integer = 0 To Settings.GetLength(0) - 1
                Dim name As String = Settings(i, 0)
                Dim cellName As String = descriptionColumn & (rowIdx + 1).ToString()
                If worksheet.Range(cellName).Formula <> Settings(i, 1) Then
                    worksheet.Range(cellName).EntireRow.Insert()
                    worksheet.Range(cellName).Formula = Settings(i, 1)
                    worksheet.Range(cellName).HorizontalAlignment = HAlign.Right
                    CommonUtility.DeleteWorksheetName(worksheet, name)
                    CommonUtility.DeleteWorkbookName(worksheet.Workbook, name)
                    CommonUtility.AddWorkbookName(worksheet.Workbook, name, "='" & worksheet.Name & "'!$" & valueColumn & "$" & (rowIdx + 1).ToString())
                    With worksheet.Workbook.Names(name).RefersToRange
                        .Value = defaults(i)
                        .HorizontalAlignment = HAlign.Left
                    End With
                End If
                rowIdx += 1
            Next
            Return rowIdx
        End Function

        Public Shared Sub SaveDomainSettings(domainSettings As DomainSettings, workbook As IWorkbook)
            Dim values As Object() = DomainSettingsExcelTemplate.Values(domainSettings)
            For i As Integer = 0 To Settings.GetLength(0) - 1
                CommonUtility.SetWorkbookDefinedName(workbook, Settings(i, 0), values(i))
            Next
        End Sub

        ''' <summary>
        ''' Reads the block into domainSettings; a template without it leaves them unchanged.
        ''' </summary>
        Public Shared Sub LoadDomainSettings(domainSettings As DomainSettings, workbook As IWorkbook)
            If Not Exists(workbook) Then Exit Sub
            With domainSettings
                .DefaultSettings = CommonUtility.String2Boolean(CStr(CommonUtility.GetWorkbookDefinedName(workbook, Settings(0, 0), .DefaultSettings)), .DefaultSettings)
                .ContextType = CInt(CommonUtility.GetWorkbookDefinedName(workbook, Settings(1, 0), .ContextType))
                .DomainName = CStr(CommonUtility.GetWorkbookDefinedName(workbook, Settings(2, 0), ""))
                .ContainerName = CStr(CommonUtility.GetWorkbookDefinedName(workbook, Settings(3, 0), ""))
                .UserName = CStr(CommonUtility.GetWorkbookDefinedName(workbook, Settings(4, 0), ""))
                .Password = CStr(CommonUtility.GetWorkbookDefinedName(workbook, Settings(5, 0), ""))
                .ContextOptions = CStr(CommonUtility.GetWorkbookDefinedName(workbook, Settings(6, 0), ""))
                .Version = CByte(If(.DefaultSettings, 1, 2))
            End With
        End Sub

        Private Shared Function Values(domainSettings As DomainSettings) As Object()
            With domainSettings
                Return New Object() { .DefaultSettings, .ContextType, .DomainName, .ContainerName, .UserName, .Password, .ContextOptions}
            End With
        End Function

    End Class

End Namespace
