''' <summary>
''' Forwards the message body, style, title and the result to return when silent unchanged to
''' QDAPI.Common.MyMsgBoxForAPI and returns that call's result.
''' </summary>
Module MdlCommonIXDAZA

	''' <summary>
	''' Affichage d'un MsgBox (messageBox)
	''' </summary>
	Public Function MsgBox(ByVal BodyMessage As String, Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.Exclamation, _
						   Optional ByVal Title As String = "", Optional ByVal ReturnResultWhenSilent As MsgBoxResult = CType(0, MsgBoxResult)) As MsgBoxResult

		Return QDAPI.Common.MyMsgBoxForAPI(BodyMessage, Style, Title, ReturnResultWhenSilent)

	End Function

End Module
