Imports System.Data.SQLite
Imports QDAPI
Imports My.Resources

Namespace Quick_Devis.NET
Public Class frmSetDetails
    Private curEstimate As Estimate
    Private Taskindex$
#Region "Methods & Functions"
    ''' <summary>
    ''' Retournes le niveau de dépliage sélectionné
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetLevel As Integer
        Get
            If cmbLevel.SelectedIndex < 1 Then
                ' Nothing becomes 0 here, so a blank or missing selection leaves the depth
                ' settings alone.
                Return Nothing
            Else
                ' Items are "", Level1..Level8, NoCollapsing, so Level1 gives 2, Level8 gives 9
                ' and NoCollapsing gives 10.
                Return cmbLevel.SelectedIndex + 1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Appliquons les différents réglages
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        Dim level% = GetLevel
        Dim CmdeSQL As New SQLiteCommand("", curEstimate.EstimateConnection)
        If level > 0 Then
            'Masquons tous les Minutes d'un niveau inférieurs à level si c'est un niveau déplié (<> tout déplié)
            CmdeSQL.CommandText = "Update Minutes Set SetVisibility = 0 Where ProgressStatementItBelongs = " & CStr(curEstimate.ProgressStatement) & ExtendWhereClauseForMinutes() &
                " AND Setdepth < " & level - 1 & " AND SetVisibility = 1"
            CmdeSQL.ExecuteNonQuery()
            'Parcourons les éléments de base (tempo et désaffecté) pour réafficher ceux du niveau demandé (niveau 10 = tout déplié)
            If level < 10 Then
                'on élimine le BOQ, car ça parait plus logique
                CmdeSQL.CommandText = "Select TaskIndex, LineNumber from Minutes Where ProgressStatementItBelongs = " & CStr(curEstimate.ProgressStatement) & ExtendWhereClauseForMinutes() &
                    " AND Setdepth = " & level & " AND ReferenceToInternalArticle = ''"
                Dim da1 As New SQLiteDataAdapter(CmdeSQL)
                Dim dt1 As New DataTable
                da1.Fill(dt1)
                For Each row As DataRow In dt1.Rows
                    CmdeSQL.CommandText = "Update Minutes Set SetVisibility = 1 Where ProgressStatementItBelongs = " & CStr(curEstimate.ProgressStatement) &
                        " AND Taskindex = '" & Replace(row(0).ToString, "'", "''") & "' AND LineNumber = " & row(1) - 1 &
                        " AND Setdepth = " & level - 1 & " AND SetVisibility = 0"
                    CmdeSQL.ExecuteNonQuery()
                Next
            End If
        End If
        ' chkBase is only enabled in this case, so its state is ignored otherwise.
        If curEstimate.DatabaseOfEstimate Then
            ' An indeterminate check state leaves base components unchanged.
            Select Case chkBase.CheckState
                Case CheckState.Checked
                    'réafficher tous les composants de base d'une tache exécutante ou d'une branche supérieure
                    'parcourons tous les détails de la branche exécutante soit un ensemble de la branche exécutante
                    frmestimate.RepaintTreeView3()
                    'La réorganisation se faisant par le LocalArticleHash, il n'est même plus nécessaire de reprendre la logique de recensement des affichages
                    'qui mélangeait un peu référence externe et référence interne
                    CmdeSQL.CommandText = "Select ReferenceToInternalArticle, RowID From Minutes Where ProgressStatementItBelongs = " & CStr(curEstimate.ProgressStatement) &
                        ExtendWhereClauseForMinutes() & " AND SetVisibility = 0 AND ReferenceToInternalArticle <> ''"
                    Dim da As New SQLiteDataAdapter(CmdeSQL)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    CmdeSQL.CommandText = "Update Minutes Set SetVisibility = 1 Where RowID = @RowID"
                    QDAPI.Common.AddParameter2Cmd(CmdeSQL, "@RowID", DbType.Int64, 8, 0)
                    ' One transaction for the whole loop. The single parameter is reused with a
                    ' new RowID each pass.
                    curEstimate.BeginTransaction("", False)
                    For Each row As DataRow In dt.Rows
                        ' Only rows whose reference the DbaseTree reports as set become visible
                        ' again.
                        If curEstimate.DbaseTree.IsSet(row(0)) Then
                            CmdeSQL.Parameters("@RowID").Value = row(1)
                            CmdeSQL.ExecuteNonQuery()
                        End If
                    Next
                    curEstimate.CommitTransaction(False, False)
                Case CheckState.Unchecked
                    CmdeSQL.CommandText = "Update Minutes Set SetVisibility = 0 Where ProgressStatementItBelongs = " & CStr(curEstimate.ProgressStatement) &
                        ExtendWhereClauseForMinutes() & " AND SetVisibility = 1 AND ReferenceToInternalArticle <> ''"
                    CmdeSQL.ExecuteNonQuery()
            End Select
        End If
        CmdeSQL.Dispose()
        ' Runs after the designer's Cancel result for btnApply has been applied, so the caller
        ' sees OK.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Cette fonction élabore une partie de clause WHERE pour la table Minutes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExtendWhereClauseForMinutes$()
        If rbEntireMinute.Checked Then
            Dim prefix$ = CommonFunctions.GetSignificantPart(Taskindex)
            ' Matches every TaskIndex that starts with the significant part. Quotes are doubled to
            ' keep the SQL literal intact.
            Return " AND TaskIndex Like '" & Replace(prefix, "'", "''") & "%'"
        ElseIf rbWholeEstimate.Checked AndAlso curEstimate.DatabaseOfEstimate Then
            Return " AND TaskIndex <> '" & "YYYYYYYYYYYYYYYYYYYYYYYY" & "'"
        End If
        ' An empty result adds no filter, so every row of the progress statement is affected.
        Return ""
    End Function
    ''' <summary>
    ''' La même chose pour la table BoQ ...
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExtendWhereClauseForBoQ$()
        If rbEntireMinute.Checked Then
            Dim Prefix$ = CommonFunctions.GetSignificantPart(Taskindex)
            Return " AND BoQLinkedToParent Like '" & Replace(Prefix, "'", "''") & "%'"
        ElseIf rbWholeEstimate.Checked AndAlso curEstimate.DatabaseOfEstimate Then
            Return " AND BoQLinkedToParent <> '" & "YYYYYYYYYYYYYYYYYYYYYYYY" & "'"
        End If
        Return ""
    End Function

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region
#Region "New"
    Public Sub New(ByVal parentForm As frmEstimate, ByVal Taskindex$)
        InitializeComponent()
        Me.frmestimate = parentForm
        Me.curEstimate = parentForm.MatchingEstimate
        Me.Taskindex = Taskindex
        Dim IsAMinute As Boolean = True
        Dim EntryLabel$ = ""
        If Taskindex <> "" Then
            'prenons le type d'articles : article absolu ou pas
            Dim CmdeSQL As New SQLiteCommand("Select BOQIsAMinute from BoQ Where ProgressStatementItBelongs = " & CStr(curEstimate.ProgressStatement) &
                                             " AND BOQHexIndex = '" & Replace(Taskindex, "'", "''") & "'", curEstimate.EstimateConnection)
            ' If no BoQ row matches, CBool gives False, so the label reads as a branch.
            IsAMinute = CBool(CmdeSQL.ExecuteScalar)
            CmdeSQL.CommandText = "Select BOQLabel from BoQ Where ProgressStatementItBelongs = " & CStr(curEstimate.ProgressStatement) &
                " AND BOQHexIndex = '" & Replace(Taskindex, "'", "''") & "'"
            EntryLabel = CStr(CmdeSQL.ExecuteScalar)
            CmdeSQL.Dispose()
            If IsAMinute Then
                rbEntireMinute.Text = String.Format(EntireTask, EntryLabel)
            Else
                rbEntireMinute.Text = String.Format(EntireBranch, EntryLabel)
            End If
            ' For this index the whole-estimate scope is not offered.
            If Taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then rbWholeEstimate.Enabled = False
            rbEntireMinute.Checked = True
        Else
            rbWholeEstimate.Checked = True
            rbEntireMinute.Enabled = False
        End If

        ' The order must stay in step with GetLevel, which maps the list position to a depth.
        cmbLevel.Items.AddRange((From obj In {"", Level1, Level2, Level3, Level4, Level5, Level6, Level7, Level8, NoCollapsing} Select obj).ToArray)
        chkBase.Enabled = curEstimate.DatabaseOfEstimate
        If curEstimate.DatabaseOfEstimate Then
            rbWholeEstimate.Text = WholeEstimateButBase
        Else
            rbWholeEstimate.Text = WholeEstimate
        End If
    End Sub
#End Region

End Class
End Namespace
