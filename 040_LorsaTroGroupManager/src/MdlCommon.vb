Module MdlCommon

    ''' <summary>
    ''' The message box of the program: shown, or answered silently, as the core API decides
    ''' (ReturnResultWhenSilent is the answer while the API runs silent).
    ''' </summary>
    Public Function MsgBox(ByVal BodyMessage As String, Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.Exclamation,
                           Optional ByVal Title As String = "", Optional ByVal ReturnResultWhenSilent As MsgBoxResult = CType(0, MsgBoxResult)) As MsgBoxResult

        Return QDAPI.Common.MyMsgBoxForAPI(BodyMessage, Style, Title, ReturnResultWhenSilent)

    End Function

End Module
