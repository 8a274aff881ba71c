''' <summary>
''' Holds shared text: a double line break, and a support-contact message that begins with it so it
''' can be appended to other messages.
''' </summary>
Module GeneralDeclarations
    Friend dblcrlf As String = Chr(13) & Chr(10) & Chr(13) & Chr(10)
    Friend SupportMessage As String = dblcrlf & "Veuillez contacter le support technique :" & Chr(13) & Chr(10) & "Tél. : +33-(0)1.23.45.67.89" & Chr(13) & Chr(10) & "Email : support@fabrikam.example"
End Module
