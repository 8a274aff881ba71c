' Edits the estimate's auto-numbering rules: seven level rules, each with a fixed prefix, a
' variable value of numeric, letter or Roman type, a case flag and an increment. The level in
' NbLevel picks which PlaceNB entry the editing controls are bound to. ReadNBStructure copies that
' entry into the controls and SaveNBStructure copies the controls back; both raise ReadWrite so
' the change handlers ignore their own writes. Text edits and level changes go through
' AutoTextChanged, which saves the level and relabels the preview tree through ReadAll and
' AddExpandedPositions. OK stores the rules in MyNumberingArray and closes; Apply also stores them
' and can renumber the whole estimate or one branch inside an undo transaction.
Imports System.Windows.Forms
Imports MelneRia
Imports QDAPI.Common
Namespace Quick_Devis.NET
Partial Class frmAutoNumbering
	Inherits MelneRia.WebForm
    ''' <summary>
    ''' Set only by OK and stays False if the form is closed any other way, so it tells whether the
    ''' edited rules were confirmed.
    ''' </summary>
    Friend PickChanges As Boolean = False
	''' <summary>
	''' Read with WasInAutoMode by the auto-numbering checkbox: the renumbering warning is shown
	''' only once data is loaded and auto mode is being newly turned on.
	''' </summary>
	Friend DataLoaded As Boolean = False
    Friend WasInAutoMode As Boolean = False
	''' <summary>
	''' Task index of the selected task. When it is empty, the branch option stays disabled and
	''' Apply on that option only beeps.
	''' </summary>
	Friend TaskIndexPassed As String = ""
	Friend TaskLabelPassed As String = ""
	''' <summary>
	''' Parent label passed to RenumberBoq and used in the undo description of a branch renumbering.
	''' </summary>
	Friend TaskLabelParentPassed As String = ""
    Friend NumerotationType As String = "Numeric"
	Dim AvoidChanges As Boolean = False
    ''' <summary>
    ''' The key filter accepts only these upper-case Roman digits, so lower-case numerals are
    ''' refused.
    ''' </summary>
    Private legalCharsRoman As String = "IVXLCDM"
    Private legalCharsNumeric As String = "0123456789"
    Public MyNumberingArray As New QDAPI.NumberingRules
    Private TextFunction As String
    ''' <summary>
    ''' One rule per level: index 0 to 6 holds levels 1 to 7. The plus and minus buttons keep the
    ''' level box within 1 to 7, so the level minus one indexes this array.
    ''' </summary>
    Private PlaceNB(6) As QDAPI.NumberingRules.Rules
    ''' <summary>
    ''' Type code of the level being edited: 1 numeric, 2 letters, 3 Roman. The radio handlers set
    ''' it and ReadNBStructure matches on it.
    ''' </summary>
    Dim TypeEnCours As QDAPI.NumberingRules.Type_NB
    ''' <summary>
    ''' True while code itself writes the controls or the rule array. The radio handlers and
    ''' AutoTextChanged do nothing then, so loading a level neither clears its value nor saves
    ''' half-loaded data.
    ''' </summary>
    Dim ReadWrite As Boolean = True
    ''' <summary>
    ''' Case of a letter value, taken from its last character in AutoTextChanged and stored as
    ''' NB_Ucase.
    ''' </summary>
    Dim Majuscule As Boolean = False
    Friend Sub New(frmEstimate As frmEstimate)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        Me.frmEstimate = frmEstimate
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        CallBackControls.Add(TextBoxBegins)     ' register for VK_return key press
        CallBackControls.Add(TextBoxIncrement)
        CallBackControls.Add(TextBoxVariable)
        SetControlVisible(btnApply, False) ' This button not useful at that moment.
        ' Homologation 14.3
        HooverButtons.Add(btnInfo, lblText)
    End Sub


	Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoNumbering.CheckedChanged

        ' Confirmation is asked only when the user turns auto mode on after loading and it was not
        ' on before. Declining unchecks the box, which re-enters this handler and takes the manual
        ' branch below.
        If chkAutoNumbering.Checked And DataLoaded And WasInAutoMode = False Then
            If MdlCommonQDV.MsgBox(My.Resources.Resources.Autonumbering_Msg_AutoRenumberWillHappen & vbNewLine & vbNewLine & My.Resources.Resources.General_Msg_AreYouSure, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.Resources.Autonumbering_Msg_ConfirmRenumbering, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                chkAutoNumbering.Checked = False
            End If
        End If

        If chkAutoNumbering.Checked Then    'there is no full manual mode when auto-numbering
            RdbRenumberAll.Checked = True
            RdbRenumberAll.Enabled = False
            RdbRenumberBranch.Enabled = False
            ' Setting RdbRenumberAll.Checked above fires its handler, which shows Apply, so Apply
            ' is hidden again afterwards.
            SetControlVisible(btnApply, False)

        Else
            RdbRenumberAll.Checked = False
            RdbRenumberAll.Enabled = True

            RdbRenumberBranch.Checked = False
            ' Renumbering a branch needs a task index to start from.
            RdbRenumberBranch.Enabled = TaskIndexPassed <> ""
        End If
    End Sub

    Private Sub frmAutoNumbering_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetControlVisible(btnApply, False)

        'Read the array structure from the current estimate
        MyNumberingArray = Me.frmEstimate.MatchingEstimate.NumberingArray
        PlaceNB = MyNumberingArray.NumberingArray
        ' Order matters here: the controls are filled while ReadWrite is raised, then handlers are
        ' enabled, then AutoTextChanged saves the level and draws the preview.
        ReadNBStructure()
        ReadWrite = False
        AutoTextChanged()
        TreeView1.ExpandAll()

        ' With no task index, the branch option is disabled.
        If TaskIndexPassed = "" Then ' then there is no selectable node to run RdbRenumberBranch 
            RdbRenumberBranch.Enabled = False 'the situation: when one creates a first compartment to structure the control budget.
        End If

        If Me.frmEstimate.MatchingEstimate.UserPath <> "" Then
        End If
    End Sub

    Private Sub MinusLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinusLevel.Click

        ' Moving to another level loads that level's rule and then saves it back, with any
        ' defaults that ReadNBStructure filled in.
        If Val(NbLevel.Text) > 1 Then
            NbLevel.Text = Val(NbLevel.Text) - 1
            ReadNBStructure()
            AutoTextChanged()
            TextBoxVariable.Focus()
            TextBoxVariable.Select()
        End If
    End Sub

    Private Sub PlusLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlusLevel.Click
        ' The upper bound 7 keeps the array index at 6 or below.
        If Val(NbLevel.Text) < 7 Then
            NbLevel.Text = Val(NbLevel.Text) + 1
            ReadNBStructure()
            AutoTextChanged()
            TextBoxVariable.Focus()
            TextBoxVariable.Select()
        End If
    End Sub

    Private Sub TextBoxBegins_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxBegins.TextChanged
        AutoTextChanged()
    End Sub
    Private Sub TextBoxVariable_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxVariable.KeyPress
        Dim stringEntered As String = e.KeyChar
        Dim AsciCodeEntered As Integer = Asc(e.KeyChar)

		Dim charPos As Integer
        ' Backspace (code 8) is always let through so text can be deleted. Other keys must fit the
        ' current value type; a refused key is replaced and beeps. With no type button checked,
        ' charPos stays 0 and the key is accepted.
        If Not (AsciCodeEntered = 8) Then 'Then there is something wrong
            If RadioButtonRoman.Checked Then
                charPos = stringEntered.ToString.IndexOfAny(legalCharsRoman.ToCharArray())
            ElseIf RadioButtonNumeric.Checked Then
                charPos = stringEntered.ToString.IndexOfAny(legalCharsNumeric.ToCharArray())
            ElseIf RadioButtonText.Checked Then
                ' Letters are ASCII A to Z (65-90) or a to z (97-122); accented letters and digits
                ' are refused.
                If AsciCodeEntered >= 65 And AsciCodeEntered < 91 Then
                    charPos = 0
                ElseIf AsciCodeEntered >= 97 And AsciCodeEntered < 123 Then
                    charPos = 0
                Else
                    charPos = -1
                End If
            End If
            If charPos = -1 Then
                e.KeyChar = ""
                Beep()
            End If
        End If
    End Sub

    Private Sub TextBoxVariable_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxVariable.TextChanged
        AutoTextChanged()
    End Sub

    Private Sub TextBoxIncrement_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxIncrement.KeyPress
        Dim stringEntered As String = e.KeyChar
		Dim charPos As Integer
        ' Digits only, so the increment cannot be typed as negative or fractional.
        If Not (Asc(e.KeyChar) = 8) Then
            charPos = stringEntered.ToString.IndexOfAny(legalCharsNumeric.ToCharArray())
            If charPos = -1 Then
                e.KeyChar = ""
                Beep()
            End If
        End If
    End Sub

    Private Sub TextBoxIncrement_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxIncrement.TextChanged
        AutoTextChanged()
    End Sub

    Private Sub RadioButtonNumeric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonNumeric.CheckedChanged
        If ReadWrite = False Then
            If RadioButtonNumeric.Checked Then
                ' The type code is set before the value is cleared because clearing a non-empty
                ' box fires TextChanged, and the save it triggers must record the new type. The
                ' old value is cleared because it may not be valid for the new type.
                TypeEnCours = 1
                TextBoxVariable.Text = ""
                TextBoxVariable.Focus()
                TextBoxVariable.Select()
            End If
        End If

    End Sub

    Private Sub RadioButtonText_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonText.CheckedChanged
        If ReadWrite = False Then
            If RadioButtonText.Checked Then
                TypeEnCours = 2
                TextBoxVariable.Text = ""
                TextBoxVariable.Focus()
                TextBoxVariable.Select()
            End If
        End If
    End Sub

    Private Sub RadioButtonRoman_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonRoman.CheckedChanged
        If ReadWrite = False Then
            If RadioButtonRoman.Checked Then
                TypeEnCours = 3
                TextBoxVariable.Text = ""
                TextBoxVariable.Focus()
                TextBoxVariable.Select()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Computes the next value of the current level from its variable and increment, then saves the
    ''' level and refreshes the preview. Does nothing while ReadWrite is raised.
    ''' </summary>
    Private Sub AutoTextChanged()

        Dim Compteur As Long
        Dim nbChar As Integer
        Dim Pas As Integer
        Dim Niveau As String
        Dim NiveauMax As Integer = Val(NbLevel.Text) - 1

        If ReadWrite = False Then
            If RadioButtonRoman.Checked Then
                Pas = Val(TextBoxIncrement.Text)
                Compteur = MdlCommonQDV.RomanToDecimal(TextBoxVariable.Text)
                Compteur = Compteur + Pas
                Niveau = MdlCommonQDV.DecimalToRoman(Compteur)
            ElseIf RadioButtonNumeric.Checked Then
                Pas = Val(TextBoxIncrement.Text)
                Compteur = Val(TextBoxVariable.Text)
                Compteur = Compteur + Pas
                ' A leading zero keeps the width: variable 007 with increment 1 gives 8, formatted
                ' with D3 as 008. Without a leading zero, 7 + 1 simply gives 8.
                If TextBoxVariable.Text.StartsWith("0") Then
                    nbChar = TextBoxVariable.Text.Length
                    Niveau = Compteur.ToString("D" + Trim(Str(nbChar)))
                Else

                    Niveau = Trim(Str(Compteur))
                End If
            ElseIf RadioButtonText.Checked Then
                ' The case of the last character sets Majuscule; a non-letter leaves its previous
                ' value.
                Dim Lettre As String = Strings.Right(TextBoxVariable.Text, 1)
                Compteur = Asc(CChar(Lettre))
                If Compteur >= 65 And Compteur < 91 Then
                    Majuscule = True
                ElseIf Compteur >= 97 And Compteur < 123 Then
                    Majuscule = False
                End If
                Pas = Val(TextBoxIncrement.Text)
                ' The value is upper-cased before conversion, and the recorded case is applied to
                ' the result afterwards.
                Compteur = QDAPI.Common.GetColumnAsNumber(UCase(TextBoxVariable.Text))
                Compteur = Compteur + Pas

                Lettre = QDAPI.Common.GetColumnAsLetters(Compteur)
                If Majuscule Then
                    Lettre = Lettre.ToUpper
                Else
                    Lettre = Lettre.ToLower
                End If
            End If
            ' The save runs on each call while ReadWrite is low, so PlaceNB keeps what the
            ' controls show for this level.
            SaveNBStructure()
            ReadAll(NiveauMax + 1)
        End If
    End Sub
    Private Sub SaveNBStructure()
        Dim ActualLevel As Integer = Val(NbLevel.Text) - 1
        ' Raised while writing so no handler reacts. NB_start is the level's fixed prefix and
        ' NB_Variable its value text.
        ReadWrite = True
        PlaceNB(ActualLevel).NB_Level = Val(NbLevel.Text)
        PlaceNB(ActualLevel).NB_start = TextBoxBegins.Text
        PlaceNB(ActualLevel).NB_Variable = TextBoxVariable.Text
        PlaceNB(ActualLevel).NB_Ucase = Majuscule
        PlaceNB(ActualLevel).NB_Type = TypeEnCours
        PlaceNB(ActualLevel).NB_Pas = Val(TextBoxIncrement.Text)
        ReadWrite = False
    End Sub

    Private Sub ReadNBStructure()
        Dim ActualLevel As Integer = Val(NbLevel.Text) - 1
        ReadWrite = True
        NbLevel.Text = ActualLevel + 1
        TextBoxBegins.Text = PlaceNB(ActualLevel).NB_start
        TextBoxVariable.Text = PlaceNB(ActualLevel).NB_Variable
        ' A level with no type yet inherits the type of the level above, but level 1 keeps 0 and
        ' no type button is changed for it. An increment of 0 is stored as 1.
        If PlaceNB(ActualLevel).NB_Type = 0 And ActualLevel <> 0 Then
            PlaceNB(ActualLevel).NB_Type = PlaceNB(ActualLevel - 1).NB_Type
        End If
        TypeEnCours = PlaceNB(ActualLevel).NB_Type
        If PlaceNB(ActualLevel).NB_Pas = 0 Then
            PlaceNB(ActualLevel).NB_Pas = 1
        End If
        TextBoxIncrement.Text = PlaceNB(ActualLevel).NB_Pas
        Select Case TypeEnCours
            Case 1
                ' Checking a radio here fires its handler, but ReadWrite is raised, so the value
                ' box is not cleared.
                RadioButtonNumeric.Checked = True
            Case 2
                RadioButtonText.Checked = True
            Case 3
                RadioButtonRoman.Checked = True
        End Select
        ReadAll(ActualLevel + 1)
        ReadWrite = False
    End Sub

    ''' <summary>
    ''' Builds each level's preview label by joining the prefix and value of all levels up to it.
    ''' With level 1 prefix A and value 1, and level 2 prefix . and value 2, the labels are A1 and
    ''' A1.2. All seven labels are built, whichever level is being edited.
    ''' </summary>
    Private Sub ReadAll(ByVal NiveauMax As Integer)
        Dim Niveau(6) As String
        Dim Concat As String = ""

        Dim rootNode As TreeNode = TreeView1.Nodes(0)
        NiveauMax = NiveauMax - 1 '0-6
        For i As Integer = 0 To 6
            Concat = Concat & PlaceNB(i).NB_start & PlaceNB(i).NB_Variable
            Niveau(i) = Concat
        Next
        TreeView1.ExpandAll()
        AddExpandedPositions(rootNode, 0, Niveau)

        ' if there is a change in autonumbering,
        ' then a renumbering is required for it to have effect.
        If chkAutoNumbering.Checked Then
            RdbRenumberAll.Checked = True
            RdbRenumberAll.Enabled = False
            RdbRenumberBranch.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Walks the preview tree depth-first. Each child gets the label at a running position that
    ''' grows with each child and is passed down, so in a single chain the node at depth k gets
    ''' label k-1. The walk stops once the position reaches 7, the size of the label array.
    ''' </summary>
    Private Sub AddExpandedPositions(ByVal node As TreeNode, ByVal PosOnscreen As Integer, ByVal TextLabel() As String)
        If PosOnscreen < 7 Then
            For Each ChildNode As TreeNode In node.Nodes
                ChildNode.Text = TextLabel(PosOnscreen)
                PosOnscreen = PosOnscreen + 1
                AddExpandedPositions(ChildNode, PosOnscreen, TextLabel)
            Next
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        'Here apply the new list to the string array
        'Read array from the box (store this structure locally)
        SaveNBStructure()
        ' The current level is saved and the rules are handed to MyNumberingArray before any
        ' renumbering, so renumbering uses what is on screen.
        MyNumberingArray.NumberingArray = PlaceNB

        If RdbRenumberAll.Checked Then

            Dim myNB As QDAPI.NumberingRules
            Dim CurrentNodeKey As String
            Try

                'is the user sure he wants to renumber the entire estimate
                If MdlCommonQDV.MsgBox(My.Resources.Resources.Autonumbering_Msg_EntireEstimateWillBeRenumbered & vbNewLine & vbNewLine & _
                                       My.Resources.Resources.General_Msg_AreYouSure, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.Resources.Autonumbering_Msg_ConfirmRenumbering, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then Exit Sub

                'Prepare the data
                myNB = New QDAPI.NumberingRules

                'Save the node key to recover it after repainting...
                CurrentNodeKey = ""
                'to recover the selected node in case focus is lost.
                If Me.frmEstimate.TreeView1.SelectedNode IsNot Nothing Then
                    ' Only the first 24 characters of the selected node's tag are kept as the key
                    ' for reselecting it after the repaint.
                    CurrentNodeKey = Strings.Left(CStr(Me.frmEstimate.TreeView1.SelectedNode.Tag), 24)
                End If

                myNB = Me.MyNumberingArray

                'The line here calls the code that makes the change, 
                'This code passes the given path to the root object
                Me.frmEstimate.clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_RenumberAllTasks, Nothing, False)
                ' Renumbering, commit and repaint share one try: any failure rolls back the undo
                ' transaction and shows the reason. Errors outside it go to MyError.
                Try
                    ' An empty parent label and task index make the renumbering cover the whole
                    ' estimate rather than one branch.
                    Me.frmEstimate.clUndo.RenumberBoq(myNB, "", "", 0)
                    Me.frmEstimate.clUndo.CommitTransaction(Nothing)
                    Me.frmEstimate.RepaintTreeViewAndSelectTask(CurrentNodeKey, True, Nothing)
                Catch ex As Exception
                    Me.frmEstimate.clUndo.RollBackTransaction()
                    MdlCommonQDV.MsgBox(My.Resources.Resources.Autonumbering_Msg_CannotRenumber & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, My.Resources.Resources.General_Error, 0)
                End Try

            Catch ex As Exception
                MyError(ex, True)
            End Try
        End If

        If RdbRenumberBranch.Checked Then ' Then there is an arborescence to renumber
            Try
                ' Without a task index there is no branch to renumber, so the click only beeps.
                If TaskIndexPassed <> "" Then
                    'is the user sure he wants to renumber the selected branch
                    If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Autonumbering_Msg_SelectedBranchWillBeRenumbered, TaskLabelPassed) & vbNewLine & vbNewLine & _
                                           My.Resources.Resources.General_Msg_AreYouSure, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.Resources.Autonumbering_Msg_ConfirmRenumbering, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then Exit Sub
                    Dim myNB As QDAPI.NumberingRules
                    myNB = New QDAPI.NumberingRules
                    myNB = Me.MyNumberingArray
                    'Change may have to be reapplied if the user wasn't satisfied...
                    Me.frmEstimate.clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_RenumberTask, TaskLabelParentPassed), Nothing, False)
                    Try
                        '(NB,First Level Minute,First Level minute Index)
                        Me.frmEstimate.clUndo.RenumberBoq(myNB, TaskLabelParentPassed, TaskIndexPassed, 0)
                        Me.frmEstimate.clUndo.CommitTransaction(Nothing)
                        ' After the repaint, the renumbered task is reselected by its index.
                        Me.frmEstimate.RepaintTreeViewAndSelectTask(TaskIndexPassed, True, Nothing)
                    Catch ex As Exception
                        Me.frmEstimate.clUndo.RollBackTransaction()
                        MdlCommonQDV.MsgBox(My.Resources.Resources.Autonumbering_Msg_CannotRenumber & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, My.Resources.Resources.General_Error, 0)
                    End Try
                Else
                    Beep()
                End If
            Catch ex As Exception
                MyError(ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles both options: Apply is shown once either is checked, and this handler never hides
    ''' it.
    ''' </summary>
    Private Sub RdbRenumberAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdbRenumberBranch.CheckedChanged, RdbRenumberAll.CheckedChanged
        ' Apply button activated
        If RdbRenumberAll.Checked Or
           RdbRenumberBranch.Checked Then SetControlVisible(btnApply, True)
    End Sub

	Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        ' Flags confirmation, then saves the current level and stores all rules before closing.
        PickChanges = True
        SaveNBStructure()
        MyNumberingArray.NumberingArray = PlaceNB
        Me.Close()
    End Sub
    ' <START 'Homologation 14.3'>
    Private Sub btnInfo_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.MouseHover
        ' Postions of the message
        Dim btnLoc As New Point
        ' The tip label is placed left of the button with its right edge 3 pixels short of the
        ' button, and 16 pixels below the button's top.
        btnLoc.X = btnInfo.Location.X - lblText.Width - 3
        btnLoc.Y = btnInfo.Location.Y + 16
        ' display information message
        lblText.Location = btnLoc
        lblText.Visible = True
    End Sub

    Private Sub btnInfo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.MouseLeave
        ' hide information message
        lblText.Visible = False
    End Sub
    ' <END 'Homologation 14.3'>
    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' Preview nodes carry their level number in Tag. Tag 0 selects nothing; any other level is
        ' loaded into the editor.
        Dim Niveau As Integer = CInt(e.Node.Tag)
        If Val(Niveau) = 0 Then Exit Sub
        NbLevel.Text = Niveau
        ReadNBStructure()
        TextBoxVariable.Focus()
        TextBoxVariable.Select()
    End Sub

    Private Sub frmAutoNumbering_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' F1 opens the help topic Number_Sketch, and marking the event handled stops the default
        ' help handling.
        MelneRia.clHelp.GetHelp(Me, "Number_Sketch", "")
        hlpevent.Handled = True
    End Sub
End Class
End Namespace
