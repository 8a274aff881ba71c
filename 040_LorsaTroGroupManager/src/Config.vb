''' <summary>
''' The kind of user interface the program shows. The set manager connects its sheets to the ribbon
''' commands only with the ribbon interface; the classic interface has no connectors.
''' </summary>
Public Class Config

    Public Enum UserInterfaceType
        Ribbon
        Classic
    End Enum

    ''' <summary>
    ''' The program's main window is a ribbon window.
    ''' </summary>
    Public Shared UserInterface As UserInterfaceType = UserInterfaceType.Ribbon

End Class
