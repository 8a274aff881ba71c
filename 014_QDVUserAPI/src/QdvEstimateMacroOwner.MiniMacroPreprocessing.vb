' Holds the owner's mini-macro preprocessor and two hooks around compiling and running
' mini-macros. SpeedUpMiniMacroCode scans the custom code for the WBS and minute fields it
' touches. It then rewrites the marker line of the generated declaration code into WBSFields and
' MinuteFields lists, which the generated EntryMethod passes to RestrictFieldsToSpeedUp.
' OnAfterMiniMacroExecute pushes changed macro-button states to the estimate window after a
' successful events run.
Imports System.Text
Imports Ixdaza.UserApi

Partial Friend Class QdvEstimateMacroOwner
    Inherits MacroOwnerBase

#Region "Mini-macro techniques"

    Public Overrides ReadOnly Property MiniMacroProcessor() As MiniMacroPreprocessor
        Get
            Return _MiniMacroProcessor
        End Get
    End Property
    ''' <summary>
    ''' One preprocessor instance per owner, created with the owner and exposed through
    ''' MiniMacroProcessor.
    ''' </summary>
    Private ReadOnly _MiniMacroProcessor As MiniMacroPreprocessor = New EstimateMiniMacroPreprocessor()


    ''' <summary>
    ''' Designed to speed up macro execution: collects the WBS and minute fields used by the macro code
    ''' and declares them in the declaration code.
    ''' </summary>
    Public Overrides Sub SpeedUpMiniMacroCode(ByVal macroCode As StringBuilder, ByVal declarationCode As StringBuilder, ByVal endCode As StringBuilder)
        Dim wbsFields As New List(Of String)
        Dim minuteFields As New List(Of String)

        Dim mc = macroCode.ToString
        ' Markers are matched on an uppercased copy, so any casing is found. Len_HelpText is the
        ' unpadded length and bounds the closing-bracket search.
        Dim HelpText As String = mc.ToUpper & Space(8)
        Dim Len_HelpText As Integer = Len(mc)
        For i As Integer = 1 To Len(mc)
            ' For Wbs.[Cost] at i = 1, the bracket is at y = 10, so the name is the 4 characters
            ' from position 6: Cost. The search looks at most 100 characters ahead.
            If Mid$(HelpText, i, 5) = "WBS.[" Then
                ' entering WBS.[]
                For y As Integer = i + 1 To i + 100
                    If y > Len_HelpText Then
                        Exit For
                    End If
                    If Mid$(HelpText, y, 1) = "]" Then
                        Dim hexd As String = Mid$(HelpText, i + 5, y - (i + 5))
                        ' WBS names are compared ignoring case and stored in the code's own
                        ' casing. Minute names below are stored uppercased and compared exactly.
                        If wbsFields.Contains(hexd, StringComparer.OrdinalIgnoreCase) Then
                            Exit For
                        End If
                        wbsFields.Add(Mid$(mc, i + 5, y - (i + 5)))

                        Exit For
                    End If
                Next
            End If

            If Mid$(HelpText, i, 9) = "MINUTES.[" Then
                ' entering minutes.[]
                For y As Integer = i + 1 To i + 100
                    If y > Len_HelpText Then
                        Exit For
                    End If
                    If Mid$(HelpText, y, 1) = "]" Then
                        Dim hexd As String = Mid$(HelpText, i + 9, y - (i + 9))
                        If minuteFields.Contains(hexd) Then
                            Exit For
                        End If
                        minuteFields.Add(hexd)

                        Exit For
                    End If
                Next
            End If

            ' The first argument is taken as a field name: for Set_Value_To_WBS_Column("Price",
            ' x), the text after the opening parenthesis runs up to the comma and is stored as
            ' PRICE without quotes. If the comma comes first, or there is none within 200
            ' characters, nothing is added.
            If Mid$(HelpText, i, Len("Set_Value_To_WBS_Column")) = "Set_Value_To_WBS_Column".ToUpper Then
                Dim leftString As String = Mid$(HelpText, i + Len("Set_Value_To_WBS_Column") + 1, 200)
                Dim commaPos As Integer = InStr(leftString, ",")
                If commaPos > 1 Then
                    leftString = Left$(leftString, commaPos - 1).Replace("""", "")
                    If leftString <> "" AndAlso Not wbsFields.Contains(leftString) Then
                        wbsFields.Add(leftString)
                    End If
                End If
            End If

            If Mid$(HelpText, i, Len("Set_Value_To_Minute_Column")) = "Set_Value_To_Minute_Column".ToUpper Then
                Dim leftString As String = Mid$(HelpText, i + Len("Set_Value_To_Minute_Column") + 1, 200)
                Dim commaPos As Integer = InStr(leftString, ",")
                If commaPos > 1 Then
                    leftString = Left$(leftString, commaPos - 1).Replace("""", "")
                    If leftString <> "" AndAlso Not minuteFields.Contains(leftString) Then
                        minuteFields.Add(leftString)
                    End If
                End If
            End If
        Next

        Dim cStart As String = declarationCode.ToString
        ' Without the marker the declaration code is left unchanged. With it, the text is rebuilt
        ' as the part before the marker, the two list declarations, then the part after it.
        If InStr(cStart, "'TO BE REPLACED BY USED FIELDS") > 0 Then
            declarationCode.Clear()
            declarationCode.AppendLine(Left$(cStart,
                    InStr(cStart, "'TO BE REPLACED BY USED FIELDS") - 1))
            declarationCode.AppendLine()

            Dim wbsList As String
            wbsList = "Private Shared WBSFields As New List(Of String) From {"
            For Each item As String In wbsFields
                ' A list still equal to its prefix holds no item yet, so the first name gets no
                ' leading comma. Cost and Qty give From {"Cost", "Qty"}, and no names give From
                ' {}.
                If wbsList <> "Private Shared WBSFields As New List(Of String) From {" Then
                    wbsList = wbsList & ", """ & item & """"
                Else
                    wbsList = wbsList & """" & item & """"
                End If
            Next
            If wbsList <> "" Then
                wbsList = wbsList & "}"
                declarationCode.Append(wbsList)
                declarationCode.AppendLine()
            End If

            Dim minuteList As String
            minuteList = "Private Shared MinuteFields As New List(Of String) From {"
            For Each item As String In minuteFields
                If minuteList <> "Private Shared MinuteFields As New List(Of String) From {" Then
                    minuteList = minuteList & ", """ & item & """"
                Else
                    minuteList = minuteList & """" & item & """"
                End If
            Next
            If minuteList <> "" Then
                minuteList = minuteList & "}"
                declarationCode.Append(minuteList)
                declarationCode.AppendLine()
            End If

            declarationCode.AppendLine(Mid$(cStart, InStr(cStart, "'TO BE REPLACED BY USED FIELDS") +
                        Len("'TO BE REPLACED BY USED FIELDS")))
            declarationCode.AppendLine()
        End If

    End Sub

    ''' <summary>
    ''' Only a successful events run updates buttons. Entries 0 to 9 of ButtonStatusForMacro map to
    ''' window buttons 1 to 10. Changed is cleared even when there is no window, so a state is
    ''' pushed at most once.
    ''' </summary>
    Public Overrides Sub OnAfterMiniMacroExecute(ByVal executionSucceeded As Boolean, ByVal forEvents As Boolean)

        'Update mini-macro buttons if applicable
        If executionSucceeded AndAlso forEvents Then
            For i As Integer = 0 To 9
                If underlyingEstimate.ButtonStatusForMacro(i).Changed Then
                    If Not IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
                        underlyingEstimate._InterfaceFrmEstimate.AdaptMacroButton(i + 1, underlyingEstimate.ButtonStatusForMacro(i))
                    End If
                    underlyingEstimate.ButtonStatusForMacro(i).Changed = False
                End If
            Next
        End If

    End Sub

#End Region

End Class
