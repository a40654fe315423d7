' Builds the SQL text for company-level service request reports from the saved parameters of one
' report run, and returns it without running it. Each public builder loads the run's start time,
' end time, task type list and company list through ReportRunPar.load. It normalises the two times
' to minute precision and passes both id lists through SafeIdList. It then joins up to eight row
' blocks, tagged by an orderby column: task counts, counts per state, a closed-time measure and
' processing seconds. Every block reads the same time window and filters. The set of closed states
' is read once per process into a shared field and pasted into every closed-time block.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Text
Imports NMSecProvider

''' <summary>
''' Holds only Shared members, so it is used without creating an instance. The Shared fields below
''' are set by the type initializer before any of its methods first runs.
''' </summary>
Public Class SCServiceRequestsByCompany
    Private Const LOG_CAT As String = "NMRCReport"
    ''' <summary>
    ''' Created once per application domain and used only to read the server name for the next
    ''' field.
    ''' </summary>
    Private Shared objReg As Object = New NMRCBase.Registry
    ''' <summary>
    ''' Read through the Registry object under the key "nmdbsrvname". Inside each builder the
    ''' parameter of the same name hides this field, so this value matters here only for computing
    ''' the closed states.
    ''' </summary>
    Private Shared nmdbsrvname As Object = objReg.read("nmdbsrvname", "", objReg.PATH_TGRC)
    ''' <summary>
    ''' Computed once from the registry's server name, not from any method argument, so a builder
    ''' called with another nmdbsrvname still gets these closed states. The text is placed between
    ''' IN ( and ), so it must read as a comma-separated value list. If this call throws, the type
    ''' initializer fails and every later use of the class fails too.
    ''' </summary>
    Private Shared thisClosedStates As String = SCUtils.getClosedRelevantStates(nmdbsrvname)

    ' Keeps only the characters of a list of numeric ids
    Private Shared Function SafeIdList(ByVal value As Object) As Object
        ' Nothing and DBNull are handed back unchanged, so callers may still receive a non-string
        ' value. Any other object is filtered through its ToString text.
        If value Is Nothing OrElse IsDBNull(value) Then
            Return value
        End If
        Dim result As New StringBuilder
        For Each ch As Char In value.ToString()
            ' Keeps digits, commas, hyphens and spaces and drops every other character. For
            ' example "3, 7;x" becomes "3, 7" and "12)--x" becomes "12--". Input made only of
            ' dropped characters gives the empty string.
            If Char.IsDigit(ch) OrElse ch = ","c OrElse ch = "-"c OrElse ch = " "c Then
                result.Append(ch)
            End If
        Next
        ' The result is a String, so the later comparisons against "0" in the builders are string
        ' comparisons.
        Return result.ToString()
    End Function

    ' Summary of all tasks
    Shared Function getDataSetCategorySQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        ' Produces a four-block report per company and category. Block 1 counts logged tasks,
        ' block 2 counts tasks per state, block 3 carries closed-state run times, and block 4
        ' carries processing seconds. Each block right-joins the cube to every state and category
        ' pairing, so pairings with no tasks still yield a row. The outer query then keeps only
        ' categories and companies that had activity in the window.
        Dim objLog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim companyrefs, starttime, endtime, tasktyperef As Object

        ' The raw parameter goes through CDate five times, so it must convert to a Date; an
        ' unconvertible value throws InvalidCastException here.
        starttime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        ' Builds the literal from the date parts with no zero padding, and drops the seconds. For
        ' example, year Y, month 3, day 5 at 09:07:45 becomes "Y-3-5 9:7".
        starttime = Year(CDate(starttime)) & "-" & _
                    Month(CDate(starttime)) & "-" & _
                    Day(CDate(starttime)) & " " & _
                    Hour(CDate(starttime)) & ":" & _
                    Minute(CDate(starttime))

        ' Formatted like starttime. Because the end test below is a strict less-than, a task that
        ' starts at the truncated end minute itself is excluded. For example, an end of 10:30:59
        ' becomes 10:30, so a task at 10:30:10 is outside the window.
        endtime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        endtime = Year(CDate(endtime)) & "-" & _
                    Month(CDate(endtime)) & "-" & _
                    Day(CDate(endtime)) & " " & _
                    Hour(CDate(endtime)) & ":" & _
                    Minute(CDate(endtime))

        ' A value of exactly "0" means no filter. Any other text, for example "4,9", is pasted
        ' into IN (4,9) lists throughout the query. " 0" and "0,0" are not "0", so they do filter.
        tasktyperef = SafeIdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))
        companyrefs = SafeIdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))


        ' sqlstr starts as Nothing, and & treats that as an empty string, so this first append
        ' yields the opening text. The derived table tmp pairs every state with every category,
        ' and the right join keeps each pairing. A task row sets pki to 1; a pairing with no task
        ' comes back with null cube columns and pki 0.
        sqlstr = sqlstr & "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.categoryref, tmp1.categoryname, tmp1.pki, tmp1.companyref, tmp1.companyname from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, tmp.categoryref, tmp.categoryname, case when scc.taskref is null then 0 else 1 end as pki, ErmSCCompany.id as companyref, ErmSCCompany.name as companyname from ermsccube scc RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, ErmSCState.sortorder FROM ErmSCState CROSS JOIN ErmSCCategory) tmp ON "
        ' The time and id conditions sit in the ON clause rather than a WHERE. That way they
        ' decide which cube rows match while the right join still keeps unmatched pairings. Moved
        ' to a WHERE, the null cube columns of those pairings would fail the tests and the zero
        ' rows would vanish.
        sqlstr = sqlstr & "scc.stateref = tmp.stateref AND scc.categoryref = tmp.categoryref AND "
        sqlstr = sqlstr & "scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        ' With tasktyperef "0" this clause is left out and task types are not restricted; with
        ' "4,9" it appends "AND scc.tasktyperef IN (4,9) ". The same two tests recur after every
        ' time window in all builders, and each copy must be changed together.
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' The company comes from the cube row through a left join. For a pairing with no task,
        ' companyref and companyname are therefore null.
        sqlstr = sqlstr & "LEFT OUTER JOIN ErmSCCompany ON ErmSCCompany.id = scc.companyref "
        ' UNION ALL keeps every row, so repeated rows from different blocks all stay. Without it,
        ' identical task rows would be merged and the counts would shrink.
        sqlstr = sqlstr & "UNION ALL "
        ' Same join as block 1, but the row carries the real state id and default name instead of
        ' 0 and 'Total Logged'. Totals per state can therefore be read from pki grouped by
        ' stateref.
        sqlstr = sqlstr & "select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, " & _
                    "tmp.categoryref, tmp.categoryname, case when scc.taskref is null then 0 else 1 end as pki, " & _
                    "ErmSCCompany.id as companyref, ErmSCCompany.name as companyname "
        sqlstr = sqlstr & "from ermsccube scc RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, " & _
                "ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, " & _
                "ErmSCState.defaultname AS statename, ErmSCState.sortorder " & _
                "FROM ErmSCState CROSS JOIN ErmSCCategory) tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.categoryref = tmp.categoryref "
        sqlstr = sqlstr & "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "LEFT OUTER JOIN ErmSCCompany ON ErmSCCompany.id = scc.companyref "
        sqlstr = sqlstr & "UNION ALL "
        ' pki is the cube's runtimeclosedrelevant only when the task's state is in the shared
        ' closed list, and null otherwise. Unmatched pairings have a null stateref, which fails
        ' the IN test, so they also give null. SQL aggregates skip nulls, so an average of pki
        ' covers closed-state tasks only.
        sqlstr = sqlstr & "select 3 as orderby, scc.taskref, 0, " & _
                "'Avg. Close Time (hh:mm:ss)' as statename, " & _
                "tmp.categoryref, tmp.categoryname, " & _
                "case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeclosedrelevant else null end as pki, " & _
                "ErmSCCompany.id as companyref, ErmSCCompany.name as companyname "
        sqlstr = sqlstr & "from ermsccube scc RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, " & _
                "ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, " & _
                "ErmSCState.defaultname AS statename, ErmSCState.sortorder " & _
                "FROM ErmSCState CROSS JOIN ErmSCCategory) tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.categoryref = tmp.categoryref "
        sqlstr = sqlstr & "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' This fourth block is attached with UNION, not UNION ALL. Rows that are identical across
        ' the whole combined result are merged into one before the outer filter.
        sqlstr = sqlstr & "LEFT OUTER JOIN ErmSCCompany ON ErmSCCompany.id = scc.companyref union "
        ' pki is the unqualified seconds column, so it comes from whichever joined source carries
        ' that name; tmp exposes only category, state and sortorder columns. Unmatched pairings
        ' give null.
        sqlstr = sqlstr & "select 4 as orderby, scc.taskref, 0, " & _
                "'Processing Time (hh:mm:ss)' as statename, " & _
                "tmp.categoryref, tmp.categoryname, " & _
                "seconds as pki, " & _
                "ErmSCCompany.id as companyref, ErmSCCompany.name as companyname "
        sqlstr = sqlstr & "from ermsccube scc RIGHT OUTER JOIN (SELECT ErmSCCategory.id as categoryref, " & _
                "ErmSCCategory.name AS categoryname, ErmSCState.id AS stateref, " & _
                "ErmSCState.defaultname AS statename, ErmSCState.sortorder " & _
                "FROM ErmSCState CROSS JOIN ErmSCCategory) tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.categoryref = tmp.categoryref "
        sqlstr = sqlstr & "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "LEFT OUTER JOIN ErmSCCompany ON ErmSCCompany.id = scc.companyref "
        ' Keeps only categories that have at least one cube row in the window under the same
        ' filters. The inner join to ErmSCCategory also drops cube rows whose category has no
        ' catalogue entry. Pairings for categories with no activity are removed here.
        sqlstr = sqlstr & ") tmp1 " & _
                "where tmp1.categoryref in (Select categoryref from ermsccube scc " & _
                "INNER JOIN ErmSCCategory on ErmSCCategory.id = scc.categoryref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' Keeps only companies active in the window under the same filters. Rows whose companyref
        ' is null, which are the unmatched pairings from the left join above, fail this IN test
        ' and are left out of the result.
        sqlstr = sqlstr & "group by categoryref) " & _
                "and tmp1.companyref in (Select companyref from ermsccube scc " & _
                "INNER JOIN ErmSCCompany on ErmSCCompany.id = scc.companyref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' Sorts by company name, then category name, then block number, then state id. Within one
        ' company and category, the total, per-state, close-time and processing blocks come out in
        ' that order.
        sqlstr = sqlstr & "group by companyref) " & _
                "order by tmp1.companyname, tmp1.categoryname, tmp1.orderby, tmp1.stateref"

        ' Only text is returned; no connection is opened and nothing is run here.
        Return sqlstr
    End Function

    ' Summary of all tasks DOUBLE CROSS
    Shared Function getDataSetCategorySQLDoubleCross(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        ' Produces the same four blocks as getDataSetCategorySQL, but the placeholder grid is
        ' built from the company and category pairs that actually occur in the window. Those pairs
        ' are crossed with the states. Each unmatched grid cell therefore keeps its company, where
        ' the single-cross version loses it. With a task type filter, the grid uses only the
        ' states linked to those task types.
        Dim objLog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim companyrefs, starttime, endtime, tasktyperef As Object

        ' Parameters are loaded and normalised exactly as in getDataSetCategorySQL. The same CDate
        ' failure rules and the whole-minute window apply.
        starttime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        starttime = Year(CDate(starttime)) & "-" & _
                    Month(CDate(starttime)) & "-" & _
                    Day(CDate(starttime)) & " " & _
                    Hour(CDate(starttime)) & ":" & _
                    Minute(CDate(starttime))

        endtime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        endtime = Year(CDate(endtime)) & "-" & _
                    Month(CDate(endtime)) & "-" & _
                    Day(CDate(endtime)) & " " & _
                    Hour(CDate(endtime)) & ":" & _
                    Minute(CDate(endtime))

        tasktyperef = SafeIdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))
        companyrefs = SafeIdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))


        ' Company columns now come from tmp instead of a separate company join. A grid cell
        ' without tasks therefore still reports its company and category with pki 0, which lets it
        ' pass the outer company filter.
        sqlstr = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.categoryref, tmp1.categoryname, tmp1.pki, tmp1.companyref, tmp1.companyname " & _
                "from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, " & _
                "tmp.categoryref, tmp.categoryname, case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.categoryref, ErmSCCross.categoryname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' ErmSCCross is built from the cube itself under the same window and filters, so only
        ' pairs with at least one task appear. For example, company 1 with tasks in categories 2
        ' and 5 yields the pairs (1,2) and (1,5), never (1,3).
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "cat.id as categoryref, cat.name as categoryname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCCategory cat ON ErmSCCube.categoryref = cat.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        ' Grouping on both ids and both names makes each pair appear once, so crossing with states
        ' does not multiply rows. A company or category present under two names would show up as
        ' two pairs.
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, cat.id, cat.name) AS ErmSCCross "
        ' With a task type filter, only states listed for those task types in ErmSCTasktypeState
        ' take part in the grid. For example, if task type 4 uses states 1, 2 and 6, each pair
        ' gets three cells instead of one per state. Without the filter, every state row is used.
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        ' The match now also requires the same company, so a task lands only in the cell of its
        ' own company, category and state. The window and filters stay in ON so that empty cells
        ' survive the right join.
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.categoryref = tmp.categoryref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' Per-state block. Built on the same grid and matching rules as block 1, it differs only
        ' in carrying the cell's state id and name.
        sqlstr = sqlstr & "UNION ALL " & _
                "select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, " & _
                "tmp.categoryref, tmp.categoryname, case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.categoryref, ErmSCCross.categoryname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "cat.id as categoryref, cat.name as categoryname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCCategory cat ON ErmSCCube.categoryref = cat.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, cat.id, cat.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.categoryref = tmp.categoryref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        ' pki is the closed-state run time, or null for open states and empty cells. As before,
        ' the closed list is the shared one read at type initialisation.
        sqlstr = sqlstr & "UNION ALL " & _
                "select 3 as orderby, scc.taskref, 0, " & _
                "'Avg. Close Time (hh:mm:ss)' as statename, " & _
                "tmp.categoryref, tmp.categoryname, " & _
                "case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeclosedrelevant else null end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.categoryref, ErmSCCross.categoryname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "cat.id as categoryref, cat.name as categoryname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCCategory cat ON ErmSCCube.categoryref = cat.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, cat.id, cat.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.categoryref = tmp.categoryref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        ' In this version every column of tmp has a name other than seconds, so pki resolves to
        ' the cube's seconds column. Empty cells give null.
        sqlstr = sqlstr & "UNION ALL " & _
                "select 4 as orderby, scc.taskref, 0, " & _
                "'Processing Time (hh:mm:ss)' as statename, " & _
                "tmp.categoryref, tmp.categoryname, " & _
                "seconds as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.categoryref, ErmSCCross.categoryname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "cat.id as categoryref, cat.name as categoryname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCCategory cat ON ErmSCCube.categoryref = cat.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, cat.id, cat.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.categoryref = tmp.categoryref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        ' This outer filter has the same form as in getDataSetCategorySQL. Here it removes little,
        ' because the grid was already built from active pairs under the same window and filters.
        sqlstr = sqlstr & ") tmp1 " & _
                "where tmp1.categoryref in (Select categoryref from ermsccube scc " & _
                "INNER JOIN ErmSCCategory on ErmSCCategory.id = scc.categoryref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "group by categoryref) " & _
                "and tmp1.companyref in (Select companyref from ermsccube scc " & _
                "INNER JOIN ErmSCCompany on ErmSCCompany.id = scc.companyref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' The same four-key ordering as the single-cross query. Rows for one company and category
        ' are grouped by block, then by state id.
        sqlstr = sqlstr & "group by companyref) " & _
                "order by tmp1.companyname, tmp1.categoryname, tmp1.orderby, tmp1.stateref"

        Return sqlstr
    End Function

    ' Summary of all tasks fort the Dataset Project - DOUBLE CROSS
    Shared Function getDataSetProjectSQLDoubleCross(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        ' The double-cross report keyed by project instead of category. Company and project pairs
        ' with activity in the window are crossed with the states, and the cube is matched on
        ' project, company and state. The same four blocks are built, and only projects and
        ' companies active in the window are kept.
        Dim objLog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim companyrefs, starttime, endtime, tasktyperef As Object

        starttime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        starttime = Year(CDate(starttime)) & "-" & _
                    Month(CDate(starttime)) & "-" & _
                    Day(CDate(starttime)) & " " & _
                    Hour(CDate(starttime)) & ":" & _
                    Minute(CDate(starttime))

        endtime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        endtime = Year(CDate(endtime)) & "-" & _
                    Month(CDate(endtime)) & "-" & _
                    Day(CDate(endtime)) & " " & _
                    Hour(CDate(endtime)) & ":" & _
                    Minute(CDate(endtime))

        tasktyperef = SafeIdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))
        companyrefs = SafeIdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))


        ' Column layout matches the category version, with projectref and projectname in place of
        ' the category pair. Consumers of this result therefore read project columns at those
        ' positions.
        sqlstr = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.projectref, tmp1.projectname, tmp1.pki, tmp1.companyref, tmp1.companyname " & _
                "from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, " & _
                "tmp.projectref, tmp.projectname, case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.projectref, ErmSCCross.projectname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' The grid is made from distinct company and project pairs that have cube rows in the
        ' window. The inner join to ErmSCProject leaves out cube rows whose project has no
        ' catalogue entry.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "pro.id as projectref, pro.name as projectname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCProject pro ON ErmSCCube.projectref = pro.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, pro.id, pro.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        ' A task is matched to its own project, company and state cell. The window and id filters
        ' stay in the ON clause so that empty cells keep a pki 0 row.
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.projectref = tmp.projectref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "UNION ALL " & _
                "select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, " & _
                "tmp.projectref, tmp.projectname, case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.projectref, ErmSCCross.projectname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "pro.id as projectref, pro.name as projectname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCProject pro ON ErmSCCube.projectref = pro.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, pro.id, pro.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.projectref = tmp.projectref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' Closed-time block for projects. It uses the shared closed-state list and the same null
        ' rules for open states and empty cells as the category builders.
        sqlstr = sqlstr & "UNION ALL " & _
                "select 3 as orderby, scc.taskref, 0, " & _
                "'Avg. Close Time (hh:mm:ss)' as statename, " & _
                "tmp.projectref, tmp.projectname, " & _
                "case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeclosedrelevant else null end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.projectref, ErmSCCross.projectname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "pro.id as projectref, pro.name as projectname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCProject pro ON ErmSCCube.projectref = pro.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, pro.id, pro.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.projectref = tmp.projectref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        ' Processing block. Since tmp has no seconds column, pki is taken from the cube's seconds
        ' column.
        sqlstr = sqlstr & "UNION ALL " & _
                "select 4 as orderby, scc.taskref, 0, " & _
                "'Processing Time (hh:mm:ss)' as statename, " & _
                "tmp.projectref, tmp.projectname, " & _
                "seconds as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.projectref, ErmSCCross.projectname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "pro.id as projectref, pro.name as projectname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCProject pro ON ErmSCCube.projectref = pro.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, pro.id, pro.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.projectref = tmp.projectref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If


        ' Keeps only projects with cube rows in the window. The task type and company filters
        ' apply to this subquery when they are set.
        sqlstr = sqlstr & ") tmp1 " & _
                "where tmp1.projectref in (Select projectref from ermsccube scc " & _
                "INNER JOIN ErmSCProject on ErmSCProject.id = scc.projectref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' This company subquery checks only the time window, without the task type or company
        ' lists. It therefore accepts any company active in the window; the company list still
        ' limits rows through the grid and the joins above.
        sqlstr = sqlstr & "group by projectref) " & _
                "and tmp1.companyref in (Select companyref from ermsccube scc " & _
                "INNER JOIN ErmSCCompany on ErmSCCompany.id = scc.companyref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' " & _
                "group by companyref) "
        ' Sorts by company name, project name, block number and state id.
        sqlstr = sqlstr & "order by tmp1.companyname, tmp1.projectname, tmp1.orderby, tmp1.stateref"

        Return sqlstr
    End Function

    ' Summary of all tasks for the Dataset Supporter - DOUBLE CROSS
    Shared Function getDataSetSupporterSQLDoubleCross(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        ' Builds eight blocks per company: four measures, each produced once for tasks with an
        ' assigned agent and once for unassigned tasks. Assigned rows name the supporter from
        ' ErmSCSupporterUserdata. Unassigned rows (agentuserref 0) are gathered per group but all
        ' appear under supporter 0, labelled 'NOT ASSIGNED'. A sortgraph column separates the two
        ' task-count blocks.
        Dim objLog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim companyrefs, starttime, endtime, tasktyperef As Object

        starttime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        starttime = Year(CDate(starttime)) & "-" & _
                    Month(CDate(starttime)) & "-" & _
                    Day(CDate(starttime)) & " " & _
                    Hour(CDate(starttime)) & ":" & _
                    Minute(CDate(starttime))

        endtime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        endtime = Year(CDate(endtime)) & "-" & _
                    Month(CDate(endtime)) & "-" & _
                    Day(CDate(endtime)) & " " & _
                    Hour(CDate(endtime)) & ":" & _
                    Minute(CDate(endtime))

        tasktyperef = SafeIdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))
        companyrefs = SafeIdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))


        ' sortgraph is 1 in the assigned 'Total Logged' block, 2 in the unassigned one, and 0 in
        ' every other block. Summary rows can therefore be picked from the others by that column
        ' alone.
        sqlstr = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.supporteruserref, tmp1.supportername, tmp1.pki, " & _
                    "tmp1.companyref, tmp1.companyname, tmp1.sortgraph " & _
                "from ( " & _
                "SELECT 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' AS statename, " & _
                "tmp.supporteruserref, tmp.supportername, " & _
                "case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname, 1 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.supporteruserref, ErmSCCross.fullname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' Only cube rows with agentuserref above 0 and a matching supporter record form the grid.
        ' For example, a company whose tasks in the window went to agents 11 and 14 gets two
        ' supporter pairs, each crossed with the states.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "sup.userref as supporteruserref, sup.fullname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCSupporterUserdata sup ON ErmSCCube.agentuserref = sup.userref " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, sup.userref, sup.fullname) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        ' Matches a task to the cell of its own agent, company and state. Repeating agentuserref >
        ' 0 here keeps unassigned tasks from joining any supporter cell.
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.agentuserref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' " & _
                "AND scc.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        'NOT ASSIGNED (for the Summary Stats) - SORTGRAPH=2
        sqlstr = sqlstr & "UNION ALL " & _
                "SELECT 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' AS statename, " & _
                "0 as supporteruserref, 'NOT ASSIGNED' as supportername, " & _
                "case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname, 2 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref AS supporteruserref, ErmSCCross.groupname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' The unassigned grid pairs companies with the groups of their tasks whose agentuserref is
        ' 0. The outer select above turns each group id into supporter 0 named 'NOT ASSIGNED'. A
        ' company with unassigned tasks in two groups thus gets two sets of rows under the same
        ' label.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref = 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        ' Unassigned tasks are matched by their group, which stands in the supporteruserref column
        ' of the inner grid. The agentuserref = 0 test is appended after the id filters below;
        ' inside this AND chain its position does not change the result.
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "AND scc.agentuserref = 0 "

        ' Per-state block for assigned supporters. Unlike the other builders, stateref is the
        ' constant 0 here and only statename comes from the grid. Rows of this block are therefore
        ' told apart by state name, and the final sort cannot order them by state id.
        sqlstr = sqlstr & "UNION ALL " & _
                "SELECT 2 as orderby, scc.taskref, 0 as stateref, tmp.statename, " & _
                "tmp.supporteruserref, tmp.supportername, " & _
                "case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname, 0 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.supporteruserref, ErmSCCross.fullname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' The same assigned-supporter grid as the first block, rebuilt under identical conditions,
        ' so both blocks cover the same supporter and company pairs.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "sup.userref as supporteruserref, sup.fullname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCSupporterUserdata sup ON ErmSCCube.agentuserref = sup.userref " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, sup.userref, sup.fullname) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.agentuserref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' " & _
                "AND scc.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        'NOT ASSIGNED (for the Summary - State)
        sqlstr = sqlstr & "UNION ALL " & _
                "SELECT 2 as orderby, scc.taskref, 0 as stateref, tmp.statename, " & _
                "0 as supporteruserref, 'NOT ASSIGNED' as supportername, " & _
                "case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname, 0 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref AS supporteruserref, ErmSCCross.groupname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' The unassigned grid is rebuilt for the per-state block. Its rows also carry stateref 0
        ' with the cell's state name under supporter 0.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref = 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "AND scc.agentuserref = 0 "


        ' Labelled 'Avg. Response Time', but pki uses the same closed-state runtimeclosedrelevant
        ' expression as the close-time blocks elsewhere. The vbTab placed in the text is only
        ' whitespace to SQL.
        sqlstr = sqlstr & "UNION ALL " & _
                "SELECT 3 as orderby," & vbTab & "scc.taskref, 0 as stateref, 'Avg. Response Time' AS statename, " & _
                "tmp.supporteruserref, tmp.supportername, " & _
                "case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeclosedrelevant else null end as pki, " & _
                "tmp.companyref, tmp.companyname, 0 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.supporteruserref, ErmSCCross.fullname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "sup.userref as supporteruserref, sup.fullname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCSupporterUserdata sup ON ErmSCCube.agentuserref = sup.userref " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, sup.userref, sup.fullname) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.agentuserref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' " & _
                "AND scc.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        'NOT ASSIGNED (for the Summary Stats)
        sqlstr = sqlstr & "UNION ALL " & _
                "SELECT 3 as orderby, scc.taskref, 0 as stateref, 'Avg. Response Time' AS statename, " & _
                "0 as supporteruserref, 'NOT ASSIGNED' as supportername, " & _
                "case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeclosedrelevant else null end as pki, " & _
                "tmp.companyref, tmp.companyname, 0 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref AS supporteruserref, ErmSCCross.groupname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' The unassigned counterpart of the response-time block. Group cells under supporter 0
        ' with the same closed-state pki rule.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref = 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "AND scc.agentuserref = 0 "


        ' Processing block for assigned supporters. tmp has no seconds column, so pki comes from
        ' the cube; empty cells give null.
        sqlstr = sqlstr & "UNION ALL " & _
                "SELECT 4 as orderby, scc.taskref, 0 as stateref, 'Processing Time (hh:mm:ss)' AS statename, " & _
                "tmp.supporteruserref, tmp.supportername, " & _
                "seconds as pki, " & _
                "tmp.companyref, tmp.companyname, 0 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.supporteruserref, ErmSCCross.fullname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "sup.userref as supporteruserref, sup.fullname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCSupporterUserdata sup ON ErmSCCube.agentuserref = sup.userref " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, sup.userref, sup.fullname) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.agentuserref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' " & _
                "AND scc.agentuserref > 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If


        'NOT ASSIGNED (for the Summary Stats)
        sqlstr = sqlstr & "UNION ALL " & _
                "SELECT 4 as orderby, scc.taskref, 0 as stateref, 'Processing Time (hh:mm:ss)' AS statename, " & _
                "0 as supporteruserref, 'NOT ASSIGNED' as supportername, " & _
                "seconds as pki, " & _
                "tmp.companyref, tmp.companyname, 0 as sortgraph " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref AS supporteruserref, ErmSCCross.groupname AS supportername, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' The unassigned grid for the processing block, with pki taken from the cube's seconds
        ' column.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' " & _
                "AND ErmSCCube.agentuserref = 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.supporteruserref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        ' Here agentuserref = 0 is written before the id filters, unlike the earlier unassigned
        ' blocks. Inside one AND chain the order does not matter.
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' " & _
                "AND scc.agentuserref = 0 "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        ' There is no outer activity filter in this builder, because every grid is already made
        ' from active pairs. Sorting by supportername places each company's 'NOT ASSIGNED' rows by
        ' that text among the supporter names.
        sqlstr = sqlstr & ") tmp1 " & _
                "ORDER BY tmp1.companyname, tmp1.supportername, tmp1.orderby, tmp1.stateref"

        Return sqlstr
    End Function

    ''' <summary>
    ''' The double-cross report keyed by group. Company and group pairs with tasks in the window are
    ''' crossed with the states, matched against the cube on group, company and state, and emitted
    ''' as the four blocks. The result keeps only groups and companies active in the window under
    ''' the same filters.
    ''' </summary>
    Shared Function getDataSetGroupSQLDoubleCross(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim objLog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim companyrefs, starttime, endtime, tasktyperef As Object

        ' Parameter loading is the same as in the other builders. Both times must convert with
        ' CDate, and they are cut to whole minutes.
        starttime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        starttime = Year(CDate(starttime)) & "-" & _
                    Month(CDate(starttime)) & "-" & _
                    Day(CDate(starttime)) & " " & _
                    Hour(CDate(starttime)) & ":" & _
                    Minute(CDate(starttime))

        endtime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        endtime = Year(CDate(endtime)) & "-" & _
                    Month(CDate(endtime)) & "-" & _
                    Day(CDate(endtime)) & " " & _
                    Hour(CDate(endtime)) & ":" & _
                    Minute(CDate(endtime))

        tasktyperef = SafeIdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))
        companyrefs = SafeIdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))


        ' Column layout follows the category version, with groupref and groupname in the category
        ' positions. Empty grid cells yield pki 0 rows that keep their company and group.
        sqlstr = "select tmp1.orderby, tmp1.taskref, tmp1.stateref, tmp1.statename, tmp1.groupref, tmp1.groupname, tmp1.pki, tmp1.companyref, tmp1.companyname " & _
                "from (select 1 as orderby, scc.taskref, 0 as stateref, 'Total Logged' as statename, " & _
                "tmp.groupref, tmp.groupname, case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref, ErmSCCross.groupname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        ' Groups enter the grid only through cube rows in the window that join to ErmSCGroup. For
        ' example, a company whose tasks used groups 2 and 8 gets two pairs, each crossed with the
        ' allowed states.
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        ' A task falls into the cell of its own group, company and state. The window and id tests
        ' stay in ON so that unmatched cells remain.
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.groupref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "UNION ALL " & _
                "select 2 as orderby, scc.taskref, tmp.stateref, tmp.statename, " & _
                "tmp.groupref, tmp.groupname, case when scc.taskref is null then 0 else 1 end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref, ErmSCCross.groupname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.groupref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' Closed-time block by group. pki is run time for closed-state tasks and null otherwise,
        ' using the shared closed list.
        sqlstr = sqlstr & "UNION ALL " & _
                "select 3 as orderby, scc.taskref, 0, " & _
                "'Avg. Close Time (hh:mm:ss)' as statename, " & _
                "tmp.groupref, tmp.groupname, " & _
                "case when scc.stateref IN (" & thisClosedStates & ") then scc.runtimeclosedrelevant else null end as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref, ErmSCCross.groupname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.groupref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        ' Processing block by group. pki is the cube's seconds column, since tmp exposes no column
        ' of that name.
        sqlstr = sqlstr & "UNION ALL " & _
                "select 4 as orderby, scc.taskref, 0, " & _
                "'Processing Time (hh:mm:ss)' as statename, " & _
                "tmp.groupref, tmp.groupname, " & _
                "seconds as pki, " & _
                "tmp.companyref, tmp.companyname " & _
                "FROM ErmSCCube scc RIGHT OUTER JOIN (" & _
                "SELECT ErmSCCross.companyref, ErmSCCross.companyname, " & _
                "ErmSCCross.groupref, ErmSCCross.groupname, " & _
                "ErmSCState.id AS stateref, ErmSCState.defaultname AS statename, " & _
                "ErmSCState.sortorder FROM ErmSCState "
        sqlstr = sqlstr & "CROSS JOIN (" & _
                "SELECT comp.id as companyref, comp.name as companyname, " & _
                "gr.id as groupref, gr.name as groupname from ErmSCCube " & _
                "INNER JOIN ErmSCCompany comp ON ErmSCCube.companyref = comp.id " & _
                "INNER JOIN ErmSCGroup gr ON ErmSCCube.groupref = gr.id " & _
                "WHERE ErmSCCube.starttime >= '" & starttime & "' " & _
                "AND ErmSCCube.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND ErmSCCube.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "GROUP BY comp.id, comp.name, gr.id, gr.name) AS ErmSCCross "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "WHERE ErmSCState.id IN (SELECT stateidref FROM ErmSCTasktypeState " & _
                    "WHERE tasktyperef IN (" & tasktyperef & ")) "
        End If
        sqlstr = sqlstr & ") tmp ON scc.stateref = tmp.stateref " & _
                "AND scc.groupref = tmp.groupref " & _
                "AND scc.companyref = tmp.companyref " & _
                "AND scc.starttime >= '" & starttime & "' "
        sqlstr = sqlstr & "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If

        ' Keeps only groups with cube rows in the window under the same filters, mirroring the
        ' category and project builders.
        sqlstr = sqlstr & ") tmp1 " & _
                "where tmp1.groupref in (Select groupref from ermsccube scc " & _
                "INNER JOIN ErmSCGroup on ErmSCGroup.id = scc.groupref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        sqlstr = sqlstr & "group by groupref) " & _
                "and tmp1.companyref in (Select companyref from ermsccube scc " & _
                "INNER JOIN ErmSCCompany on ErmSCCompany.id = scc.companyref " & _
                "WHERE scc.starttime >= '" & starttime & "' " & _
                "AND scc.starttime < '" & endtime & "' "
        If tasktyperef <> "0" Then
            sqlstr = sqlstr & "AND scc.tasktyperef IN (" & tasktyperef & ") "
        End If
        If companyrefs <> "0" Then
            sqlstr = sqlstr & "AND scc.companyref IN (" & companyrefs & ") "
        End If
        ' Companies are checked with both filters here, and the rows are sorted by company name,
        ' group name, block number and state id.
        sqlstr = sqlstr & "group by companyref) " & _
                "order by tmp1.companyname, tmp1.groupname, tmp1.orderby, tmp1.stateref"

        ' Returns the assembled text; running it is left to the code that called this builder.
        Return sqlstr
    End Function

End Class
