''' <summary>
''' Pairs a label name with its text in one language, as filled by PMLabelLoader.
''' </summary>
Public Class PMLabel

#Region "Fields"
  Public Name As String
  Public NativeLanguage As String
#End Region

#Region "Constructors"
  Public Sub New(ByVal name As String, ByVal natLang As String)
    Me.Name = name
    Me.NativeLanguage = natLang
  End Sub
#End Region
End Class
