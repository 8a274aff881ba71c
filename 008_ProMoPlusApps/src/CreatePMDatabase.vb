' Builds a SQL script that creates the database and its tables, or brings an existing database up
' to date, from the table and column descriptions in PMdesc, and writes it to the application's
' directory. CreateSQLScript walks each stored table. It asks SQLDataType and SQLDefaultValue for
' each column's type and default, and TranslateExpression for each computed column. It collects
' CREATE fragments and guarded ALTER statements side by side. The main table also gets _ischanged
' companion columns and comparison lists for its own template. All pieces are then put into
' provider-specific template files from the installation directory, workbook settings are patched
' in, and the installed update script is appended.
Imports ProMoPlus.Common.CommonUtility
Imports LorsaTro.Data.DataFunctions

Friend Class CreatePMDatabase

    Public Shared Function CreateSQLScript(ByVal PMapp As PMApplication, ByVal dbName As String, ByVal pmUser As String, ByVal psw As String, ByVal provider As LorsaTro.Data.EProvider) As String

        ' Callers pass these three values encrypted; they are decrypted before any use, so the
        ' script holds the plain names and password.
        dbName = LorsaTro.Common.Crypto.DecryptData(dbName)
        pmUser = LorsaTro.Common.Crypto.DecryptData(pmUser)
        psw = LorsaTro.Common.Crypto.DecryptData(psw)

        Dim installDir As String = PMApplication.GetInstallationDirectory
        Dim createDir As String = installDir & "\CreatePMdatabase\"
        ' The provider's enum name picks the template set, so a SqlServer provider reads files
        ' ending in "SqlServer.sql"; File.ReadAllText throws if a template is missing.
        Dim provName As String = String.Concat(provider.ToString, ".sql")
        Dim createDatabaseAndTablesTemplate As String = System.IO.File.ReadAllText(createDir & "\PMCreateDatabaseAndTablesTemplate_" & provName)
        Dim createTableTemplate As String = System.IO.File.ReadAllText(createDir & "\PMCreateTableTemplate_" & provName)
        Dim createProjectTableTemplate As String = System.IO.File.ReadAllText(createDir & "\PMCreateProjectTableTemplate_" & provName)


        Dim sbTables As New System.Text.StringBuilder(2000)
        Dim sbProjectTable As String = ""

        Dim wb As SpreadsheetGear.IWorkbook = Module1.PMdesc.Workbook
        ' These workbook settings drive later steps: UTC swaps getdate() for getutcdate(), and
        ' change tracking and estimate workflow become template flags; estimate workflow also adds
        ' system columns to the main table's lists.
        Dim useUTCTimes As Boolean = GetWorkbookDefinedName(wb, "PM_USE_UTC_TIMES", False)
        Dim changeTrackingEnabled As Boolean = GetWorkbookDefinedName(wb, "PM_CHANGE_TRACKING_ENABLED", False)
        Dim estimateWorkflowEnabled As Boolean = GetWorkbookDefinedName(wb, "PM_ESTIMATE_WORKFLOW_ENABLED", False)

        ' Scripts with these fixed names left by an earlier run are deleted from the application
        ' directory before the new one is written.
        If System.IO.File.Exists(PMApplication.GetPMappDirectory(PMapp.PMappName) & "\PMCreate_And_Update_" & provName) Then
            SafeDeleteFile(PMApplication.GetPMappDirectory(PMapp.PMappName) & "\PMCreate_And_Update_" & provName, False)
        End If
        If System.IO.File.Exists(PMApplication.GetPMappDirectory(PMapp.PMappName) & "\PMCreateDatabaseScript_" & provName) Then
            SafeDeleteFile(PMApplication.GetPMappDirectory(PMapp.PMappName) & "\PMCreateDatabaseScript_" & provName, False)
        End If
        If System.IO.File.Exists(PMApplication.GetPMappDirectory(PMapp.PMappName) & "\Update_Database_" & provName) Then
            SafeDeleteFile(PMApplication.GetPMappDirectory(PMapp.PMappName) & "\Update_Database_" & provName, False)
        End If

        ' get all pm tables
        For Each pmtable As PMTable In (From t In PMdesc.PMtables.Values Order By PMdesc.PMcolumns.Values.Any(Function(c) c.TableName = t.TableName And c.ColumnType = PMColumnType.type_tablelink))

            ' Skips internal tables, virtual tables, and the tables named eucc_bu and
            ' eucc_currencies; only the remaining tables get CREATE and update statements.
            If Not (Not pmtable.IsInternalTable AndAlso Not pmtable.IsVirtualTable AndAlso pmtable.TableName <> "eucc_bu") OrElse pmtable.TableName = "eucc_currencies" Then Continue For

            Dim tableName As String = pmtable.TableName
            'Create table script
            Dim createTableSQL As String = String.Empty
            Dim createFKConstraints As String = String.Empty
            Dim createIndexes As String = String.Empty
            Dim createTableSQLAll As String = ""
            Dim updateTableSQLAll As String = ""

            ' These lists collect the guarded update statements, while the string fields above
            ' collect the plain CREATE fragments for the same columns.
            Dim alterTableStatements As New List(Of String)
            Dim createFKConstraintStatements As New List(Of String)
            Dim createIndexStatements As New List(Of String)

            ' Multiple-table-link columns have no physical column, so they are left out here and
            ' again for the main table below.
            For Each pmcol As PMColumn In (From c As PMColumn In PMdesc.PMcolumns.Values Where c.TableName = tableName And c.ColumnType <> PMColumnType.type_multipletablelink)

                ' Only stored columns get a definition; computed columns become "name as (expr)"
                ' below, and virtual and estimate-workflow columns get nothing.
                If pmcol.IsComputed = False AndAlso pmcol.IsVirtual = False AndAlso pmcol.IsEstimateWorkflow = False Then
                    ' For example, an integer column Qty of table tasks with no default, on
                    ' SqlServer, gives "Qty int NOT NULL CONSTRAINT DF_tasks_Qty DEFAULT 0".
                    Dim colCreateStatement As String = String.Format("{0} {1} {2}", pmcol.ColumnName, SQLDataType(provider, pmcol.ColumnType, pmcol.FieldSize), SQLDefaultValue(provider, pmcol, pmcol.TableName))
                    createTableSQL &= String.Format("{0},{1}", colCreateStatement, Environment.NewLine)

                    ' Each ADD runs only when INFORMATION_SCHEMA lacks the column, so the update
                    ' part can be run again on an existing database without failing on existing
                    ' columns.
                    alterTableStatements.Add(String.Format("if not exists(select * from INFORMATION_SCHEMA.COLUMNS where TABLE_NAME = '{0}' and COLUMN_NAME = '{1}') begin" & vbCrLf &
                                                            "    PRINT 'Add column {0}.{1}'" & vbCrLf &
                                                            "	ALTER TABLE {0}" & vbCrLf &
                                                            "	ADD {2}" & vbCrLf &
                                                            "end", tableName, pmcol.ColumnName, colCreateStatement))

                    'Create table script
                    'CREATE TABLE Activities
                    '(
                    '    ID int NOT NULL PRIMARY KEY, -- Primary Key column
                    '    Subject varchar(255) NOT NULL,
                    '    Description varchar(255),
                    '    DueDay date,
                    '    CompletedDate date,
                    '    StartDate datetime,
                    '    EndDate datetime,
                    '    ActivityType int
                    ');


                    'Create table index script
                    'CREATE INDEX IX_ProjectAddress ON Project (Address)

                    If Not String.IsNullOrEmpty(pmcol.Index) AndAlso pmcol.ColumnType <> PMColumnType.type_tablelink AndAlso pmcol.ColumnType <> PMColumnType.type_multipletablelink Then
                        ' For example, an indexed column Status of table tasks gives "CREATE INDEX
                        ' IX_tasks_Status ON tasks (Status)"; link columns get a foreign key
                        ' instead of an index.
                        Dim createIndexStat As String = String.Format("CREATE INDEX IX_{0}_{1} ON {0} ({1})", tableName, pmcol.ColumnName)
                        createIndexes &= String.Format("{0};{1}", createIndexStat, vbCrLf)

                        createIndexStatements.Add(String.Format("if not exists (select * from sys.indexes WHERE object_id = OBJECT_ID('{0}') AND name = 'IX_{0}_{1}') begin" & vbCrLf &
                                    vbTab & "PRINT 'CREATE INDEX IX_{0}_{1}'" & vbCrLf &
                                    vbTab & "{2};" & vbCrLf &
                                    "end", tableName, pmcol.ColumnName, createIndexStat))
                    End If


                    'Create FK constraint script
                    'ALTER TABLE Activities WITH CHECK ADD CONSTRAINT FK_Activities_OwnerID FOREIGN KEY(OwnerID) REFERENCES Entities(id)

                    If pmcol.ColumnType = PMColumnType.type_tablelink AndAlso Not String.IsNullOrEmpty(pmcol.RelatedTable) Then
                        ' The constraint always points at the related table's id column; for
                        ' example, OwnerID linked to users gives "CONSTRAINT FK_tasks_OwnerID
                        ' FOREIGN KEY (OwnerID) REFERENCES users(id)".
                        Dim createFKConstStat As String = String.Format("CONSTRAINT FK_{0}_{1} FOREIGN KEY ({1}) REFERENCES {2}(id)", tableName, pmcol.ColumnName, pmcol.RelatedTable)
                        createFKConstraints &= String.Format("{0},{1}", createFKConstStat, vbCrLf)

                        createFKConstraintStatements.Add(String.Format("if not exists(select * from INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS where CONSTRAINT_NAME = 'FK_{0}_{1}') begin" & vbCrLf &
                                "    PRINT 'Add foreign key FK_{0}_{1}'" & vbCrLf &
                                "	ALTER TABLE {0} WITH CHECK ADD {2}" & vbCrLf &
                                "end", tableName, pmcol.ColumnName, createFKConstStat))
                    End If


                ElseIf pmcol.IsComputed Then
                    ' Computed columns are written only into the CREATE text, with no ALTER
                    ' statement, so an existing database does not gain them through the update
                    ' part.
                    createTableSQL &= String.Format("{0} as ({1}),{2}", pmcol.ColumnName, TranslateExpression(pmcol.ComputedExpression), vbCrLf)
                End If

            Next

            Dim createProjectTableSQL As String = ""
            Dim updateProjectTableSQL As String = ""
            Dim updateProjectTableCoalesceParam As String = ""
            Dim projectTableParamCoalesceDefaultValue As String = ""
            Dim updateProjectTableIsChanged As String = ""
            ' For the main table, each stored column is declared again together with a bit column
            ' named after it plus "_ischanged", and the same columns are listed for the template's
            ' column lists, parameters and change tests.
            If tableName = PMdesc.MainTableName Then
                For Each pmcol As PMColumn In (From c As PMColumn In PMdesc.PMcolumns.Values Where c.TableName = tableName And c.ColumnType <> PMColumnType.type_multipletablelink)
                    If Not pmcol.IsVirtual AndAlso Not pmcol.IsComputed AndAlso Not pmcol.IsEstimateWorkflow Then
                        ' Passing the table name plus "_history" makes the default constraints
                        ' DF_<table>_history_<col>, so their names differ from the main table's
                        ' DF_<table>_<col> constraints.
                        createProjectTableSQL &= String.Format("{3}{0} {1} {2},", pmcol.ColumnName, SQLDataType(provider, pmcol.ColumnType, pmcol.FieldSize), SQLDefaultValue(provider, pmcol, pmcol.TableName & "_history"), vbCrLf)
                        createProjectTableSQL &= vbCrLf & pmcol.ColumnName & "_ischanged bit NOT NULL DEFAULT 0,"
                        updateProjectTableSQL &= pmcol.ColumnName & ", " & pmcol.ColumnName & "_ischanged,"
                        updateProjectTableCoalesceParam &= pmcol.ColumnName & ", @" & pmcol.ColumnName & "_ischanged,"
                        projectTableParamCoalesceDefaultValue &= "@" & pmcol.ColumnName & "_ischanged bit=0,"
                        If pmcol.ColumnType = PMColumnType.type_tablelink Then
                            ' Link columns are compared through isnull(..., -999), so two nulls
                            ' count as unchanged and a null against a value counts as changed.
                            updateProjectTableIsChanged &= String.Format("@{0}_ischanged = case when isnull(i.{0},-999) = isnull(d.{0},-999) then 0 else 1 end,", pmcol.ColumnName)
                        Else
                            ' When only one side is null, "=" is not true and the both-null test
                            ' fails, so the case falls to else and reports 1 (changed).
                            updateProjectTableIsChanged &= String.Format("@{0}_ischanged = case when i.{0} = d.{0} or (i.{0} is null and d.{0} is null) then 0 else 1 end,", pmcol.ColumnName)
                        End If
                    End If
                Next
                ' These fixed workflow columns are added only to the update lists and change
                ' tests; they are not declared in the column text built above.
                If estimateWorkflowEnabled Then
                    For Each sysColumn As String In {"ewf_issued_for", "ewf_issued_for_group", "ewf_parent_projectid", "ewf_issuedate",
                        "ewf_mergedate", "ewf_duedate", "ewf_islocked", "ewf_iscalculated"}
                        updateProjectTableSQL &= sysColumn & ", " & sysColumn & "_ischanged,"
                        updateProjectTableCoalesceParam &= sysColumn & ", @" & sysColumn & "_ischanged,"
                        projectTableParamCoalesceDefaultValue &= "@" & sysColumn & "_ischanged bit=0,"
                        updateProjectTableIsChanged &= String.Format("@{0}_ischanged = case when i.{0} = d.{0} or (i.{0} is null and d.{0} is null) then 0 else 1 end,", sysColumn)
                    Next
                End If
            End If

            ' The comma lets the constraints follow the column list; dropping the last three
            ' characters removes the trailing comma and CR LF.
            If createFKConstraints <> "" Then createFKConstraints = "," & createFKConstraints.Substring(0, createFKConstraints.Length - 3)

            ' Sections go in this order, new columns, then indexes, then foreign keys, so the
            ' columns exist before the indexes and constraints that use them.
            updateTableSQLAll = String.Format("{0}{1}{0}{2}{0}{3}", Environment.NewLine,
                String.Join(Environment.NewLine, alterTableStatements.ToArray),
                String.Join(Environment.NewLine, createIndexStatements.ToArray),
                String.Join(Environment.NewLine, createFKConstraintStatements.ToArray))

            If tableName = PMdesc.MainTableName Then
                ' Each list is trimmed of its last character, the trailing comma; the column text
                ' loses three, its comma and two-character line break. The flags are passed as 1
                ' or 0.
                createProjectTableSQL = String.Format(createProjectTableTemplate, pmtable.TableName, createTableSQL.Substring(0, createTableSQL.Length - 3) & vbCrLf & createFKConstraints, createIndexes,
                                                      createProjectTableSQL.Substring(0, createProjectTableSQL.Length - 1),
                                                      updateProjectTableSQL.Substring(0, updateProjectTableSQL.Length - 1),
                                                      updateProjectTableCoalesceParam.Substring(0, updateProjectTableCoalesceParam.Length - 1),
                                                      projectTableParamCoalesceDefaultValue.Substring(0, projectTableParamCoalesceDefaultValue.Length - 1),
                                                      updateProjectTableIsChanged.Substring(0, updateProjectTableIsChanged.Length - 1),
                                                      If(changeTrackingEnabled, 1, 0),
                                                      If(estimateWorkflowEnabled, 1, 0),
                                                      updateTableSQLAll)
                ' Only the table named PMdesc.MainTableName reaches this branch, and its script is
                ' kept apart from the other tables.
                sbProjectTable = createProjectTableSQL

            Else
                ' Other tables use the simpler template with four placeholders: name, columns with
                ' constraints, indexes and update statements.
                createTableSQLAll = String.Format(createTableTemplate, pmtable.TableName, createTableSQL.Substring(0, createTableSQL.Length - 3) & vbCrLf & createFKConstraints, createIndexes,
                                                  updateTableSQLAll)

                sbTables.Append(createTableSQLAll).Append(vbCrLf)
            End If
        Next

        ' The installed update script is read after the table loop and gets a "Use <database>"
        ' line first, so its statements run in the new database.
        Dim createScriptText As String = String.Concat("Use ", dbName, vbCrLf & vbCrLf & System.IO.File.ReadAllText(installDir & "\Update_DB\Update_Database_" & provName))

        ' The replacement runs on all four texts, including the "getdate()" defaults written by
        ' SQLDefaultValue for date columns with no default value.
        If useUTCTimes Then
            createDatabaseAndTablesTemplate = createDatabaseAndTablesTemplate.Replace("getdate()", "getutcdate()")
            sbTables = sbTables.Replace("getdate()", "getutcdate()")
            sbProjectTable = sbProjectTable.Replace("getdate()", "getutcdate()")
            createScriptText = createScriptText.Replace("getdate()", "getutcdate()")
        End If
        ' These placeholders are replaced as text before String.Format, so braces in an inserted
        ' free-text value, such as PM_UCC_PSW, are doubled to be kept literally.
        createDatabaseAndTablesTemplate = createDatabaseAndTablesTemplate.Replace("@USE_UTC_TIMES", If(useUTCTimes, "1", "0"))
        ' Each flag placeholder gets "1" or "0"; the QDV one below is inverted, so functions
        ' enabled (true when the name is absent) give "0" for hiding the buttons.
        createDatabaseAndTablesTemplate = createDatabaseAndTablesTemplate.Replace("@UCC_ENABLED", If(GetWorkbookDefinedName(wb, "PM_UCC_ENABLED", False), "1", "0"))
        createDatabaseAndTablesTemplate = createDatabaseAndTablesTemplate.Replace("@UCC_PSW", SQLString(CStr(GetWorkbookDefinedName(wb, "PM_UCC_PSW", ""))).Replace("{", "{{").Replace("}", "}}"))
        createDatabaseAndTablesTemplate = createDatabaseAndTablesTemplate.Replace("@CHANGE_TRACKING_ENABLED", If(changeTrackingEnabled, "1", "0"))
        createDatabaseAndTablesTemplate = createDatabaseAndTablesTemplate.Replace("@HideQDVEstimateButtons", If(GetWorkbookDefinedName(wb, "PM_QDV_FUNCTIONS_ENABLED", True), "0", "1"))

        'Create script
        Dim sbScript As String = String.Format(createDatabaseAndTablesTemplate, dbName, pmUser, SQLString(psw), Date.Now, _
                        sbTables.ToString, sbProjectTable, PMApplication.VersionComplete)

        ' The final text above fills {0} database name, {1} user, {2} quoted password, {3} current
        ' time, {4} other tables, {5} main table script and {6} version. Characters not allowed in
        ' file names are removed from the generated name.
        Dim createFileName As String = PMApplication.GetPMappDirectory(PMapp.PMappName) & "\" & LorsaTro.Common.CommonUtility.RemoveInvalidFileNameChars("PMCreate_And_Update_" & dbName & "_" & PMApplication.VersionComplete & "_" & provName, "")
        ' The create script comes first, then two blank lines, then the update script;
        ' WriteAllText replaces any file already at that path.
        IO.File.WriteAllText(createFileName, sbScript & Environment.NewLine & Environment.NewLine & createScriptText)

        ' Returns the full path of the written script.
        Return createFileName
    End Function

    ''' <summary>
    ''' Maps a column type to its SQL type; varchar without a positive size falls back to
    ''' nvarchar(1000), and any type not listed throws NotImplementedException.
    ''' </summary>
    Private Shared Function SQLDataType(ByVal provider As LorsaTro.Data.EProvider, ByVal colType As PMColumnType, ByVal colSize As Int32) As String
        'varchar(320) 
        Select Case colType
            Case PMColumnType.type_varchar
                If colSize > 0 Then
                    Return String.Format("nvarchar({0})", CStr(colSize))
                Else
                    Return "nvarchar(1000)"
                End If
            Case PMColumnType.type_integer, PMColumnType.type_tablelink, PMColumnType.type_multipletablelink
                Return "int"
            Case PMColumnType.type_float
                Return "float(53)"
            Case PMColumnType.type_boolean
                ' Only the SqlServer provider gets bit; any other provider gets smallint.
                Return If(provider = LorsaTro.Data.EProvider.SqlServer, "bit", "smallint")
            Case PMColumnType.type_date
                Return "datetime"
            Case PMColumnType.type_memo
                Return "varbinary(max)"
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Builds the nullability and default text that follows the type; link and memo columns are
    ''' nullable with no default, and all others are NOT NULL with a default.
    ''' </summary>
    Private Shared Function SQLDefaultValue(ByVal dbType As LorsaTro.Data.EProvider, ByVal PMcol As PMColumn, ByVal tableName As String) As String

        ' Only SqlServer gets a named constraint such as "CONSTRAINT DF_tasks_Qty"; other
        ' providers get "NOT NULL  DEFAULT " with no name.
        Dim constr As String = String.Format("NOT NULL {0} DEFAULT ", If(dbType = LorsaTro.Data.EProvider.SqlServer, String.Format("CONSTRAINT DF_{0}_{1}", tableName, PMcol.ColumnName), ""))

        Dim colDefaultValue As Object = PMcol.DefaultValue

        Select Case PMcol.ColumnType
            Case PMColumnType.type_varchar
                Return String.Format("{0}{1}", constr, SQLString(CStr(If(colDefaultValue, String.Empty))))
            Case PMColumnType.type_tablelink, PMColumnType.type_multipletablelink
                Return "NULL "
            Case PMColumnType.type_integer, PMColumnType.type_float
                ' A missing default becomes 0, so "Qty int NOT NULL ... DEFAULT 0".
                Return String.Format("{0}{1}", constr, CStr(If(colDefaultValue, 0)))
            Case PMColumnType.type_boolean
                ' An empty default gives 0; otherwise the text is read as a Boolean and CInt(True)
                ' is -1 in VB, which Math.Abs turns into 1.
                Return constr & CStr(If(String.IsNullOrEmpty(CStr(colDefaultValue)), 0, Math.Abs(CInt(String2Boolean(CStr(colDefaultValue), False)))))
            Case PMColumnType.type_date
                Dim dt As Date = MasterConMgr.ToDateTime(colDefaultValue, False)
                ' An empty default gives getdate(), which the UTC setting may later change;
                ' otherwise the parsed date is quoted in invariant yyyy-MM-ddTHH:mm:ss form.
                Return String.Format("{0}{1}", constr, If(String.IsNullOrEmpty(CStr(colDefaultValue)), "getdate()", SQLString(String.Format("{0}", dt.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)))))
            Case PMColumnType.type_memo
                Return "NULL"
            Case Else
                Throw New NotImplementedException
        End Select

    End Function

    ''' <summary>
    ''' Rewrites a three-argument if() into a CASE expression and returns any other expression
    ''' trimmed but otherwise unchanged.
    ''' </summary>
    Private Shared Function TranslateExpression(ByVal ComputedExpression As String) As String
        ComputedExpression = ComputedExpression.Trim
        If ComputedExpression.ToLower Like "if(*)" Then
            ' Drops "if(" and the closing ")": "if(a>0,1,2)" gives "a>0,1,2", which splits into
            ' three parts and becomes "case when a>0 then 1 else 2 end".
            Dim argStr As String = ComputedExpression.Substring(3, ComputedExpression.Length - 4)
            Dim argCol() As String = argStr.Split(","c)
            ' The split is on every comma, so an argument that holds its own comma gives a count
            ' other than three, and the expression is returned unchanged.
            If argCol.Length = 3 Then
                Return String.Format("case when {0} then {1} else {2} end", argCol(0), argCol(1), argCol(2))
            End If
        End If
        Return ComputedExpression
    End Function

End Class
