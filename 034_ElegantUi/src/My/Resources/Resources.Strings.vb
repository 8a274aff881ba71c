Namespace My.Resources

    ''' <summary>
    ''' Strings the main window reads that the generated resource module does not declare; their
    ''' values are in Resources.resx beside it.
    ''' </summary>
    Partial Friend Module Resources

        Friend ReadOnly Property OrientationPortrait() As String
            Get
                Return ResourceManager.GetString("OrientationPortrait", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OrientationLandscape() As String
            Get
                Return ResourceManager.GetString("OrientationLandscape", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedPaperSize() As String
            Get
                Return ResourceManager.GetString("SelectedPaperSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WarningX() As String
            Get
                Return ResourceManager.GetString("WarningX", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
