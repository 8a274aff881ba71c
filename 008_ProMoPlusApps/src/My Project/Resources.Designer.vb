Namespace My.Resources

    ''' <summary>
    ''' The strings of the library, read from Resources.resx (embedded as ProMoPlus.Apps.Resources).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ProMoPlus.Apps.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property CanAddPMMenuSheet() As String
            Get
                Return ResourceManager.GetString("CanAddPMMenuSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Categorie() As String
            Get
                Return ResourceManager.GetString("Categorie", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CategorieIndex() As String
            Get
                Return ResourceManager.GetString("CategorieIndex", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnVersion() As String
            Get
                Return ResourceManager.GetString("ColumnVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DateDeCreation() As String
            Get
                Return ResourceManager.GetString("DateDeCreation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatFilesExported() As String
            Get
                Return ResourceManager.GetString("DatFilesExported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DialogFilter_TemplateExcelFiles() As String
            Get
                Return ResourceManager.GetString("DialogFilter_TemplateExcelFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntrezLeCheminDuServeurSVP() As String
            Get
                Return ResourceManager.GetString("EntrezLeCheminDuServeurSVP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntrezLeNomDeLaBaseSVP() As String
            Get
                Return ResourceManager.GetString("EntrezLeNomDeLaBaseSVP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntrezVotreMotDePasseSVP() As String
            Get
                Return ResourceManager.GetString("EntrezVotreMotDePasseSVP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntrezVotreNomDUtilisateurSVP() As String
            Get
                Return ResourceManager.GetString("EntrezVotreNomDUtilisateurSVP", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FailedTemplateValidations() As String
            Get
                Return ResourceManager.GetString("FailedTemplateValidations", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LastChangeDate() As String
            Get
                Return ResourceManager.GetString("LastChangeDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LastQdvPath() As String
            Get
                Return ResourceManager.GetString("LastQdvPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LesDonneesComposant() As String
            Get
                Return ResourceManager.GetString("LesDonneesComposant", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ListImportFromExcelMissingColumn() As String
            Get
                Return ResourceManager.GetString("ListImportFromExcelMissingColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ListImportFromExcelMissingDataWorksheet() As String
            Get
                Return ResourceManager.GetString("ListImportFromExcelMissingDataWorksheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_AddTemplate() As String
            Get
                Return ResourceManager.GetString("MsgBox_AddTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_CreateSQLFile() As String
            Get
                Return ResourceManager.GetString("MsgBox_CreateSQLFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_CreateSQLFile_Title() As String
            Get
                Return ResourceManager.GetString("MsgBox_CreateSQLFile_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_PMApplicationCreated() As String
            Get
                Return ResourceManager.GetString("MsgBox_PMApplicationCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_PMApplicationCreated_Title() As String
            Get
                Return ResourceManager.GetString("MsgBox_PMApplicationCreated_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_PMTemplateSaved() As String
            Get
                Return ResourceManager.GetString("MsgBox_PMTemplateSaved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_PMTemplateSaved_Title() As String
            Get
                Return ResourceManager.GetString("MsgBox_PMTemplateSaved_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_SQLFileCreated() As String
            Get
                Return ResourceManager.GetString("MsgBox_SQLFileCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBox_SQLFileCreated_Title() As String
            Get
                Return ResourceManager.GetString("MsgBox_SQLFileCreated_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxDeletePMapp() As String
            Get
                Return ResourceManager.GetString("MsgBoxDeletePMapp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxDeletePMappCaption() As String
            Get
                Return ResourceManager.GetString("MsgBoxDeletePMappCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxInvalidPMTemplateExcelFile() As String
            Get
                Return ResourceManager.GetString("MsgBoxInvalidPMTemplateExcelFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxLicensingDatabaseIsEmpty() As String
            Get
                Return ResourceManager.GetString("MsgBoxLicensingDatabaseIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxLicensingPasswordIsEmpty() As String
            Get
                Return ResourceManager.GetString("MsgBoxLicensingPasswordIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxLicensingServerIsEmpty() As String
            Get
                Return ResourceManager.GetString("MsgBoxLicensingServerIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxLicensingUserNameIsEmpty() As String
            Get
                Return ResourceManager.GetString("MsgBoxLicensingUserNameIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxNewPMappName() As String
            Get
                Return ResourceManager.GetString("MsgBoxNewPMappName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxNewPMappNameCaption() As String
            Get
                Return ResourceManager.GetString("MsgBoxNewPMappNameCaption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxPMappNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("MsgBoxPMappNameAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxPMappNameIsEmpty() As String
            Get
                Return ResourceManager.GetString("MsgBoxPMappNameIsEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Numero() As String
            Get
                Return ResourceManager.GetString("Numero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasDeMotDePasse() As String
            Get
                Return ResourceManager.GetString("PasDeMotDePasse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasDeNomDeBase() As String
            Get
                Return ResourceManager.GetString("PasDeNomDeBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasDeNomDUtilisateur() As String
            Get
                Return ResourceManager.GetString("PasDeNomDUtilisateur", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasDeServeur() As String
            Get
                Return ResourceManager.GetString("PasDeServeur", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProjectCreationDate() As String
            Get
                Return ResourceManager.GetString("ProjectCreationDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QModifierLeNumeroDeProjet() As String
            Get
                Return ResourceManager.GetString("QModifierLeNumeroDeProjet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QVoulezVousChangerLeNumeroDeProjet() As String
            Get
                Return ResourceManager.GetString("QVoulezVousChangerLeNumeroDeProjet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectDatFolder() As String
            Get
                Return ResourceManager.GetString("SelectDatFolder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectTEMPLATE() As String
            Get
                Return ResourceManager.GetString("SelectTEMPLATE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServeurUnique() As String
            Get
                Return ResourceManager.GetString("ServeurUnique", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SupportedChars() As String
            Get
                Return ResourceManager.GetString("SupportedChars", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateRepairSuccessful() As String
            Get
                Return ResourceManager.GetString("TemplateRepairSuccessful", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateValidationSuccesful() As String
            Get
                Return ResourceManager.GetString("TemplateValidationSuccesful", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tous() As String
            Get
                Return ResourceManager.GetString("Tous", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Utilisateur() As String
            Get
                Return ResourceManager.GetString("Utilisateur", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
