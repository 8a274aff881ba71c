Namespace My.Resources

    ''' <summary>
    ''' The strings of the library, read from Resources.resx (embedded as Database_Management_API.Resources).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Database_Management_API.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property Filter_PrimarySorting() As String
            Get
                Return ResourceManager.GetString("Filter_PrimarySorting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Filter_SecondarySorting() As String
            Get
                Return ResourceManager.GetString("Filter_SecondarySorting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Address() As String
            Get
                Return ResourceManager.GetString("Manage_Address", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_BoundDateTime() As String
            Get
                Return ResourceManager.GetString("Manage_BoundDateTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_City() As String
            Get
                Return ResourceManager.GetString("Manage_City", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Company() As String
            Get
                Return ResourceManager.GetString("Manage_Company", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_ContactNr() As String
            Get
                Return ResourceManager.GetString("Manage_ContactNr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_CostAccountant() As String
            Get
                Return ResourceManager.GetString("Manage_CostAccountant", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Country() As String
            Get
                Return ResourceManager.GetString("Manage_Country", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Customer() As String
            Get
                Return ResourceManager.GetString("Manage_Customer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_CustomerNr() As String
            Get
                Return ResourceManager.GetString("Manage_CustomerNr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Email() As String
            Get
                Return ResourceManager.GetString("Manage_Email", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Estimate() As String
            Get
                Return ResourceManager.GetString("Manage_Estimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_EstimatedPrice() As String
            Get
                Return ResourceManager.GetString("Manage_EstimatedPrice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_EstimatedPriceCurrency() As String
            Get
                Return ResourceManager.GetString("Manage_EstimatedPriceCurrency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_EstimateNumber() As String
            Get
                Return ResourceManager.GetString("Manage_EstimateNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Fax() As String
            Get
                Return ResourceManager.GetString("Manage_Fax", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_FirstName() As String
            Get
                Return ResourceManager.GetString("Manage_FirstName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Gender() As String
            Get
                Return ResourceManager.GetString("Manage_Gender", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_LastName() As String
            Get
                Return ResourceManager.GetString("Manage_LastName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_LimitDate() As String
            Get
                Return ResourceManager.GetString("Manage_LimitDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_MrMsSir() As String
            Get
                Return ResourceManager.GetString("Manage_MrMsSir", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Phone() As String
            Get
                Return ResourceManager.GetString("Manage_Phone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Price() As String
            Get
                Return ResourceManager.GetString("Manage_Price", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_ProjectKind() As String
            Get
                Return ResourceManager.GetString("Manage_ProjectKind", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_ProjectManager() As String
            Get
                Return ResourceManager.GetString("Manage_ProjectManager", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_QDVPath() As String
            Get
                Return ResourceManager.GetString("Manage_QDVPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_SubCustomer() As String
            Get
                Return ResourceManager.GetString("Manage_SubCustomer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_Title() As String
            Get
                Return ResourceManager.GetString("Manage_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_ZipCode() As String
            Get
                Return ResourceManager.GetString("Manage_ZipCode", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
