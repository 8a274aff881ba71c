' Composes project numbers from the numbering rules stored in the database and tracks the identity
' and change state of one project row. PMNumber reads the single rules row once, in its
' constructor, and BuildPMNumber joins up to four configured parts with "-", then adds either a
' run of "#" or a zero-padded counter taken from a sequence table or from the highest existing
' project number under the same base. PMProject compares itself with other projects by id alone
' and asks the database directly whether its row changed or has an estimate path.
Imports LorsaTro.Common
Imports SpreadsheetGear.Windows.Forms
Imports ProMoPlus.Common
Imports System.Xml.Serialization
Imports LorsaTro.Data
Imports System.Data.Common
Imports System.Configuration.Assemblies
Imports System.Runtime.InteropServices

''' <summary>
''' Each GLB_ part field holds either a NumerationOption name or a related table name, paired with a
''' length; the GLB_FixedText field holds up to four ";"-separated fixed texts, one per part.
''' </summary>
Public Class PMNumber
    Public GLB_Prefix As String
    Public GLB_Next1 As String
    Public GLB_Next2 As String
    Public GLB_Suffix As String
    Public GLB_Number As String
    Public GLB_PrefixLen As Integer
    Public GLB_Next1Len As Integer
    Public GLB_Next2Len As Integer
    Public GLB_SuffixLen As Integer
    Public GLB_NumberLen As Integer
    Public GLB_FixedText As String
    Public Sub New(PMapp As PMApplication)
        Me.PMapp = PMapp
        LoadGLBSettings()
    End Sub


    Private PMapp As PMApplication
    Private groupName As String

    ''' <summary>
    ''' Each cumulative base is captured after each append so the chosen relative numbering option
    ''' can count within it. For example, parts "ABC" and "DEF" with GLB_NumberLen 4 give the
    ''' placeholder "ABC-DEF-####", or "ABC-DEF-0013" when the highest existing tail under "ABC-DEF"
    ''' is 12.
    ''' </summary>
    Public Function BuildPMNumber(buildNumberPrefix As Boolean, originalNumber As String, groupName As String, buildMaxNumber As Boolean) As String
        Me.groupName = groupName
        Dim numberEstim As String = String.Empty

        ' The appended ";;;" guarantees at least four elements, so indexes 0 to 3 exist even when
        ' no fixed text is set.
        Dim arrFix = (Me.GLB_FixedText & ";;;").Split(";")

        AppendNumberEstim(Me.GLB_Prefix, Me.GLB_PrefixLen, numberEstim, True, arrFix(0))
        Dim NumberPrefix As String = numberEstim
        AppendNumberEstim(Me.GLB_Next1, Me.GLB_Next1Len, numberEstim, False, arrFix(1))
        Dim NumberNext As String = numberEstim
        AppendNumberEstim(Me.GLB_Next2, Me.GLB_Next2Len, numberEstim, False, arrFix(2))
        Dim NumberNext2 As String = numberEstim
        AppendNumberEstim(Me.GLB_Suffix, Me.GLB_SuffixLen, numberEstim, False, arrFix(3))
        Dim NumberSuffix As String = numberEstim

        ' A number that still holds the "-#" placeholder is treated like no number and gets
        ' rebuilt below.
        If Not String.IsNullOrEmpty(originalNumber) AndAlso Not originalNumber.Contains("-#") Then
            ' Despite its name, NumberSuffix holds the whole base built from all four parts. The
            ' original number is kept when it already starts with that base, or when the option is
            ' Ask and the user answers No.
            If originalNumber.StartsWith(NumberSuffix, StringComparison.Ordinal) OrElse Me.PMapp.GLB_StatusModify = PMApplication.ModifyNumberOption.Ask AndAlso MsgBox(My.Resources.LesDonneesComposant + vbCrLf + vbCrLf _
                                                                                                     + String.Format(My.Resources.QVoulezVousChangerLeNumeroDeProjet, originalNumber, numberEstim + "-" + New String("#", GLB_NumberLen)), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.QModifierLeNumeroDeProjet) = MsgBoxResult.No Then
                Return originalNumber
            Else
                numberEstim = NumberSuffix + "-" + New String("#", Me.GLB_NumberLen)
                ' With absolute numbering the counter is global, so the original's trailing
                ' integer can be reused under the new base, re-padded to GLB_NumberLen; a
                ' non-numeric tail leaves the "#" placeholder.
                If Me.GLB_Number = NumberOption.Number_Absolute.ToString Then
                    Dim parts = originalNumber.Split("-")
                    Dim origAutoNumber As Integer
                    If Integer.TryParse(parts(parts.Length - 1), origAutoNumber) Then numberEstim = NumberSuffix + "-" + origAutoNumber.ToString(New String("0", Me.GLB_NumberLen))
                End If
                Return numberEstim
            End If
        Else
            ' Without buildMaxNumber no database work is done and only the placeholder is
            ' returned.
            If buildMaxNumber = False Then
                numberEstim = NumberSuffix + "-" + New String("#", Me.GLB_NumberLen)
                Return numberEstim
            End If

            Dim autoNumber As Integer = 1
            Dim numberBeforeAutoNum As String = ""
            ' Picks which cumulative base the counter is relative to; for absolute numbering
            ' numberBeforeAutoNum stays empty and is not used.
            Select Case Me.GLB_Number
                Case NumberOption.Number_RelativeToPrefix.ToString
                    numberBeforeAutoNum = NumberPrefix
                Case NumberOption.Number_RelativeToNext1.ToString
                    numberBeforeAutoNum = NumberNext
                Case NumberOption.Number_RelativeToNext2.ToString
                    numberBeforeAutoNum = NumberNext2
                Case NumberOption.Number_RelativeToSuffix.ToString
                    numberBeforeAutoNum = NumberSuffix
            End Select
            Using conMgr = MasterConMgr
                conMgr.OpenConnection()

                If Me.GLB_Number = NumberOption.Number_Absolute.ToString Then
                    ' Each call inserts a row into PMNumberSeq, so every absolute number consumes
                    ' one identity value whether or not it is saved.
                    autoNumber = CInt(conMgr.ExecuteScalar("insert into PMNumberSeq default values; select scope_identity()"))
                Else
                    ' Takes the text after the last "-" of every project number under the chosen
                    ' base. "_" is escaped because it is a LIKE wildcard, and parts use it in
                    ' place of spaces and other characters. Non-numeric tails are skipped, and
                    ' when none is left autoNumber stays at 1.
                    Dim obj As Object = conMgr.ExecuteScalar(String.Format("select MAX(CASE WHEN t <> '' AND t NOT LIKE '%[^0-9]%' AND LEN(t) < 10 THEN CAST(t AS int) END) from (select REVERSE(SUBSTRING(REVERSE(number), 0, CHARINDEX('-', REVERSE(number)))) as t from projects with (updlock) where number like {1}) x", SQLString(numberBeforeAutoNum & "-%"), SQLString(numberBeforeAutoNum.Replace("_", "[_]") + "-%")))
                    If Not IsDBNull(obj) Then
                        Dim maxNumber As Integer
                        If Integer.TryParse(obj.ToString, maxNumber) Then autoNumber = maxNumber + 1
                    End If
                End If

            End Using

            Dim zeroString As String = "00000000000000"
            ' Left on the 14-zero string makes a format mask of GLB_NumberLen zeros, so autoNumber
            ' 13 with length 4 becomes "0013".
            Dim numero As String = Format(autoNumber, Left(zeroString, Me.GLB_NumberLen))

            If Len(numero) > 0 Then
                ' The "-" is added only when some base exists, so a number with no parts is just
                ' the counter.
                If Len(numberEstim) > 0 Then numberEstim = numberEstim & "-"
                numberEstim = numberEstim & numero
            End If

            Return numberEstim
        End If
    End Function

    ''' <summary>
    ''' Appends one configured part to NumberEstim in place. Unknown names fall back to a lookup of
    ''' a table-link column on the main table whose control supplies the text. Text shorter than the
    ''' length is padded with "?" and cut to length; the "?" become "_" only when the source text is
    ''' non-empty, so "AB" with length 4 gives "AB__" while an empty group name gives "????".
    ''' </summary>
    Private Sub AppendNumberEstim(ByVal numOption As String,
                                  ByVal numOptionLength As Integer,
                                  ByRef NumberEstim As String,
                                  ByVal first As Boolean,
                                  ByVal fixedText As String)
        Dim numberPart As String = String.Empty
        Dim numMask As String = "??????????????????????"
        Dim numOptionEnum As NumerationOption
        If [Enum].TryParse(Of NumerationOption)(numOption, numOptionEnum) Then
            Select Case numOptionEnum
                Case NumerationOption.Aucun
                    numberPart = ""
                Case NumerationOption.NomDuGroupe
                    numberPart = Left(Me.groupName + numMask, numOptionLength)
                    If Not String.IsNullOrEmpty(Me.groupName) Then numberPart = numberPart.Replace("?", "_")
                Case NumerationOption.LoginDeLUtilisateur
                    Dim userName = Me.PMapp.GetChangeUserName()
                    numberPart = Left(userName + numMask, numOptionLength)
                    If Not String.IsNullOrEmpty(userName) Then numberPart = numberPart.Replace("?", "_")
                Case NumerationOption.FixedText
                    numberPart = fixedText
                Case Else
                    numberPart = GetDateNumberPart(numOptionEnum, numMask, numOptionLength)
            End Select
        Else
            ' The option name is matched against the RelatedTable of main-table columns, and the
            ' control of that table and column supplies its Number as the part text.
            Dim column As PMColumn = PMDesc.PMcolumns.Values.Where(Function(c) c.TableName = PMDesc.MainTableName AndAlso c.RelatedTable = numOption).FirstOrDefault()
            If Not String.IsNullOrEmpty(column.ColumnName) AndAlso column.ColumnType = PMColumnType.type_tablelink Then
                Dim c As PMControl = PMDesc.PMcontrols.Values.Where(Function(c0) c0.TableName = numOption AndAlso c0.ColumnName = column.ColumnName).FirstOrDefault()
                If Not IsNothing(c) Then
                    numberPart = Left(c.Number + numMask, numOptionLength)
                    If Not String.IsNullOrEmpty(c.Number) Then numberPart = numberPart.Replace("?", "_")
                End If
            End If
        End If
        ' A "-" separator goes in only before a non-empty, non-first part when something is
        ' already built, so empty parts add no doubled dashes.
        If Not first Then If Len(numberPart) > 0 Then If Len(NumberEstim) > 0 Then NumberEstim = NumberEstim & "-"

        ' Replacing "-" inside a part keeps "-" as the sole separator, which the split on "-" and
        ' the SQL search for the last "-" rely on.
        numberPart = numberPart.ToUpper().Replace(" ", "_").Replace("/", "_").Replace("\", "_").Replace("""", "_").Replace("!", "_").Replace("~", "_").Replace("@", "_").Replace("-", "_")
        NumberEstim = NumberEstim & numberPart
    End Sub

    ''' <summary>
    ''' The enum name is turned into a date format: JJ or DD becomes dd, AA or YY becomes yy, and
    ''' "_" becomes ".", so a name such as JJ_MM_AA formats as "dd.MM.yy". The result is then padded
    ''' with "?" and cut to the part length.
    ''' </summary>
    Private Function GetDateNumberPart(numOption As NumerationOption, numMask As String, numOptionLength As Integer) As String
        Dim numFormat As String = numOption.ToString.Replace("JJ", "dd").Replace("AA", "yy") _
                                                    .Replace("DD", "dd").Replace("YY", "yy") _
                                                    .Replace("_", ".")
        Return (Format(Date.Now, numFormat) + numMask).Substring(0, numOptionLength)
    End Function

    ''' <summary>
    ''' Only the rules row with internalindex 1 is read; if it is absent every GLB_ field keeps its
    ''' default.
    ''' </summary>
    Private Sub LoadGLBSettings()
        Using cmd As DbCommand = MasterConMgr.CreateCommand("SELECT * FROM rules WHERE internalindex = 1")
            Using r1 As DbDataReader = cmd.ExecuteReader()
                If r1.Read Then
                    Me.GLB_Prefix = r1("prefix")
                    Me.GLB_Next1 = r1("firstnext")
                    Me.GLB_Next2 = r1("secondnext")
                    Me.GLB_Suffix = r1("suffix")
                    Me.GLB_Number = r1("number")
                    Me.GLB_PrefixLen = r1("longprefix")
                    Me.GLB_Next1Len = r1("longfirstnext")
                    Me.GLB_Next2Len = r1("longsecondnext")
                    Me.GLB_SuffixLen = r1("longsuffix")
                    Me.GLB_NumberLen = r1("longnumber")
                    Me.GLB_FixedText = r1("fixedtext")
                    ' Pads a fixed text with fewer than four sections so later splits always yield
                    ' four entries.
                    If Me.GLB_FixedText.Split(";").Length < 4 Then Me.GLB_FixedText &= ";;;"
                End If
            End Using
        End Using
    End Sub


End Class

''' <summary>
''' A project row snapshot whose equality and hash use id alone, so two instances for the same row
''' match in dictionaries and sets.
''' </summary>
Public Class PMProject
	Implements IEquatable(Of PMProject)

	''' <summary>
	''' -1 marks a project that has not been given a database id.
	''' </summary>
	Public id As Integer = -1
	Public number As String
	Public lastqdvpath As String
	Public lastchgdate As Date
	Public projectid As Guid
	Public projectver As Integer
    Public isactive As Boolean
    Public LeadBUCode As String = ""
    Public LeadBUID As Integer
    Public CurrentUserIsProjectAdmin As Boolean
    Public IsLoaded As Boolean         'Project entirely loaded and Sumd
    Public BUBranches As Dictionary(Of Integer, PMBranch)
    Public IsLocked As Boolean
    Public IsOpenedOnce As Boolean
    Public MergeDate As Date 'Used to save state in merge analysis
    Public OwnerGroupName As String
    Public ParentID As Guid

    ''' <summary>
    ''' Project Modif pour quotation group import
    ''' </summary>
    ''' <remarks></remarks>
    Public IssuedFor As String
    Public IssuedForGroup As Boolean

    ''' <summary>
    ''' True when the row's stored lastchgdate is later than the one held here, or when the query
    ''' returns Nothing.
    ''' </summary>
    Public ReadOnly Property IsProjectChanged As Boolean
        Get
            Dim lastChgDate0 = MasterConMgr.ExecuteScalar("select lastchgdate from projects where id = " + Me.id.ToString)
            Return IsNothing(lastChgDate0) OrElse CDate(lastChgDate0) > Me.lastchgdate
        End Get
    End Property
	''' <summary>
	''' Reads lastqdvpath fresh from the database rather than from the field, and counts only a
	''' non-empty path.
	''' </summary>
	Public ReadOnly Property HasProjectEstimate As Boolean
		Get
            Dim lastqdvpath0 = MasterConMgr.ExecuteScalar("select lastqdvpath from projects where id = " + Me.id.ToString)
            Return Not IsNothing(lastqdvpath0) AndAlso lastqdvpath0.ToString <> ""
        End Get
    End Property
	''' <summary>
	''' Replaces BUBranches with the business units linked to this project through list_relations;
	''' the left join keeps a unit even when no matching users tree node exists.
	''' </summary>
	Public Sub LoadBUBranches(conMgr As ConnectionManager)
        Me.BUBranches = New Dictionary(Of Integer, PMBranch)()

        Using r As IDataReader = conMgr.GetDataReader(String.Format("SELECT lt.id, lt.label, b.id as bu_id, b.bu_name, b.bu_code " _
                + "FROM list_relations lr JOIN eucc_bu b ON lr.source = 'eucc_bu.bu' AND lr.pid = {0} AND lr.lid = b.id " _
                + "left join list_tree lt on lt.source = 'users' and lt.label = 'BU' + b.bu_code", Me.id))
            While r.Read()
                Dim b As PMBranch = PMBranch.GetBUBranch(r)
                ' Keyed by BUID, so a business unit returned twice makes Dictionary.Add throw.
                Me.BUBranches.Add(b.BUID, b)
            End While
        End Using
    End Sub
    Public Overrides Function ToString() As String
		Return Me.id.ToString() + " - " + Me.projectid.ToString()
	End Function
	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Nothing Then
			Return False
		End If
		Dim objAsProject As PMProject = TryCast(obj, PMProject)
		If objAsProject Is Nothing Then
			Return False
		Else
			Return Equals(objAsProject)
		End If
	End Function
	''' <summary>
	''' Hashing by id matches Equals, which also compares only id.
	''' </summary>
	Public Overrides Function GetHashCode() As Integer
		Return Me.id
	End Function
	Public Overloads Function Equals(other As PMProject) As Boolean Implements IEquatable(Of PMProject).Equals
		If other Is Nothing Then
			Return False
		End If
		Return Me.id.Equals(other.id)
	End Function
End Class
