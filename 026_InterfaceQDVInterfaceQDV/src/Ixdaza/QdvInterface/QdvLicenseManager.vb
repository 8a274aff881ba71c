Imports LorsaTro.Common

Namespace Global.Ixdaza.QdvInterface

    ''' <summary>
    ''' The licence check of the calls made from outside the program (Qdv.LicenseManager, and the user API
    ''' objects the interface hands out): while no licence runs, each checked call first shows the
    ''' no-licence notice, which closes itself after a while, as macros run without a programming licence do.
    ''' </summary>
    Friend Class QdvLicenseManager
        Implements QDVUserAPI.ILicenseManager

        Private ReadOnly _Qdv As Qdv

        Public Sub New(qdv As Qdv)
            _Qdv = qdv
        End Sub

        Public Sub CheckLicense() Implements QDVUserAPI.ILicenseManager.CheckLicense
            If _Qdv.Edition <> LicenseVersion.QDV7Versions.NoLicense Then Return

            Using notice As New QDVUserAPI.NoLicense()
                notice.ShowDialog()
            End Using
        End Sub

    End Class

End Namespace
