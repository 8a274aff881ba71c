' Decides whether one button is enabled in the given view. It reads a string of one-letter codes
' from info or infoMain, chosen by View, and matches each letter against the context parameter,
' Context2, currentSettings.ConverterContext or the locked flag. Most views then apply up to three
' withdrawals in a fixed order: an "L" code cancels the result while locked is True, a profile key
' from infoMain found in ProfileInfo cancels it, and an infoMain edition value above the form's
' Version cancels it. Each later step runs only while the result is True, so it can only turn True
' into False, except where Context2 codes restore the result in the BoQ Expanded view.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports Elegant.Ui.Analytics
Imports Elegant.Ui.QDV
Imports QDAPI
Imports QDAPI.Methods
Imports ButtonSets = QDAPI.Common.ButtonSets
Imports QDAPI.Common
Imports QDV
Imports Elegant.Ui.Method

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Checks if (and in which button set among the 2) we need to cut or enable a given button
    ''' </summary>
    ''' <returns></returns>
    Private Function CheckIfEnabled(View As QDVView, info As ControlInfo, infoMain As ControlInfo, context As Context, locked As Boolean, Context2 As Context, currentSettings As CurrentSettings, ProfileInfo As List(Of String)) As Boolean

        ' Each case reads its own code string, and the same letter can stand for different
        ' contexts in different views. For example, "O" means FamLM in the BoQ Expanded and report
        ' views but BoxL in the Database, minutes and ArticleManager views, so a letter's meaning
        ' holds only inside the case that tests it.
        Select Case View

            'BoQ Condensed Button Set
            Case QDVView.BoQCondensed
                ' "L" withdraws the button while the estimate is locked, whatever code enabled
                ' it, as in the other button sets. Every other code
                ' tests Context2, never context. Or and And do not short-circuit, so every
                ' Contains runs, and a Nothing BoQCondensed string throws even when "x" is
                ' present.
                CheckIfEnabled = If((info.BoQCondensed.Contains("x") _
                                    Or (info.BoQCondensed.Contains("B") And Context2 = Context.BoQ) _
                                    Or (info.BoQCondensed.Contains("b") And Context2 = Context.BoQDetail) _
                                    Or (info.BoQCondensed.Contains("p") And Context2 = Context.BoQProd) _
                                    Or (info.BoQCondensed.Contains("M") And Context2 = Context.BoQMet) _
                                    Or (info.BoQCondensed.Contains("m") And Context2 = Context.BoQMetDet) _
                                    Or (info.BoQCondensed.Contains("s") And Context2 = Context.BoQSubB) _
                                    Or (info.BoQCondensed.Contains("a") And Context2 = Context.BoQAppr) _
                                    Or (info.BoQCondensed.Contains("T") And Context2 = Context.BoQOpt) _
                                    Or (info.BoQCondensed.Contains("t") And Context2 = Context.BoQOptDetail) _
                                    Or (info.BoQCondensed.Contains("f") And Context2 = Context.BoQFree)) _
                                    And Not (info.BoQCondensed.Contains("L") And locked = True), True, False)

                ' Profile withdrawal turns a True result False when ProfileInfo holds the key in
                ' infoMain.ProfileWBS. A Nothing list skips the check. So does an empty key, and a
                ' Nothing key too, because Visual Basic's string <> treats Nothing as "". Example:
                ' ProfileWBS "K" with ProfileInfo {"K"} turns True into False, and ProfileInfo
                ' {"J"} leaves it True.
                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileWBS <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileWBS) Then CheckIfEnabled = False
                    End If
                End If

                ' Edition gate, run last: a button that survived the codes and the profile check
                ' is still withdrawn when the form's Version compares below infoMain.EditionWBS.
                If (CheckIfEnabled = True) And (Version < infoMain.EditionWBS) Then CheckIfEnabled = False


            'BoQ Expanded Button Set
            Case QDVView.BoQExpanded
                ' First pass, against the context parameter only. "x" enables in every context.
                ' Upper-case letters match the plain contexts: A Article, Z Appendix, D Folder, C
                ' Chapter, U FamUA, O FamLM, F Family. Lower-case letters match the Perf
                ' counterparts, with "f" for FreeBIM. Every Contains runs, so a Nothing
                ' BoQExpanded string throws even when "x" is present.
                CheckIfEnabled = If(info.BoQExpanded.Contains("x") _
                                    Or (info.BoQExpanded.Contains("A") And context = Context.Article) _
                                    Or (info.BoQExpanded.Contains("Z") And context = Context.Appendix) _
                                    Or (info.BoQExpanded.Contains("D") And context = Context.Folder) _
                                    Or (info.BoQExpanded.Contains("C") And context = Context.Chapter) _
                                    Or (info.BoQExpanded.Contains("U") And context = Context.FamUA) _
                                    Or (info.BoQExpanded.Contains("O") And context = Context.FamLM) _
                                    Or (info.BoQExpanded.Contains("F") And context = Context.Family) _
                                    Or (info.BoQExpanded.Contains("a") And context = Context.ArticlePerf) _
                                    Or (info.BoQExpanded.Contains("z") And context = Context.AppendixPerf) _
                                    Or (info.BoQExpanded.Contains("d") And context = Context.FolderPerf) _
                                    Or (info.BoQExpanded.Contains("c") And context = Context.ChapterPerf) _
                                    Or (info.BoQExpanded.Contains("u") And context = Context.FamUAPerf) _
                                    Or (info.BoQExpanded.Contains("o") And context = Context.FamLMPerf) _
                                    Or (info.BoQExpanded.Contains("f") And context = Context.FreeBIM), True, False)

                ' Second pass: the first result is kept unless the string holds "L", locked is
                ' True and context is not Article, so the Article context keeps lock-coded
                ' buttons. Any Context2 letter then re-enables the button regardless of the first
                ' pass or the lock, and "a" and "f" are read in both passes against different
                ' parameters. Example: "CLB" with locked True, context Chapter and Context2 BoQ:
                ' the first pass gives True, the lock drops it, and "B" with BoQ brings it back to
                ' True.
                CheckIfEnabled = If((CheckIfEnabled = True _
                                     And Not (info.BoQExpanded.Contains("L") And locked = True And context <> Context.Article)) _
                                    Or (info.BoQExpanded.Contains("H") And Context2 = Context.BoQHM) _
                                    Or (info.BoQExpanded.Contains("B") And Context2 = Context.BoQ) _
                                    Or (info.BoQExpanded.Contains("b") And Context2 = Context.BoQDetail) _
                                    Or (info.BoQExpanded.Contains("p") And Context2 = Context.BoQProd) _
                                    Or (info.BoQExpanded.Contains("M") And Context2 = Context.BoQMet) _
                                    Or (info.BoQExpanded.Contains("m") And Context2 = Context.BoQMetDet) _
                                    Or (info.BoQExpanded.Contains("s") And Context2 = Context.BoQSubB) _
                                    Or (info.BoQExpanded.Contains("a") And Context2 = Context.BoQAppr) _
                                    Or (info.BoQExpanded.Contains("T") And Context2 = Context.BoQOpt) _
                                    Or (info.BoQExpanded.Contains("t") And Context2 = Context.BoQOptDetail) _
                                    Or (info.BoQExpanded.Contains("f") And Context2 = Context.BoQFree), True, False)

                ' The same profile and edition withdrawals as the condensed set, keyed on
                ' ProfileWBS and EditionWBS. They also apply to a result that Context2 codes
                ' restored above, so those codes cannot outrank the profile or the edition.
                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileWBS <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileWBS) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionWBS) Then CheckIfEnabled = False


            'Report WBS
            Case QDVView.ReportWBS
                ' Report views read their codes from infoMain instead of info and test only the
                ' context parameter. Here "E" maps to Component and "T" to BoQOpt, a value that
                ' the BoQ sets compare against Context2 instead. As everywhere, Or evaluates every
                ' term, so each Contains runs.
                CheckIfEnabled = If(infoMain.ReportWBS.Contains("x") _
                                    Or (infoMain.ReportWBS.Contains("A") And context = Context.Article) _
                                    Or (infoMain.ReportWBS.Contains("D") And context = Context.Folder) _
                                    Or (infoMain.ReportWBS.Contains("C") And context = Context.Chapter) _
                                    Or (infoMain.ReportWBS.Contains("U") And context = Context.FamUA) _
                                    Or (infoMain.ReportWBS.Contains("E") And context = Context.Component) _
                                    Or (infoMain.ReportWBS.Contains("O") And context = Context.FamLM) _
                                    Or (infoMain.ReportWBS.Contains("T") And context = Context.BoQOpt) _
                                    Or (infoMain.ReportWBS.Contains("F") And context = Context.Family), True, False)

                ' The lock rule is written as (no "L") Or ("L" and not locked), so only a string
                ' holding "L" while locked is True fails it. Unlike the Overhead view, this rule
                ' also withdraws a button enabled by "x". Example: "AL" with context Article is
                ' True when unlocked and False when locked.
                CheckIfEnabled = If(CheckIfEnabled = True _
                                   And ((Not infoMain.ReportWBS.Contains("L")) Or (infoMain.ReportWBS.Contains("L") And
                                    locked = False)), True, False)

                ' Every report view uses infoMain.ProfileReport and infoMain.EditionReport, so one
                ' profile key and one edition value govern all report buttons alike.
                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileReport <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileReport) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionReport) Then CheckIfEnabled = False

            'Report CFA
            Case QDVView.ReportCallOffContract
                ' The same letter table and the same steps as the WBS report, read from
                ' infoMain.ReportCallOffContract.
                CheckIfEnabled = If(infoMain.ReportCallOffContract.Contains("x") _
                                    Or (infoMain.ReportCallOffContract.Contains("A") And context = Context.Article) _
                                    Or (infoMain.ReportCallOffContract.Contains("D") And context = Context.Folder) _
                                    Or (infoMain.ReportCallOffContract.Contains("C") And context = Context.Chapter) _
                                    Or (infoMain.ReportCallOffContract.Contains("U") And context = Context.FamUA) _
                                    Or (infoMain.ReportCallOffContract.Contains("E") And context = Context.Component) _
                                    Or (infoMain.ReportCallOffContract.Contains("O") And context = Context.FamLM) _
                                    Or (infoMain.ReportCallOffContract.Contains("T") And context = Context.BoQOpt) _
                                    Or (infoMain.ReportCallOffContract.Contains("F") And context = Context.Family), True, False)

                CheckIfEnabled = If(CheckIfEnabled = True _
                                   And ((Not infoMain.ReportCallOffContract.Contains("L")) Or (infoMain.ReportCallOffContract.Contains("L") And
                                    locked = False)), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileReport <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileReport) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionReport) Then CheckIfEnabled = False

            'Report WBS Detail
            Case QDVView.ReportWBSDetail
                ' The same letter table as the two report views above, read from
                ' infoMain.ReportWBSDetail.
                CheckIfEnabled = If(infoMain.ReportWBSDetail.Contains("x") _
                                    Or (infoMain.ReportWBSDetail.Contains("A") And context = Context.Article) _
                                    Or (infoMain.ReportWBSDetail.Contains("D") And context = Context.Folder) _
                                    Or (infoMain.ReportWBSDetail.Contains("C") And context = Context.Chapter) _
                                    Or (infoMain.ReportWBSDetail.Contains("U") And context = Context.FamUA) _
                                    Or (infoMain.ReportWBSDetail.Contains("E") And context = Context.Component) _
                                    Or (infoMain.ReportWBSDetail.Contains("O") And context = Context.FamLM) _
                                    Or (infoMain.ReportWBSDetail.Contains("T") And context = Context.BoQOpt) _
                                    Or (infoMain.ReportWBSDetail.Contains("F") And context = Context.Family), True, False)

                CheckIfEnabled = If(CheckIfEnabled = True _
                                   And ((Not infoMain.ReportWBSDetail.Contains("L")) Or (infoMain.ReportWBSDetail.Contains("L") And
                                    locked = False)), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileReport <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileReport) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionReport) Then CheckIfEnabled = False

            'Report BoQ Coupled Method
            Case QDVView.ReportMinutes
                ' This table has no "E" code, so in the Component context only "x" can enable the
                ' button here.
                CheckIfEnabled = If(infoMain.ReportMinutes.Contains("x") _
                                    Or (infoMain.ReportMinutes.Contains("A") And context = Context.Article) _
                                    Or (infoMain.ReportMinutes.Contains("D") And context = Context.Folder) _
                                    Or (infoMain.ReportMinutes.Contains("C") And context = Context.Chapter) _
                                    Or (infoMain.ReportMinutes.Contains("U") And context = Context.FamUA) _
                                    Or (infoMain.ReportMinutes.Contains("O") And context = Context.FamLM) _
                                    Or (infoMain.ReportMinutes.Contains("T") And context = Context.BoQOpt) _
                                    Or (infoMain.ReportMinutes.Contains("F") And context = Context.Family), True, False)

                CheckIfEnabled = If(CheckIfEnabled = True _
                                   And ((Not infoMain.ReportMinutes.Contains("L")) Or (infoMain.ReportMinutes.Contains("L") And
                                    locked = False)), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileReport <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileReport) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionReport) Then CheckIfEnabled = False

            'Report Nomeclatures
            Case QDVView.ReportNomen
                ' A narrower table: only A, D, C, U and F are matched to contexts. A string
                ' holding "O", "E" or "T" therefore enables nothing here beyond what "x" does.
                CheckIfEnabled = If(infoMain.ReportNomen.Contains("x") _
                                    Or (infoMain.ReportNomen.Contains("A") And context = Context.Article) _
                                    Or (infoMain.ReportNomen.Contains("D") And context = Context.Folder) _
                                    Or (infoMain.ReportNomen.Contains("C") And context = Context.Chapter) _
                                    Or (infoMain.ReportNomen.Contains("U") And context = Context.FamUA) _
                                    Or (infoMain.ReportNomen.Contains("F") And context = Context.Family), True, False)

                CheckIfEnabled = If(CheckIfEnabled = True _
                                   And ((Not infoMain.ReportNomen.Contains("L")) Or (infoMain.ReportNomen.Contains("L") And
                                    locked = False)), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileReport <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileReport) Then CheckIfEnabled = False
                    End If
                End If
                If (CheckIfEnabled = True) And (Version < infoMain.EditionReport) Then CheckIfEnabled = False

            'Report Overhead
            Case QDVView.ReportOverhead
                ' Overhead report codes test grid contexts. Here "N" matches only UserGridSum,
                ' whereas the Overhead view further down also accepts UserGridUI for "N".
                CheckIfEnabled = If(infoMain.ReportOverhead.Contains("x") _
                                    Or (infoMain.ReportOverhead.Contains("U") And context = Context.UserGrid1) _
                                    Or (infoMain.ReportOverhead.Contains("N") And context = Context.UserGridSum) _
                                    Or (infoMain.ReportOverhead.Contains("u") And context = Context.OverheadType1) _
                                    Or (infoMain.ReportOverhead.Contains("n") And context = Context.OverheadSumType1), True, False)

                ' The lock test is applied after the context codes, so "x" is withdrawn too when
                ' "L" is present and locked is True, unlike the Overhead view, where "x" ignores
                ' the lock.
                CheckIfEnabled = If(CheckIfEnabled = True _
                                   And ((Not infoMain.ReportOverhead.Contains("L")) Or (infoMain.ReportOverhead.Contains("L") And locked = False)), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileReport <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileReport) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionReport) Then CheckIfEnabled = False

            'Report Pivot
            Case QDVView.ReportPivot
                ' Pivot buttons depend only on "x". No lock step runs here, so an "L" in
                ' ReportPivot has no effect in this view.
                CheckIfEnabled = If(infoMain.ReportPivot.Contains("x"), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileReport <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileReport) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionReport) Then CheckIfEnabled = False

            'Database
            Case QDVView.Database
                ' Context here is the context parameter, since Visual Basic names are
                ' case-insensitive. "N" enables in any context while locked is False. The "L" rule
                ' below can never cancel an "N" result, because both need locked to be False.
                ' Example: "NL" is True when unlocked and False when locked.
                CheckIfEnabled = If(info.Database.Contains("x") Or
                                    (info.Database.Contains("S") And Context = Context.QDV) Or
                                    (info.Database.Contains("O") And Context = Context.BoxL) Or
                                    (info.Database.Contains("o") And Context = Context.BoxR) Or
                                    (info.Database.Contains("H") And Context = Context.Classification) Or
                                    (info.Database.Contains("h") And Context = Context.Families) Or
                                    (info.Database.Contains("T") And Context = Context.PresetsL) Or
                                    (info.Database.Contains("t") And Context = Context.PresetsR) Or
                                    (info.Database.Contains("E") And Context = Context.PresetsData) Or
                                    (info.Database.Contains("R") And Context = Context.Encoding) Or
                                    (info.Database.Contains("r") And Context = Context.EncodingHTML) Or
                                    (info.Database.Contains("C") And Context = Context.SupplyChain) Or
                                    (info.Database.Contains("c") And Context = Context.Qualifications) Or
                                    (info.Database.Contains("D") And Context = Context.Disciplines) Or
                                    (info.Database.Contains("d") And Context = Context.DisciplinesDCE) Or
                                    (info.Database.Contains("N") And locked = False), True, False)

                ' This lock rule also withdraws an "x" button: "xL" gives True when unlocked and
                ' False when locked, unlike the Nomenclatures view, which has no lock step.
                CheckIfEnabled = If(CheckIfEnabled = True And ((Not info.Database.Contains("L")) Or (info.Database.Contains("L") And locked = False)), True, False)

                ' The Database view and both minutes views are gated by infoMain.ProfileMinutes
                ' and infoMain.EditionMinutes.
                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileMinutes <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileMinutes) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionMinutes) Then CheckIfEnabled = False

            'OVH Minutes
            Case QDVView.OVHMinutes
                ' The same letter table and the same steps as the Database view, read from
                ' info.OVH_Minutes.
                CheckIfEnabled = If(info.OVH_Minutes.Contains("x") Or
                                    (info.OVH_Minutes.Contains("S") And Context = Context.QDV) Or
                                    (info.OVH_Minutes.Contains("O") And Context = Context.BoxL) Or
                                    (info.OVH_Minutes.Contains("o") And Context = Context.BoxR) Or
                                    (info.OVH_Minutes.Contains("H") And Context = Context.Classification) Or
                                    (info.OVH_Minutes.Contains("h") And Context = Context.Families) Or
                                    (info.OVH_Minutes.Contains("T") And Context = Context.PresetsL) Or
                                    (info.OVH_Minutes.Contains("t") And Context = Context.PresetsR) Or
                                    (info.OVH_Minutes.Contains("E") And Context = Context.PresetsData) Or
                                    (info.OVH_Minutes.Contains("R") And Context = Context.Encoding) Or
                                    (info.OVH_Minutes.Contains("r") And Context = Context.EncodingHTML) Or
                                    (info.OVH_Minutes.Contains("C") And Context = Context.SupplyChain) Or
                                    (info.OVH_Minutes.Contains("c") And Context = Context.Qualifications) Or
                                    (info.OVH_Minutes.Contains("D") And Context = Context.Disciplines) Or
                                    (info.OVH_Minutes.Contains("d") And Context = Context.DisciplinesDCE) Or
                                    (info.OVH_Minutes.Contains("N") And locked = False), True, False)

                CheckIfEnabled = If(CheckIfEnabled = True And ((Not info.OVH_Minutes.Contains("L")) Or (info.OVH_Minutes.Contains("L") And locked = False)), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileMinutes <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileMinutes) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionMinutes) Then CheckIfEnabled = False

            'QDL Minutes
            Case QDVView.QDLMinutes
                ' The same letter table and the same steps again, read from info.Minutes.
                CheckIfEnabled = If(info.Minutes.Contains("x") Or
                                    (info.Minutes.Contains("S") And Context = Context.QDV) Or
                                    (info.Minutes.Contains("O") And Context = Context.BoxL) Or
                                    (info.Minutes.Contains("o") And Context = Context.BoxR) Or
                                    (info.Minutes.Contains("H") And Context = Context.Classification) Or
                                    (info.Minutes.Contains("h") And Context = Context.Families) Or
                                    (info.Minutes.Contains("T") And Context = Context.PresetsL) Or
                                    (info.Minutes.Contains("t") And Context = Context.PresetsR) Or
                                    (info.Minutes.Contains("E") And Context = Context.PresetsData) Or
                                    (info.Minutes.Contains("R") And Context = Context.Encoding) Or
                                    (info.Minutes.Contains("r") And Context = Context.EncodingHTML) Or
                                    (info.Minutes.Contains("C") And Context = Context.SupplyChain) Or
                                    (info.Minutes.Contains("c") And Context = Context.Qualifications) Or
                                    (info.Minutes.Contains("D") And Context = Context.Disciplines) Or
                                    (info.Minutes.Contains("d") And Context = Context.DisciplinesDCE) Or
                                    (info.Minutes.Contains("N") And locked = False), True, False)

                CheckIfEnabled = If(CheckIfEnabled = True And ((Not info.Minutes.Contains("L")) Or (info.Minutes.Contains("L") And locked = False)), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileMinutes <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileMinutes) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionMinutes) Then CheckIfEnabled = False

            'Nomeclatures
            Case QDVView.Nomenclatures
                ' A subset of the Database letters (S, O, o, H, R, C, D) with no "N" and no lock
                ' step, so these buttons do not depend on the locked flag.
                CheckIfEnabled = If(info.Nomenclatures.Contains("x") Or
                                    (info.Nomenclatures.Contains("S") And Context = Context.QDV) Or
                                    (info.Nomenclatures.Contains("O") And Context = Context.BoxL) Or
                                    (info.Nomenclatures.Contains("o") And Context = Context.BoxR) Or
                                    (info.Nomenclatures.Contains("H") And Context = Context.Classification) Or
                                    (info.Nomenclatures.Contains("R") And Context = Context.Encoding) Or
                                    (info.Nomenclatures.Contains("C") And Context = Context.SupplyChain) Or
                                    (info.Nomenclatures.Contains("D") And Context = Context.Disciplines), True, False)

                ' Nomenclatures, PlannerM and BoQ2 all use infoMain.ProfileNomen and
                ' infoMain.EditionNomen.
                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileNomen <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileNomen) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionNomen) Then CheckIfEnabled = False

            'PlannersM
            Case QDVView.PlannerM
                ' The same letter table as Nomenclatures, read from info.PlannerM, also with no
                ' lock step.
                CheckIfEnabled = If(info.PlannerM.Contains("x") Or
                                    (info.PlannerM.Contains("S") And Context = Context.QDV) Or
                                    (info.PlannerM.Contains("O") And Context = Context.BoxL) Or
                                    (info.PlannerM.Contains("o") And Context = Context.BoxR) Or
                                    (info.PlannerM.Contains("H") And Context = Context.Classification) Or
                                    (info.PlannerM.Contains("R") And Context = Context.Encoding) Or
                                    (info.PlannerM.Contains("C") And Context = Context.SupplyChain) Or
                                    (info.PlannerM.Contains("D") And Context = Context.Disciplines), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileNomen <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileNomen) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionNomen) Then CheckIfEnabled = False

            'Overhead
            Case QDVView.Overhead
                ' Only "x", "M", "m", "B" and "b" ignore the lock; every other letter carries its
                ' own (no "L") Or ("L" and not locked) test. "M" covers every user grid except
                ' UserGrid1, plus Dashboard, and "m" covers every overhead type except
                ' OverheadType1, plus DashboardOVH. Example: in context UserGrid2, "CL" is True
                ' unlocked and False locked, while "ML" stays True either way.
                CheckIfEnabled = If(info.Overhead.Contains("x") Or
                                    (info.Overhead.Contains("N") And (Context = Context.UserGridSum Or Context = Context.UserGridUI) And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("n") And (Context = Context.OverheadSumType1 Or Context = Context.OverheadSumType2) And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("M") And (Context = Context.UserGridSum Or Context = Context.UserGridUI Or Context = Context.UserGrid3 Or Context = Context.UserGrid2 Or Context = Context.UserGrid4 Or Context = Context.Dashboard)) Or
                                    (info.Overhead.Contains("m") And (Context = Context.OverheadSumType1 Or Context = Context.OverheadSumType2 Or Context = Context.OverheadType3 Or Context = Context.OverheadType2 Or Context = Context.OverheadType4 Or Context = Context.DashboardOVH)) Or
                                    (info.Overhead.Contains("B") And Context = Context.UserGridUI) Or
                                    (info.Overhead.Contains("b") And Context = Context.OverheadSumType2) Or
                                    (info.Overhead.Contains("U") And Context = Context.UserGrid1 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("u") And Context = Context.OverheadType1 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("S") And Context = Context.UserGrid3 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("s") And Context = Context.OverheadType3 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("D") And Context = Context.UserGrid4 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("d") And Context = Context.OverheadType4 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("C") And Context = Context.UserGrid2 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("c") And Context = Context.OverheadType2 And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("W") And Context = Context.Dashboard And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)) Or
                                    (info.Overhead.Contains("w") And Context = Context.DashboardOVH And (info.Overhead.Contains("L") = False Or info.Overhead.Contains("L") And locked = False)), True, False)

                ' The profile key for this view is infoMain.ProfileOverhead.
                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileOverhead <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileOverhead) Then CheckIfEnabled = False
                    End If
                End If


                ' The edition gate depends on context: UserGrid1 checks EditionOverheadUser and
                ' every other context checks EditionOverheadNative. Because the two lines test
                ' opposite conditions, at most one of them can act.
                If (CheckIfEnabled = True) And Context = Context.UserGrid1 And (Version < infoMain.EditionOverheadUser) Then CheckIfEnabled = False
                If (CheckIfEnabled = True) And Context <> Context.UserGrid1 And (Version < infoMain.EditionOverheadNative) Then CheckIfEnabled = False


            'NoEstimate
            Case QDVView.NoEstimate
                ' Only "x" counts here; no lock, profile or edition check applies.
                CheckIfEnabled = If(info.NoEstimate.Contains("x"), True, False)


            'HeaderL1
            Case QDVView.Header1Left
                ' Header views read infoMain and run no lock, profile or edition check. "W"
                ' enables in both Wizard1 and Wizard2, and M, N, O and P map to Cleaning,
                ' Nomenclature, Optimizer and Export.
                CheckIfEnabled = If(infoMain.FirstHeader.Contains("x") Or
                                    (infoMain.FirstHeader.Contains("W") And context = Context.Wizard1) Or
                                    (infoMain.FirstHeader.Contains("W") And context = Context.Wizard2) Or
                                    (infoMain.FirstHeader.Contains("M") And context = Context.Cleaning) Or
                                    (infoMain.FirstHeader.Contains("N") And context = Context.Nomenclature) Or
                                    (infoMain.FirstHeader.Contains("O") And context = Context.Optimizer) Or
                                    (infoMain.FirstHeader.Contains("P") And context = Context.Export), True, False)

            'HeaderL2
            Case QDVView.Header2Left
                ' The same table as the first left header, read from infoMain.NextHeader.
                CheckIfEnabled = If(infoMain.NextHeader.Contains("x") Or
                                    (infoMain.NextHeader.Contains("W") And context = Context.Wizard1) Or
                                    (infoMain.NextHeader.Contains("W") And context = Context.Wizard2) Or
                                    (infoMain.NextHeader.Contains("M") And context = Context.Cleaning) Or
                                    (infoMain.NextHeader.Contains("N") And context = Context.Nomenclature) Or
                                    (infoMain.NextHeader.Contains("O") And context = Context.Optimizer) Or
                                    (infoMain.NextHeader.Contains("P") And context = Context.Export), True, False)

            'HeaderL3
            Case QDVView.Header3Left, QDVView.Header4Left
                ' Two views share one code string, infoMain.Bottom, so any code in it enables the
                ' button in both views.
                CheckIfEnabled = If(infoMain.Bottom.Contains("x") Or
                                    (infoMain.Bottom.Contains("W") And context = Context.Wizard1) Or
                                    (infoMain.Bottom.Contains("W") And context = Context.Wizard2) Or
                                    (infoMain.Bottom.Contains("M") And context = Context.Cleaning) Or
                                    (infoMain.Bottom.Contains("N") And context = Context.Nomenclature) Or
                                    (infoMain.Bottom.Contains("O") And context = Context.Optimizer) Or
                                    (infoMain.Bottom.Contains("P") And context = Context.Export), True, False)

            'R1
            Case QDVView.Header1Right
                ' The right header uses the same table, read from infoMain.OptionsHeader.
                CheckIfEnabled = If(infoMain.OptionsHeader.Contains("x") Or
                                    (infoMain.OptionsHeader.Contains("W") And context = Context.Wizard1) Or
                                    (infoMain.OptionsHeader.Contains("W") And context = Context.Wizard2) Or
                                    (infoMain.OptionsHeader.Contains("M") And context = Context.Cleaning) Or
                                    (infoMain.OptionsHeader.Contains("N") And context = Context.Nomenclature) Or
                                    (infoMain.OptionsHeader.Contains("O") And context = Context.Optimizer) Or
                                    (infoMain.OptionsHeader.Contains("P") And context = Context.Export), True, False)


            'PlannerG
            Case QDVView.PlannerG
                ' The four planner views test only "x", then share infoMain.ProfilePlanner and
                ' infoMain.EditionPlanner.
                CheckIfEnabled = If(info.PlannerG.Contains("x"), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfilePlanner <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfilePlanner) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionPlanner) Then CheckIfEnabled = False


            'PlannerRC
            Case QDVView.PlannerRC
                CheckIfEnabled = If(info.PlannerRC.Contains("x"), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfilePlanner <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfilePlanner) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionPlanner) Then CheckIfEnabled = False

            'PlannerR
            Case QDVView.PlannerR
                CheckIfEnabled = If(info.PlannerR.Contains("x"), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfilePlanner <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfilePlanner) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionPlanner) Then CheckIfEnabled = False

            'PlannerS
            Case QDVView.PlannerS
                CheckIfEnabled = If(info.PlannerS.Contains("x"), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfilePlanner <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfilePlanner) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionPlanner) Then CheckIfEnabled = False

            'BoQ1
            Case QDVView.BoQ1
                ' BoQ1 tests only "x" and is gated by ProfileBoQ and EditionBoQ. BoQ2 below is
                ' gated by the Nomen keys instead.
                CheckIfEnabled = If(info.Boq1.Contains("x"), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileBoQ <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileBoQ) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionBoQ) Then CheckIfEnabled = False


            'BoQ2
            Case QDVView.BoQ2
                ' The same letter table as Nomenclatures, read from info.Boq2, with no lock step.
                CheckIfEnabled = If(info.Boq2.Contains("x") Or
                                    (info.Boq2.Contains("S") And Context = Context.QDV) Or
                                    (info.Boq2.Contains("O") And Context = Context.BoxL) Or
                                    (info.Boq2.Contains("o") And Context = Context.BoxR) Or
                                    (info.Boq2.Contains("H") And Context = Context.Classification) Or
                                    (info.Boq2.Contains("R") And Context = Context.Encoding) Or
                                    (info.Boq2.Contains("C") And Context = Context.SupplyChain) Or
                                    (info.Boq2.Contains("D") And Context = Context.Disciplines), True, False)

                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileNomen <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileNomen) Then CheckIfEnabled = False
                    End If
                End If

                If (CheckIfEnabled = True) And (Version < infoMain.EditionNomen) Then CheckIfEnabled = False


            'GroupLeft
            Case QDVView.GroupLeft
                ' "x" bypasses the lock here, while all the context letters together face one lock
                ' test. Example: "AL" with context Summary is enabled only while locked is False.
                ' No profile or edition check follows.
                CheckIfEnabled = If(info.GroupLeft.Contains("x") Or
                                    (((info.GroupLeft.Contains("A") And Context = Context.Summary) Or
                                      (info.GroupLeft.Contains("D") And Context = Context.Split) Or
                                      (info.GroupLeft.Contains("U") And Context = Context.YesPrices) Or
                                      (info.GroupLeft.Contains("a") And Context = Context.SummaryPerf) Or
                                      (info.GroupLeft.Contains("d") And Context = Context.SplitPerf) Or
                                      (info.GroupLeft.Contains("u") And Context = Context.Runawayprice)) _
                                     And ((Not info.GroupLeft.Contains("L")) Or (info.GroupLeft.Contains("L") And
                                      locked = False))), True, False)

            'GroupRight
            Case QDVView.GroupRight
                ' The mirror of GroupLeft, read from info.GroupRight.
                CheckIfEnabled = If(info.GroupRight.Contains("x") Or
                                    (((info.GroupRight.Contains("A") And Context = Context.Summary) Or
                                      (info.GroupRight.Contains("D") And Context = Context.Split) Or
                                      (info.GroupRight.Contains("U") And Context = Context.YesPrices) Or
                                      (info.GroupRight.Contains("a") And Context = Context.SummaryPerf) Or
                                      (info.GroupRight.Contains("d") And Context = Context.SplitPerf) Or
                                      (info.GroupRight.Contains("u") And Context = Context.Runawayprice)) _
                                     And ((Not info.GroupRight.Contains("L")) Or (info.GroupRight.Contains("L") And
                                      locked = False))), True, False)

            'GroupShapes
            Case QDVView.GroupShapes
                ' This view, like Native Workbook, Bottom Workbook and Management below, depends
                ' only on "x" in its own string, with no further checks.
                CheckIfEnabled = If(info.GroupShapes.Contains("x"), True, False)

            'Native Workbook
            Case QDVView.NativeWorkbook
                CheckIfEnabled = If(info.NativeWorkbook.Contains("x"), True, False)

            'Embedded Workbook
            Case QDVView.EmbeddedWorkbook
                ' "E" enables only in the EmbeddedItem context. This view has a profile check on
                ' ProfileEmbed but no lock step and no edition gate.
                CheckIfEnabled = If(info.EmbeddedWorkbook.Contains("x") Or (info.EmbeddedWorkbook.Contains("E") And context = Context.EmbeddedItem), True, False)
                If CheckIfEnabled And ProfileInfo IsNot Nothing Then
                    If infoMain.ProfileEmbed <> "" Then
                        If ProfileInfo.Contains(infoMain.ProfileEmbed) Then CheckIfEnabled = False
                    End If
                End If

            'Bottom Workbook
            Case QDVView.BottomWorkbook
                CheckIfEnabled = If(info.BottomWorkbook.Contains("x"), True, False)

            'Converter
            Case QDVView.Converter
                ' The Converter view ignores both context parameters and matches
                ' currentSettings.ConverterContext instead. Because And binds tighter than Or, the
                ' unparenthesised "Q" term still pairs "Q" with QSRef, so each letter needs its
                ' own context: H Classification, F Article, Q QSRef.
                CheckIfEnabled = If(info.Converter.Contains("x") Or
                                    (info.Converter.Contains("H") And currentSettings.ConverterContext = Context.Classification _
                                    Or (info.Converter.Contains("F") And currentSettings.ConverterContext = Context.Article) _
                                    Or info.Converter.Contains("Q") And currentSettings.ConverterContext = Context.QSRef), True, False)

            'Management
            Case QDVView.Management
                CheckIfEnabled = If(info.Management.Contains("x"), True, False)

            'ArticleManager
            Case QDVView.ArticleManager
                ' "O" enables only in BoxL and "R" in every other context, so a string holding
                ' both enables the button everywhere, just as "x" does.
                CheckIfEnabled = If(info.ArticleManager.Contains("x") Or
                                    (info.ArticleManager.Contains("O") And Context = Context.BoxL) Or
                                    (info.ArticleManager.Contains("R") And Context <> Context.BoxL), True, False)

            ' Any view without a case here returns False, so a new QDVView value needs its own
            ' case before any of its buttons can be enabled.
            Case Else
                CheckIfEnabled = False
        End Select

    End Function

End Class
