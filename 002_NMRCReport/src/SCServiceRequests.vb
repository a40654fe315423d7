' Builds the SQL text for a service-request report run and, for the field list, looks up which
' display flags the run has switched on. The six data-set builders follow one pattern: they read
' the run's start time, end time and task-type list through ReportRunPar.load, format the times as
' literals, and concatenate a query over ErmSCCube. Their task-type clauses are added only when
' the list is not "0". The shared fields are filled once, on first use of the class, and the
' closed-state list they yield goes into every runtime column. Only getFieldsSQL queries the
' database; the other builders return text for a caller to run.
Imports NMRCReport.SCUtils

Public Class SCServiceRequests

    Const LOG_CAT As String = "NMRCReport"

    ''' <summary>
    ''' Declared As Object, so read and PATH_TGRC below are resolved by late binding at run time,
    ''' which compiles only with Option Strict off. The instance lives for the life of the process.
    ''' </summary>
    Private Shared objReg As Object = New NMRCBase.Registry()
    ''' <summary>
    ''' Shared initializers run in the order written, so objReg must stay above this line and
    ''' thisClosedStates below it. The empty string is handed to read as its default argument.
    ''' </summary>
    Private Shared nmdbsrvname = objReg.read("nmdbsrvname", "", objReg.PATH_TGRC)
    ''' <summary>
    ''' Computed once per process from the registry server name, not from the nmdbsrvname argument
    ''' the methods take, so a run against another server still uses this list. It is inserted
    ''' verbatim between the parentheses of "stateref IN (...)", so it has to be a comma-separated
    ''' list the SQL parser accepts. A change to the configured closed states only takes effect
    ''' after the process restarts.
    ''' </summary>
    Private Shared thisClosedStates As String = SCUtils.getClosedRelevantStates(nmdbsrvname)

    ''' <summary>
    ''' These four ids drive the tgnmdblib lookup in getFieldsSQL. The first becomes the object type
    ''' of the get, the second and fourth are fields matched in the condition filter, and the third
    ''' is the field read from each returned row.
    ''' </summary>
    Private Const O_ERMREPORTRUNPAR As Integer = 9490  ' Ermreportrunpar
    Private Const ERM_P_REPORT As Integer = 9636  'ermreportrunid
    Private Const P_NAME As Integer = 16  ' Name
    Private Const P_VALUE As Integer = 1312  ' value for paramenters

    ''' <summary>
    ''' Returns a UNION of up to ten constant rows, one per grouping dimension. Each row gives an
    ''' id, the qualified id and name columns, the matching foreign-key column in ErmSCCube, the
    ''' table name, and a singular and plural label. A row survives only when its flag name is among
    ''' this run's parameters whose value is "1"; with hd_displaycompany and hd_displaypriority set,
    ''' rows 1 and 7 come back. Any exception is logged and turns into an empty string, which
    ''' callers must check for before running the text.
    ''' </summary>
    Public Shared Function getFieldsSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim returnValue As String = ""

        Try
            ' Uses the server name passed in, which defaults to an empty string, rather than the
            ' shared name read from the registry.
            Dim dbSrv As New NMRCBase.NMDBSrv(nmdbsrvname)

            'create get filter
            Dim gf As tgnmdblib.GetFilter = New tgnmdblib.GetFilter
            ' Restricts the get to report-run parameter objects.
            gf.objecttype = O_ERMREPORTRUNPAR

            'create cnd-filter
            Dim cf As tgnmdblib.CndFilter = New tgnmdblib.CndFilter
            ' CInt narrows the Long reference, so a value beyond Integer range throws
            ' OverflowException, which the Catch below logs before returning "".
            cf.field(ERM_P_REPORT).eq(CInt(reportrunref))
            ' The value is compared as the string "1", so parameters holding other text such as
            ' "0" or "true" do not end up in the flag list.
            cf.field(P_VALUE).eq("1")

            ' The lookup runs here; a failure in the server call lands in the Catch rather than
            ' reaching the caller.
            Dim vecFlagsSet As tgnmdblib.Vector = dbSrv.srv.get(gf, cf)

            ' Seeded with an empty literal so the IN lists below are never empty. With no flags
            ' set the list is just '', which no hd_display name equals, so the query yields zero
            ' rows instead of a syntax error. Two flags give "'', 'hd_displaycompany',
            ' 'hd_displaypriority'".
            Dim strFlagNames As String = "''"

            If vecFlagsSet.size > 0 Then

                ' runPar has no declared type and is indexed by the field id P_NAME; each returned
                ' row adds one name to the list.
                For Each runPar In vecFlagsSet

                    ' The "" & prefix turns a Nothing field into an empty string before Replace.
                    ' Doubling apostrophes keeps a name inside its literal: a name my'flag is
                    ' written as 'my''flag'.
                    strFlagNames &= ", '" & Replace("" & runPar(P_NAME), "'", "''") & "'"

                Next

            End If

            ' Each branch is a SELECT of constants with no FROM. Its WHERE compares a fixed flag
            ' name with the list, so the branch yields its one row or nothing. Every branch must
            ' keep the same seven columns in the same order, or the UNION fails. Ids 1 to 10 keep
            ' the rows distinct, and since there is no ORDER BY the server chooses the row order.
            ' The State row, id 10, is gated by hd_displaysnapshot rather than by a state-named
            ' flag.
            returnValue = " SELECT 1 id,'ErmSCCompany.id' ermscrefname,'ErmSCCompany.name' ermscnamename,'ErmSCCube.companyref' cubefieldrefname,  'ErmSCCompany' tablename,'Company' alias,'Companies' aliaspl " & _
            " WHERE 'hd_displaycompany' in (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 2 id, 'ErmSCCostcenter.id' ermscrefname,'ErmSCCostcenter.name' ermscnamename,'ErmSCCube.costcenterref' cubefieldrefname, 'ErmSCCostcenter' tablename,'Costcenter' alias,'Costcenters' aliaspl " & _
            " WHERE 'hd_displaycostcenter' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 3 id, 'ErmSCCategory.id' ermscrefname,'ErmSCCategory.name' ermscnamename,'ErmSCCube.categoryref' cubefieldrefname,  'ErmSCCategory' tablename,'Category' alias,'Categories' aliaspl " & _
            " WHERE 'hd_displaycategory' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 4 id,'ErmSCProject.id' ermscrefname,'ErmSCProject.name' ermscnamename,'ErmSCCube.projectref' cubefieldrefname,  'ErmSCProject' tablename,'Project' alias,'Projects' aliaspl " & _
            " WHERE 'hd_displayproject' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 5 id,'ErmSCLocation.id' ermscrefname,'ErmSCLocation.name' ermscnamename,'ErmSCCube.locationref' cubefieldrefname,  'ErmSCLocation' tablename,'Location' alias,'Locations' aliaspl " & _
            " WHERE 'hd_displaylocation' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 6 id,'ErmSCDepartment.id' ermscrefname,'ErmSCDepartment.name' ermscnamename,'ErmSCCube.departmentref' cubefieldrefname,  'ErmSCDepartment' tablename,'Department' alias,'Departments' aliaspl " & _
            " WHERE 'hd_displaydepartment' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 7 id,'ErmSCPriority.id' ermscrefname,'ErmSCPriority.name' ermscnamename,'ErmSCCube.priorityref' cubefieldrefname,  'ErmSCPriority' tablename,'Priority' alias,'Priorities' aliaspl " & _
            " WHERE 'hd_displaypriority' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 8 id,'ErmSCSupporterUserdata.userref' ermscrefname,'ErmSCSupporterUserdata.fullname' ermscnamename,'ErmSCCube.agentuserref' cubefieldrefname,  'ErmSCSupporterUserdata' tablename,'Supporter' alias,'Supporters' aliaspl " & _
            " WHERE 'hd_displaysupporter' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 9 id,'ErmSCGroup.id' ermscrefname,'ErmSCGroup.name' ermscnamename,'ErmSCCube.groupref' cubefieldrefname,  'ErmSCGroup' tablename,'Supporter Group' alias,'Supporter Groups' aliaspl " & _
            " WHERE 'hd_displaysupportergroup' IN (" & strFlagNames & ")" & _
            " UNION " & _
            " SELECT 10 id,'ErmSCState.id' ermscrefname,'ErmSCState.defaultname' ermscnamename,'ErmSCCube.stateref' cubefieldrefname,  'ErmSCState' tablename,'State' alias,'States' aliaspl " & _
            " WHERE 'hd_displaysnapshot' IN (" & strFlagNames & ") "


        Catch ex As Exception
            ' Logs the whole exception text together with the run reference, so the failing run
            ' can be identified from the log.
            Dim myLog As NMRCBase.LogFile = New NMRCBase.LogFile()
            myLog.errorLog("Error:" & ex.ToString & vbNewLine & " While Creating SQL-String. Reportreference:" & reportrunref, "tNMCReport", "SCServiceRequestsCriteria.getFieldsSQL", 0)
            ' The empty string is the only failure signal a caller receives from this method.
            Return ""
        End Try

        ' Reached only when the Try block completed, so the string here is always the full UNION.
        Return returnValue

    End Function

    ''' <summary>
    ''' Builds the per-category data set as five unioned blocks over ErmSCCube. Each block RIGHT
    ''' OUTER JOINs the cube to the cross product of every category with every state allowed for the
    ''' chosen task types. Category/state pairs without tasks therefore still yield a row with a
    ''' null taskref. Column orderby tags the block: 1 counts all logged tasks, 2 counts tasks per
    ''' state, 3 and 4 carry runtime and working-hour runtime of closed tasks, and 5 carries
    ''' seconds. There is no exception handler, so a failed parameter load or date conversion
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function getDataSetCategorySQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim myLog As NMRCBase.LogFile = New NMRCBase.LogFile()

        Dim sSQL As String

        ' The loaded value is cast with CType to Date on the next line. A value that cannot be
        ' converted, for example an empty string, throws InvalidCastException there.
        Dim STARTTIME = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        ' Rebuilds the time as year-month-day hour:minute with no zero padding and no seconds: a
        ' value in month 3, day 5 at 09:07:45 becomes "<year>-3-5 9:7". Dropping the seconds moves
        ' the lower bound back to the start of the minute. Hour returns 0 to 23, so afternoon
        ' times stay in 24-hour form.
        STARTTIME = Year(CType(STARTTIME, Date)) & "-" & Month(CType(STARTTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(STARTTIME, Date)) & " " & Hour(CType(STARTTIME, Date)) & ":" & Minute(CType(STARTTIME, Date))
        Dim ENDTIME = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        ' The end bound is used with "<", so the minute given here is excluded: an end of 10:00
        ' keeps tasks started up to 09:59:59.
        ENDTIME = Year(CType(ENDTIME, Date)) & "-" & Month(CType(ENDTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(ENDTIME, Date)) & " " & Hour(CType(ENDTIME, Date)) & ":" & Minute(CType(ENDTIME, Date))
        Dim tasktyperefs = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        ' Keeps only digits and commas, so "12, 15;x" becomes "12,15". The cleaned text is pasted
        ' into every IN list below. The exact value "0" means no task-type restriction: each such
        ' clause is left out and all task types count.
        tasktyperefs = System.Text.RegularExpressions.Regex.Replace("" & tasktyperefs, "[^0-9,]", "")

        ' Block 1 forces stateref to 0 and statename to 'Total Logged'. Its pki is 1 for a matched
        ' task and 0 for a pair without one. UNION removes identical rows, so all unmatched pairs
        ' of one category collapse to a single zero row. A task joins only the cross-product row
        ' for its own category and state, and so appears once.
        sSQL = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.categoryref, tmp1.categoryname, tmp1.pki from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, tmp.categoryref, tmp.categoryname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCategory WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        ' Narrows the states in the cross product to those ErmSCTasktypeState links to the chosen
        ' task types; with "0" every state listed in that table is used.
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' The date and type conditions sit in the ON clause, not in a WHERE, so pairs without
        ' matching tasks survive with null cube columns. Moving them into a WHERE would drop
        ' exactly those zero rows.
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.categoryref = tmp.categoryref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        ' Filters the cube side of the join by the same type list as the state subquery.
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 2 keeps the real stateref and statename. A category with four allowed states and
        ' no tasks still yields four rows with pki 0, one per state.
        sSQL = sSQL & "UNION select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, tmp.categoryref, tmp.categoryname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCategory WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.categoryref = tmp.categoryref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 3 puts runtime in pki only for tasks whose state is in the shared closed-state
        ' list. Open tasks get null, so an AVG over pki skips them rather than counting them as
        ' zero.
        sSQL = sSQL & "UNION select 3 as orderby, scc.taskref, 0, 'Avg. Runtime (hh:mm:ss)' as statename, tmp.categoryref, tmp.categoryname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCategory WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.categoryref = tmp.categoryref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 4 mirrors block 3 but uses the working-hour runtime column.
        sSQL = sSQL & "UNION select 4 as orderby, scc.taskref, 0, 'Avg. Runtime Workinghour (hh:mm:ss)' as statename, tmp.categoryref, tmp.categoryname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCategory WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.categoryref = tmp.categoryref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 5 takes seconds for every matched task regardless of state, and null for pairs
        ' without tasks.
        sSQL = sSQL & "union select 5 as orderby, scc.taskref, 0, 'Processing Time (hh:mm:ss)' as statename, tmp.categoryref, tmp.categoryname, seconds as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCategory WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.categoryref = tmp.categoryref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' The outer filter keeps only categories that own at least one cube row in the period and
        ' type list. Categories the cross join produced but no task uses drop out entirely. The
        ' INNER JOIN also leaves out cube rows whose categoryref matches no category.
        sSQL = sSQL & ") tmp1 " & _
        "where tmp1.categoryref in (Select categoryref from ermsccube scc " & _
        "INNER JOIN ErmSCCategory on ErmSCCategory.id = scc.categoryref " & _
        "WHERE scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' GROUP BY makes the subquery a distinct list. The final order keeps each category's rows
        ' together, blocks 1 to 5 in turn, with states by id inside block 2.
        sSQL = sSQL & "group by categoryref) " & _
        "order by tmp1.categoryname, tmp1.orderby, tmp1.stateref"

        ' The text is returned without being run. The date literals and type list are already
        ' embedded, so it needs no parameters.
        Return sSQL

    End Function

    ''' <summary>
    ''' Same five-block structure as the category builder, keyed on companies and scc.companyref. A
    ''' task whose company reference matches no company row joins no cross-product row, so the RIGHT
    ''' OUTER JOIN leaves it out of every block.
    ''' </summary>
    Public Shared Function getDataSetCompanySQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim myLog As NMRCBase.LogFile = New NMRCBase.LogFile()

        Dim sSQL As String

        Dim STARTTIME = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        ' Same formatting as the start bound; the month and day are not padded, so the literal for
        ' a value on day 5 of month 3 reads "-3-5".
        STARTTIME = Year(CType(STARTTIME, Date)) & "-" & Month(CType(STARTTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(STARTTIME, Date)) & " " & Hour(CType(STARTTIME, Date)) & ":" & Minute(CType(STARTTIME, Date))
        Dim ENDTIME = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        ENDTIME = Year(CType(ENDTIME, Date)) & "-" & Month(CType(ENDTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(ENDTIME, Date)) & " " & Hour(CType(ENDTIME, Date)) & ":" & Minute(CType(ENDTIME, Date))
        Dim tasktyperefs = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        ' Spaces are removed as well, so "3, 4" and "3,4" produce the same clause.
        tasktyperefs = System.Text.RegularExpressions.Regex.Replace("" & tasktyperefs, "[^0-9,]", "")

        ' Block 1 for companies joins on companyref, so each task is counted once, under its own
        ' company and current state.
        sSQL = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.companyref, tmp1.companyname, tmp1.pki from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, tmp.companyref, tmp.companyname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCompany.id as companyref, ErmSCCompany.name AS companyname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCompany WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Tasks started at the start minute are included and those at the end minute are not, so
        ' consecutive periods do not overlap.
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.companyref = tmp.companyref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 2 per company and state; the final ORDER BY sorts these rows by stateref, which
        ' here is the state id.
        sSQL = sSQL & "UNION select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, tmp.companyref, tmp.companyname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCompany.id as companyref, ErmSCCompany.name AS companyname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCompany WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.companyref = tmp.companyref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 3 for companies. A closed task with a null runtime gives null in pki, just as an
        ' open task does.
        sSQL = sSQL & "UNION select 3 as orderby, scc.taskref, 0, 'Avg. Runtime (hh:mm:ss)' as statename, tmp.companyref, tmp.companyname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCompany.id as companyref, ErmSCCompany.name AS companyname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCompany WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.companyref = tmp.companyref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION select 4 as orderby, scc.taskref, 0, 'Avg. Runtime Workinghour (hh:mm:ss)' as statename, tmp.companyref, tmp.companyname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCompany.id as companyref, ErmSCCompany.name AS companyname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCompany WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.companyref = tmp.companyref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 5 for companies, with the same per-task seconds value as the category version.
        sSQL = sSQL & "union select 5 as orderby, scc.taskref, 0, 'Processing Time (hh:mm:ss)' as statename, tmp.companyref, tmp.companyname, seconds as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCCompany.id as companyref, ErmSCCompany.name AS companyname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCompany WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.companyref = tmp.companyref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Companies without any cube row in the period are dropped here, even though the cross
        ' join produced rows for them.
        sSQL = sSQL & ") tmp1 " & _
        "where tmp1.companyref in (Select companyref from ermsccube scc " & _
        "INNER JOIN ErmSCCompany on ErmSCCompany.id = scc.companyref " & _
        "WHERE scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Sorting by company name before block number interleaves the rows of two companies that
        ' share a name; companyref is still present to tell them apart.
        sSQL = sSQL & "group by companyref) " & _
        "order by tmp1.companyname, tmp1.orderby, tmp1.stateref"

        Return sSQL

    End Function

    ''' <summary>
    ''' Project variant of the five-block data set. It joins on scc.projectref and keeps only
    ''' projects with cube rows in the period.
    ''' </summary>
    Public Shared Function getDataSetProjectSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim myLog As NMRCBase.LogFile = New NMRCBase.LogFile()

        Dim sSQL As String

        ' The parameter names "starttime", "endtime" and "tasktyperef" are the same in all six
        ' builders, so renaming one in the stored run parameters means changing every method.
        Dim STARTTIME = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        STARTTIME = Year(CType(STARTTIME, Date)) & "-" & Month(CType(STARTTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(STARTTIME, Date)) & " " & Hour(CType(STARTTIME, Date)) & ":" & Minute(CType(STARTTIME, Date))
        Dim ENDTIME = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        ENDTIME = Year(CType(ENDTIME, Date)) & "-" & Month(CType(ENDTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(ENDTIME, Date)) & " " & Hour(CType(ENDTIME, Date)) & ":" & Minute(CType(ENDTIME, Date))
        Dim tasktyperefs = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        ' Same digit-and-comma cleanup as the other builders, with "0" again disabling every type
        ' clause.
        tasktyperefs = System.Text.RegularExpressions.Regex.Replace("" & tasktyperefs, "[^0-9,]", "")

        ' Block 1 for projects counts every task in the period once, with pki 1.
        sSQL = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.projectref, tmp1.projectname, tmp1.pki from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, tmp.projectref, tmp.projectname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCProject.id as projectref, ErmSCProject.name AS projectname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCProject WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' A task attaches to a cross-product row only when both its state and its project match.
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.projectref = tmp.projectref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, tmp.projectref, tmp.projectname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCProject.id as projectref, ErmSCProject.name AS projectname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCProject WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.projectref = tmp.projectref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Closed-task runtime per project; pairs without tasks and open tasks give null.
        sSQL = sSQL & "UNION select 3 as orderby, scc.taskref, 0, 'Avg. Runtime (hh:mm:ss)' as statename, tmp.projectref, tmp.projectname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCProject.id as projectref, ErmSCProject.name AS projectname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCProject WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.projectref = tmp.projectref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION select 4 as orderby, scc.taskref, 0, 'Avg. Runtime Workinghour (hh:mm:ss)' as statename, tmp.projectref, tmp.projectname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCProject.id as projectref, ErmSCProject.name AS projectname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCProject WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.projectref = tmp.projectref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 5 for projects, with seconds for every matched task.
        sSQL = sSQL & "UNION select 5 as orderby, scc.taskref, 0, 'Processing Time (hh:mm:ss)' as statename, tmp.projectref, tmp.projectname, seconds as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCProject.id as projectref, ErmSCProject.name AS projectname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCProject WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.projectref = tmp.projectref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Keeps only projects present in the cube for the period and type list.
        sSQL = sSQL & ") tmp1 " & _
        "where tmp1.projectref in (Select projectref from ermsccube scc " & _
        "INNER JOIN ErmSCProject on ErmSCProject.id = scc.projectref " & _
        "WHERE scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Final sort is by project name, then block, then state id.
        sSQL = sSQL & "group by projectref) " & _
        "order by tmp1.projectname, tmp1.orderby, tmp1.stateref"

        Return sSQL

    End Function

    ''' <summary>
    ''' Builds the per-supporter data set from ErmSCSupporterUserdata and adds a NOT ASSIGNED
    ''' pseudo-supporter with id 0 for tasks whose agentuserref is 0. Those rows cross-join groups
    ''' instead, match on scc.groupref, and then overwrite the id and name with constants. An extra
    ''' sortgraph column is 1 on the assigned Total Logged rows, 2 on the NOT ASSIGNED Total Logged
    ''' rows, and 0 elsewhere. Tasks with a negative agentuserref satisfy neither "&gt; 0" nor "= 0"
    ''' and appear in no block.
    ''' </summary>
    Public Shared Function getDataSetSupporterSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim myLog As NMRCBase.LogFile = New NMRCBase.LogFile()

        Dim sSQL As String

        Dim STARTTIME = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        STARTTIME = Year(CType(STARTTIME, Date)) & "-" & Month(CType(STARTTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(STARTTIME, Date)) & " " & Hour(CType(STARTTIME, Date)) & ":" & Minute(CType(STARTTIME, Date))
        Dim ENDTIME = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        ENDTIME = Year(CType(ENDTIME, Date)) & "-" & Month(CType(ENDTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(ENDTIME, Date)) & " " & Hour(CType(ENDTIME, Date)) & ":" & Minute(CType(ENDTIME, Date))
        Dim tasktyperefs = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        ' Same cleanup as the other builders.
        tasktyperefs = System.Text.RegularExpressions.Regex.Replace("" & tasktyperefs, "[^0-9,]", "")

        ' In the assigned Total Logged block, the agentuserref > 0 condition keeps unassigned
        ' tasks from attaching to a supporter whose userref is 0.
        sSQL = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.supporteruserref, tmp1.supportername, tmp1.pki, tmp1.sortgraph from ( " & _
        "SELECT 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' AS statename, tmp.supporteruserref, tmp.supportername, case when scc.taskref is null then 0 else 1 end as pki, 1 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCSupporterUserdata.userref AS supporteruserref, ErmSCSupporterUserdata.fullname AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState " & _
        "CROSS JOIN ErmSCSupporterUserdata " & _
        "WHERE ErmSCState.id IN (SELECT stateidref " & _
        "FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Unlike the other builders, this join matches on agentuserref, so a task is counted under
        ' the supporter it is assigned to, not under its group.
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref AND scc.agentuserref = tmp.supporteruserref " & _
        "AND scc.agentuserref > 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Still orderby 1, this is the unassigned total. The id and name are constants, so UNION
        ' collapses the rows from all groups to one zero row plus one row per unassigned task.
        sSQL = sSQL & "UNION SELECT 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' AS statename, 0 as supporteruserref, 'NOT ASSIGNED' as supportername, case when scc.taskref is null then 0 else 1 end as pki, 2 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id AS supporteruserref, ErmSCGroup.name AS supportername, ErmSCState.id AS stateref, ErmSCState.defaultname AS " & _
        "statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' An unassigned task attaches here only through its groupref; one whose group is missing
        ' from ErmSCGroup drops out of this block.
        sSQL = sSQL & ")) tmp ON scc.stateref = tmp.stateref AND scc.groupref = tmp.supporteruserref AND scc.agentuserref = 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Block 2 per supporter and state. Here stateref is the literal 0, so the final ORDER BY
        ' does not put these rows in state order, and only statename tells the states apart.
        sSQL = sSQL & "UNION SELECT 2 as orderby, scc.taskref, 0 as stateref, tmp.statename, tmp.supporteruserref, tmp.supportername, case when scc.taskref is null then 0 else 1 end as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCSupporterUserdata.userref AS supporteruserref, ErmSCSupporterUserdata.fullname AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState " & _
        "CROSS JOIN ErmSCSupporterUserdata " & _
        "WHERE ErmSCState.id IN (SELECT stateidref " & _
        "FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref AND scc.agentuserref = tmp.supporteruserref AND scc.agentuserref > 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Unassigned per-state counts. A state with no unassigned tasks still gives one zero row
        ' once the rows from all groups collapse.
        sSQL = sSQL & "UNION SELECT 2 as orderby, scc.taskref, 0 as stateref, tmp.statename, 0 as supporteruserref, 'NOT ASSIGNED' as supportername, case when scc.taskref is null then 0 else 1 end as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id AS supporteruserref, ErmSCGroup.name AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState " & _
        "CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref AND scc.groupref = tmp.supporteruserref AND scc.agentuserref = 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Closed-task runtime per supporter; open tasks and supporters without tasks give null.
        sSQL = sSQL & "UNION SELECT 3 as orderby, scc.taskref, 0 as stateref, 'Avg. Runtime (hh:mm:ss)' AS statename, tmp.supporteruserref, tmp.supportername, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else null end as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCSupporterUserdata.userref AS supporteruserref, ErmSCSupporterUserdata.fullname AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder AS sortorder FROM ErmSCState CROSS JOIN ErmSCSupporterUserdata WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp ON scc.stateref = tmp.stateref AND scc.agentuserref = tmp.supporteruserref AND scc.agentuserref > 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION SELECT 4 as orderby, scc.taskref, 0 as stateref, 'Avg. Runtime Workinghour (hh:mm:ss)' AS statename, tmp.supporteruserref, tmp.supportername, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else null end as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCSupporterUserdata.userref AS supporteruserref, ErmSCSupporterUserdata.fullname AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder AS sortorder FROM ErmSCState CROSS JOIN ErmSCSupporterUserdata WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp ON scc.stateref = tmp.stateref AND scc.agentuserref = tmp.supporteruserref AND scc.agentuserref > 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Closed-task runtime of unassigned tasks, gathered under id 0.
        sSQL = sSQL & "UNION SELECT 3 as orderby, scc.taskref, 0 as stateref, 'Avg. Runtime (hh:mm:ss)' AS statename, 0 as supporteruserref, 'NOT ASSIGNED' as supportername, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else null end as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id AS supporteruserref, ErmSCGroup.name AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState " & _
        "CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref AND scc.groupref = tmp.supporteruserref AND scc.agentuserref = 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION SELECT 4 as orderby, scc.taskref, 0 as stateref, 'Avg. Runtime Workinghour (hh:mm:ss)' AS statename, 0 as supporteruserref, 'NOT ASSIGNED' as supportername, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else null end as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id AS supporteruserref, ErmSCGroup.name AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState " & _
        "CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref AND scc.groupref = tmp.supporteruserref AND scc.agentuserref = 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Processing seconds per supporter for every matched task.
        sSQL = sSQL & "UNION SELECT 5 as orderby, scc.taskref, 0 as stateref, 'Processing Time (hh:mm:ss)' AS statename, tmp.supporteruserref, tmp.supportername, seconds as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCSupporterUserdata.userref AS supporteruserref, ErmSCSupporterUserdata.fullname AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCSupporterUserdata WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref AND scc.agentuserref = tmp.supporteruserref AND scc.agentuserref > 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Processing seconds of unassigned tasks, listed under NOT ASSIGNED.
        sSQL = sSQL & "UNION SELECT 5 as orderby, scc.taskref, 0 as stateref, 'Processing Time (hh:mm:ss)' AS statename, 0 as supporteruserref, 'NOT ASSIGNED' as supportername, seconds as pki, 0 as sortgraph " & _
        "FROM ErmSCCube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id AS supporteruserref, ErmSCGroup.name AS supportername, ErmSCState.id AS stateref, " & _
        "ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState " & _
        "CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref AND scc.groupref = tmp.supporteruserref AND scc.agentuserref = 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If

        ' Keeps supporters who hold at least one assigned task in the period and type list.
        sSQL = sSQL & ") tmp1 " & _
        "WHERE tmp1.supporteruserref IN (SELECT ssu.userref " & _
        "FROM ErmSCCube scc " & _
        "INNER JOIN ErmSCSupporterUserdata ssu " & _
        "ON ssu.userref = scc.agentuserref " & _
        "WHERE scc.agentuserref > 0 " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' The UNION with SELECT 0 always keeps the NOT ASSIGNED rows, so they appear with pki 0
        ' even when every task in the period is assigned. Sorting by supportername places NOT
        ' ASSIGNED among the supporter names by its text.
        sSQL = sSQL & "group by ssu.userref " & _
        "UNION " & _
        "SELECT 0 as supporteruserref) " & _
        "ORDER BY tmp1.supportername, tmp1.orderby, tmp1.stateref"

        Return sSQL

    End Function

    ''' <summary>
    ''' Group variant of the five-block data set. Here unassigned tasks are counted under their
    ''' group, because only groupref is matched.
    ''' </summary>
    Public Shared Function getDataSetSupportergroupSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim myLog As NMRCBase.LogFile = New NMRCBase.LogFile()

        Dim sSQL As String

        Dim STARTTIME = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        STARTTIME = Year(CType(STARTTIME, Date)) & "-" & Month(CType(STARTTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(STARTTIME, Date)) & " " & Hour(CType(STARTTIME, Date)) & ":" & Minute(CType(STARTTIME, Date))
        Dim ENDTIME = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        ENDTIME = Year(CType(ENDTIME, Date)) & "-" & Month(CType(ENDTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(ENDTIME, Date)) & " " & Hour(CType(ENDTIME, Date)) & ":" & Minute(CType(ENDTIME, Date))
        Dim tasktyperefs = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        tasktyperefs = System.Text.RegularExpressions.Regex.Replace("" & tasktyperefs, "[^0-9,]", "")

        ' Block 1 per supporter group, with one row per task and one zero row per unused group.
        sSQL = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.groupref, tmp1.groupname, tmp1.pki from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, tmp.groupref, tmp.groupname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id as groupref, ErmSCGroup.name AS groupname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Tasks join the cross product on their groupref and state.
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.groupref = tmp.groupref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, tmp.groupref, tmp.groupname, case when scc.taskref is null then 0 else 1 end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id as groupref, ErmSCGroup.name AS groupname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.groupref = tmp.groupref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Closed-task runtime per group, null for open tasks and for groups without tasks.
        sSQL = sSQL & "UNION select 3 as orderby, scc.taskref, 0, 'Avg. Runtime (hh:mm:ss)' as statename, tmp.groupref, tmp.groupname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id as groupref, ErmSCGroup.name AS groupname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.groupref = tmp.groupref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION select 4 as orderby, scc.taskref, 0, 'Avg. Runtime Workinghour (hh:mm:ss)' as statename, tmp.groupref, tmp.groupname, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else null end as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id as groupref, ErmSCGroup.name AS groupname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.groupref = tmp.groupref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & "UNION select 5 as orderby, scc.taskref, 0, 'Processing Time (hh:mm:ss)' as statename, tmp.groupref, tmp.groupname, seconds as pki from ermsccube scc " & _
        "RIGHT OUTER JOIN (SELECT ErmSCGroup.id as groupref, ErmSCGroup.name AS groupname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCGroup WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "WHERE tasktyperef IN (" & tasktyperefs & ") "
        End If
        sSQL = sSQL & ")) tmp " & _
        "ON scc.stateref = tmp.stateref " & _
        "AND scc.groupref = tmp.groupref " & _
        "AND scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Keeps only groups that own cube rows in the period and type list.
        sSQL = sSQL & ") tmp1 " & _
        "where tmp1.groupref in (Select groupref from ermsccube scc " & _
        "INNER JOIN ErmSCGroup on ErmSCGroup.id = scc.groupref " & _
        "WHERE scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' Final sort is by group name, then block, then state id.
        sSQL = sSQL & "group by groupref) " & _
        "order by tmp1.groupname, tmp1.orderby, tmp1.stateref"

        Return sSQL

    End Function

    ''' <summary>
    ''' Returns a task-level listing for the period, one row per distinct combination of the
    ''' selected columns. LEFT OUTER JOINs keep tasks whose references match nothing, and their
    ''' names come back null. The company becomes id 0 and NOT ASSIGNED in that case, and the
    ''' category id becomes 0. For tasks not in a closed state the runtime columns are 0 rather than
    ''' null, which differs from the pki values of the data-set builders.
    ''' </summary>
    Public Shared Function getDetailedSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim myLog As NMRCBase.LogFile = New NMRCBase.LogFile()

        Dim sSQL As String

        Dim STARTTIME = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        STARTTIME = Year(CType(STARTTIME, Date)) & "-" & Month(CType(STARTTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(STARTTIME, Date)) & " " & Hour(CType(STARTTIME, Date)) & ":" & Minute(CType(STARTTIME, Date))
        Dim ENDTIME = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        ENDTIME = Year(CType(ENDTIME, Date)) & "-" & Month(CType(ENDTIME, Date)) & "-" & Microsoft.VisualBasic.DateAndTime.Day(CType(ENDTIME, Date)) & " " & Hour(CType(ENDTIME, Date)) & ":" & Minute(CType(ENDTIME, Date))
        Dim tasktyperefs = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        tasktyperefs = System.Text.RegularExpressions.Regex.Replace("" & tasktyperefs, "[^0-9,]", "")

        ' The agent column shows '-' whenever agentuserref is 0, whatever ErmSCUserdata holds for
        ' that id.
        sSQL = "SELECT scc.taskref, scc.starttime, scc.reference, scc.priorityref, " & _
        "scproj.name AS projectname, case when scc.agentuserref = 0 then '-' else scuser.fullname end as agentuser, scgroup.name AS groupname, " & _
        "scprio.name AS priorityname, scstate.defaultname AS statename, scuserdata.fullname AS customername, " & _
        "ISNULL(sccomp.id, 0) AS Companyid, ISNULL(sccomp.name, 'NOT ASSIGNED') AS companyname, scc.subject AS " & _
        "taskname, scc.seconds as totaltime, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else 0 end AS Runtime, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else 0 end AS RuntimeWorkinghour, sccat.name as categoryname, isnull(scc.categoryref, 0) AS categoryref "
        ' ErmSCUserdata is joined twice, by userref for the agent and by id for the customer, so
        ' the two aliases must stay distinct.
        sSQL = sSQL & "FROM ErmSCCube scc " & _
        "LEFT OUTER JOIN ErmSCProject scproj ON scc.projectref = scproj.id " & _
        "LEFT OUTER JOIN ErmSCUserdata scuser ON scuser.userref = scc.agentuserref " & _
        "LEFT OUTER JOIN ErmSCPriority scprio ON scprio.id = scc.priorityref " & _
        "LEFT OUTER JOIN ErmSCState scstate ON scstate.id = scc.stateref " & _
        "LEFT OUTER JOIN ErmSCGroup scgroup ON scgroup.id = scc.groupref " & _
        "LEFT OUTER JOIN ErmSCCategory sccat ON scc.categoryref = sccat.id " & _
        "LEFT OUTER JOIN ErmSCUserdata scuserdata ON scuserdata.id = scc.userdataref " & _
        "LEFT OUTER JOIN ErmSCCompany sccomp ON sccomp.id = scc.companyref " & _
        "WHERE scc.starttime >= '" & STARTTIME & "' " & _
        "AND scc.starttime < '" & ENDTIME & "' "
        ' The same type filter as in the data sets, applied directly to the cube rows.
        If tasktyperefs <> "0" Then
            sSQL = sSQL & "AND scc.tasktyperef IN (" & tasktyperefs & ") "
        End If
        ' The GROUP BY repeats every selected expression, so it only removes exact duplicate rows.
        ' A column added to the SELECT has to be added here too, or the server rejects the query.
        ' Because scc.categoryref is grouped, isnull(scc.categoryref, 0) is allowed in the select.
        sSQL = sSQL & "GROUP BY scc.taskref, " & _
        "case when scc.agentuserref = 0 then '-' else scuser.fullname end, scc.starttime, scc.reference, scc.priorityref, scproj.name, " & _
        "scgroup.name, scprio.name, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtime else 0 end, case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeworkinghour else 0 end, scstate.defaultname, scuserdata.fullname, " & _
        "ISNULL(sccomp.id, 0), ISNULL(sccomp.name, 'NOT ASSIGNED'), scc.subject, scc.seconds, sccat.name, scc.categoryref"

        ' There is no ORDER BY, so the server chooses the row order and any sorting falls to the
        ' caller.
        Return sSQL

    End Function


End Class
