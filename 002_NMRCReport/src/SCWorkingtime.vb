' Builds SQL SELECT statements, as text, that report working time recorded in ErmSCCubeDetail
' rows, totalled by supporter, by a chosen dimension such as category, company or project, or by
' task. Each public query builder reads the run's parameters through ReportRunPar.load keyed by
' reportrunref, then passes dates through SqlText and ID lists through IdList before splicing them
' into the statement. getTableName, getRefName and getAliasName turn the same dimension parameter
' into the joined table, the matching ErmSCCubeDetail column and a display label, so the three
' must stay in step. Each builder logs the finished statement and returns it without running it.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Xml
Imports tpDB = System.Data.SqlClient
Imports tpXML = System.Xml
Imports tpCNV = System.Convert


''' <summary>
''' All members are Shared and keep no state between calls; each builder reloads its parameters
''' through ReportRunPar.load every time it is called.
''' </summary>
Public Class SCWorkingtime
    Private Const LOG_CAT As String = "NMRCReport"

    ''' <summary>
    ''' Returns the grouped query: for each entity of the chosen dimension, one row per supporter
    ''' with a distinct task count and summed seconds, plus graph columns that fold supporters
    ''' ranked past displaytopsupporter into an 'Other' bucket. The ranking comes from
    ''' ErmSCSupporterRequestCount rows stored for this reportrunref, so those rows must exist
    ''' before the statement runs; a group with no such rows yields no output.
    ''' </summary>
    Public Shared Function getSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim Dataset_Result As New DataSet
        Dim Log As New NMRCBase.LogFile

        'Get the parameters if any has been chosen
        Dim strSQL As String
        ' Dates are only quote-doubled, not parsed, so the stored text is compared as a literal
        ' with sccd.starttime; the range is half-open (starttime >= start and < end), so a row
        ' stamped exactly at the end time is excluded.
        Dim strstartdate = SqlText(ReportRunPar.load("starttime", reportrunref, nmdbsrvname, ""))
        Dim strenddate = SqlText(ReportRunPar.load("endtime", reportrunref, nmdbsrvname, ""))
        ' The ermgroupref parameter is held in strreqstateref and later filters sccd.groupref.
        ' Each ID list is normalised by IdList, so a stored '0' stays '0' and acts as the
        ' no-filter marker below.
        Dim strreqstateref = IdList(ReportRunPar.load("ermgroupref", reportrunref, nmdbsrvname, ""))
        Dim strprojectref = IdList(ReportRunPar.load("projectref", reportrunref, nmdbsrvname, ""))
        Dim strcompanyref = IdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))
        Dim strcostcenterref = IdList(ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, ""))
        Dim strlocationref = IdList(ReportRunPar.load("locationref", reportrunref, nmdbsrvname, ""))
        Dim strcategoryref = IdList(ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, ""))
        Dim strpriorityref = IdList(ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, ""))
        Dim strdepartmentref = IdList(ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, ""))
        Dim strcustomergroupref = IdList(ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, ""))

        ' displaytopsupporter also goes through IdList, so it reaches the SQL as a bare integer;
        ' with a value of 3 the first three ranked supporters of each group keep their identity
        ' and the rest are relabelled.
        Dim displaytopsupporter = IdList(ReportRunPar.load("displaytopsupporter", reportrunref, nmdbsrvname, ""))
        Dim strtasktyperef = IdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))

        ' The three CASE expressions share one test. With displaytopsupporter 3, a supporter with
        ' counter 2 keeps its own id and name and gets orderby 1, while one with counter 5 gets
        ' graphsupporterdataref 0, graphsupportername 'Other' and orderby 2, so a graph can sum
        ' such rows into one slice while supportername still carries the real person.
        strSQL = "SELECT '" & getAliasName(reportrunref, nmdbsrvname) & "' as name, " _
               & "counter, groupbyref, groupbyname, supporterdataref, " _
               & "CASE WHEN counter <= " & displaytopsupporter & " " _
               & "THEN supporterdataref " _
               & "ELSE 0 END AS graphsupporterdataref, " _
               & "CASE WHEN counter <= " & displaytopsupporter & " " _
               & "THEN supportername " _
               & "ELSE 'Other' END AS graphsupportername, " _
               & "CASE WHEN counter <= " & displaytopsupporter & " " _
               & "THEN 1 ELSE 2 END AS orderby, " _
               & "supportername, " _
               & "supporterrequestcount, " _
               & "supporterworkingtime "
        ' tmp2 finds the distinct tasks each ranked supporter worked on in each group; the join
        ' back to ErmSCCubeDetail as sccd2 then sums seconds and counts distinct tasks over those
        ' tasks, limited again to the same supporter, group and date range. The optional filters
        ' below decide which tasks qualify; the sccd2 sum takes every detail row of a qualifying
        ' task for that supporter and group in the range.
        strSQL = strSQL _
               & "FROM ( SELECT tmp2.counter, tmp2.groupbyref, tmp2.groupbyname, tmp2.supporterdataref, tmp2.supportername, SUM(sccd2.seconds) as supporterworkingtime, COUNT(DISTINCT sccd2.taskref) as supporterrequestcount FROM (" _
               & "SELECT	t.diff as counter, " _
               & "co.id as groupbyref, " _
               & "co.name as groupbyname, " _
               & "sup.id as supporterdataref, " _
               & "sup.fullname as supportername, " _
               & "sccd.taskref "
        ' counter is id - minid, where minid is one below the smallest id among this run's
        ' ErmSCSupporterRequestCount rows of the same group. The join pairs rows by group. With
        ' ids 101, 102, 103 and minimum 101, minid is 100 and the counters are 1, 2, 3.
        strSQL = strSQL _
               & "FROM (SELECT	tt.groupbyref, " _
               & "tt.supporterref, " _
               & "id - minid as diff " _
               & "FROM (SELECT	min(id)-1 as minid, " _
               & "groupbyref " _
               & "FROM ErmSCSupporterRequestCount " _
               & "WHERE reportrunref = " & reportrunref & " " _
               & "GROUP BY groupbyref ) t, " _
               & "ErmSCSupporterRequestCount tt " _
               & "WHERE t.groupbyref = tt.groupbyref " _
               & "AND tt.reportrunref = " & reportrunref & " " _
               & ") t, " _
               & "ErmSCCubeDetail sccd "
        ' Supporters always come from ErmSCUserdata, while the group side uses the table and
        ' column chosen by getTableName and getRefName; if neither dimension parameter matches a
        ' known case both return an empty string and the statement cannot be parsed. The last
        ' condition ties each detail row to a ranked pair from the counter subquery, so only
        ' supporter and group pairs recorded for this run survive.
        strSQL = strSQL _
               & "INNER JOIN ErmSCUserdata sup ON sup.id = sccd.userdataref " _
               & "INNER JOIN " & getTableName(reportrunref, nmdbsrvname) & " co ON co.id = sccd." & getRefName(reportrunref, nmdbsrvname) & " " _
               & "WHERE sccd.starttime >= '" & strstartdate & "' " _
               & "AND sccd.starttime < '" & strenddate & "' " _
               & "AND t.groupbyref = co.id AND t.supporterref = sup.id "

        ' Each optional filter follows one pattern: '0' means nothing was chosen and the clause is
        ' skipped; otherwise the comma list from IdList becomes an IN list on the matching sccd
        ' column. For example, projectref '4,9' adds AND sccd.projectref IN (4,9).
        If Not (strreqstateref = "0") Then
            strSQL = strSQL & "AND sccd.groupref IN (" & strreqstateref & ") "
        End If
        If Not (strprojectref = "0") Then
            strSQL = strSQL & "AND sccd.projectref IN (" & strprojectref & ") "
        End If
        If Not (strcompanyref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref IN (" & strcompanyref & ") "
        End If
        If Not (strcostcenterref = "0") Then
            strSQL = strSQL & "AND sccd.usercostcenterref IN (" & strcostcenterref & ") "
        End If
        If Not (strlocationref = "0") Then
            strSQL = strSQL & "AND sccd.userlocationref IN (" & strlocationref & ") "
        End If
        If Not (strcategoryref = "0") Then
            strSQL = strSQL & "AND sccd.categoryref IN (" & strcategoryref & ") "
        End If
        If Not (strpriorityref = "0") Then
            strSQL = strSQL & "AND sccd.priorityref IN (" & strpriorityref & ") "
        End If
        If Not (strdepartmentref = "0") Then
            strSQL = strSQL & "AND sccd.userdepartmentref IN (" & strdepartmentref & ") "
        End If
        If Not (strcustomergroupref = "0") Then
            ' The customer group filter has no column of its own on the detail rows; it is
            ' translated through ermsccustomergroupcompany into the companies of the chosen groups
            ' and applied to sccd.usercompanyref, so it narrows the rows together with any company
            ' filter above.
            strSQL = strSQL & "AND sccd.usercompanyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & strcustomergroupref & ")) "
        End If
        If Not (strtasktyperef = "0") Then
            strSQL = strSQL & "AND sccd.tasktyperef IN (" & strtasktyperef & ") "
        End If

        ' Grouping tmp2 by sccd.taskref collapses a task's detail rows to one per supporter and
        ' group, which keeps the sccd2 join from multiplying seconds; without it, a task with 3
        ' matching detail rows would be joined 3 times to each sccd2 row, tripling the sum. The
        ' final ORDER BY lists groups by name, then supporters within a group by descending
        ' working time.
        strSQL = strSQL _
               & "GROUP BY t.diff, co.id, co.name, sup.id, sup.fullname, sccd.taskref) tmp2, " _
               & "ErmSCCubeDetail sccd2 " _
               & "WHERE sccd2.taskref = tmp2.taskref " _
               & "AND sccd2.starttime >= '" & strstartdate & "' " _
               & "AND sccd2.starttime < '" & strenddate & "' " _
               & "AND tmp2.supporterdataref = sccd2.userdataref " _
               & "AND tmp2.groupbyref = sccd2." & getRefName(reportrunref, nmdbsrvname) & " " _
               & "GROUP BY tmp2.counter, tmp2.groupbyref, tmp2.groupbyname, " _
               & "tmp2.supporterdataref, tmp2.supportername) tmp " _
               & "ORDER by groupbyname, groupbyref, supporterworkingtime desc, counter, supporterrequestcount desc, supportername"

        'Log the SQL statement to debug
        Log.debugLog("SQL:" & strSQL, 0, "tNMCReport", "SCWorkingtime.getSQL", 0)
        ' The statement is logged just above and returned unexecuted; the caller runs it.
        Return strSQL
    End Function

    ''' <summary>
    ''' Returns a flat table query with one row per entity of the chosen dimension: distinct task
    ''' count and summed seconds over the date range and filters, largest total first. The left
    ''' outer join keeps detail rows whose reference has no matching entity row; those rows show a
    ''' null supportername.
    ''' </summary>
    Public Shared Function getSQL_withoutGroupingTable(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim Dataset_Result As New DataSet
        Dim Log As New NMRCBase.LogFile

        'Get the parameters if any has been chosen
        Dim strSQL As String
        Dim strstartdate = SqlText(ReportRunPar.load("starttime", reportrunref, nmdbsrvname, ""))
        Dim strenddate = SqlText(ReportRunPar.load("endtime", reportrunref, nmdbsrvname, ""))
        Dim strreqstateref = IdList(ReportRunPar.load("ermgroupref", reportrunref, nmdbsrvname, ""))
        Dim strprojectref = IdList(ReportRunPar.load("projectref", reportrunref, nmdbsrvname, ""))
        Dim strcompanyref = IdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))
        Dim strcostcenterref = IdList(ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, ""))
        Dim strlocationref = IdList(ReportRunPar.load("locationref", reportrunref, nmdbsrvname, ""))
        Dim strcategoryref = IdList(ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, ""))
        Dim strpriorityref = IdList(ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, ""))
        Dim strdepartmentref = IdList(ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, ""))
        Dim strcustomergroupref = IdList(ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, ""))
        Dim displaytopsupporter = IdList(ReportRunPar.load("displaytopsupporter", reportrunref, nmdbsrvname, ""))
        Dim strtasktyperef = IdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))

        ' The ref column is exposed as supporteruserdataref whatever dimension is chosen, so
        ' callers read one column name for every dimension.
        strSQL = "select '" & getAliasName(reportrunref, nmdbsrvname) & "' as name, sccd." & getRefName(reportrunref, nmdbsrvname) & " as supporteruserdataref, "

        ' Only ErmSCUserdata is read through fullname; every other dimension table is read through
        ' name. The test relies on the exact label from getAliasName, and the GROUP BY below must
        ' make the same choice or the select list becomes invalid.
        If (getAliasName(reportrunref, nmdbsrvname) = "Supporter(Processor)") Then
            strSQL = strSQL & "sup.fullname as supportername, "
        Else
            strSQL = strSQL & "sup.name as supportername, "
        End If

        ' orderby is always 0 here; in getSQL_withoutGroupingGraph the same column separates the
        ' top rows (0) from the 'Other' row (1).
        strSQL = strSQL _
               & "0 as orderby, " _
               & "count(distinct sccd.taskref) as supporterrequestcount, " _
               & "sum(sccd.seconds) as supporterworkingtime " _
               & "from ErmSCCubeDetail sccd " _
               & "left outer join " & getTableName(reportrunref, nmdbsrvname) & " sup on sccd." & getRefName(reportrunref, nmdbsrvname) & " = sup.id " _
               & "where sccd.starttime >= '" & strstartdate & "' " _
               & "and sccd.starttime < '" & strenddate & "' " _
               & "and sccd.seconds <> 0" 'Remove time that has been split out

        ' Same optional filter block as in getSQL.
        If Not (strreqstateref = "0") Then
            strSQL = strSQL & "AND sccd.groupref IN (" & strreqstateref & ") "
        End If
        If Not (strprojectref = "0") Then
            strSQL = strSQL & "AND sccd.projectref IN (" & strprojectref & ") "
        End If
        If Not (strcompanyref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref IN (" & strcompanyref & ") "
        End If
        If Not (strcostcenterref = "0") Then
            strSQL = strSQL & "AND sccd.usercostcenterref IN (" & strcostcenterref & ") "
        End If
        If Not (strlocationref = "0") Then
            strSQL = strSQL & "AND sccd.userlocationref IN (" & strlocationref & ") "
        End If
        If Not (strcategoryref = "0") Then
            strSQL = strSQL & "AND sccd.categoryref IN (" & strcategoryref & ") "
        End If
        If Not (strpriorityref = "0") Then
            strSQL = strSQL & "AND sccd.priorityref IN (" & strpriorityref & ") "
        End If
        If Not (strdepartmentref = "0") Then
            strSQL = strSQL & "AND sccd.userdepartmentref IN (" & strdepartmentref & ") "
        End If
        If Not (strcustomergroupref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & strcustomergroupref & ")) "
        End If
        If Not (strtasktyperef = "0") Then
            strSQL = strSQL & "AND sccd.tasktyperef IN (" & strtasktyperef & ") "
        End If

        ' The GROUP BY has to repeat the ref column and the same name column chosen above, since
        ' both appear unaggregated in the select list.
        strSQL = strSQL _
               & "group by sccd." & getRefName(reportrunref, nmdbsrvname) & ", "

        If (getAliasName(reportrunref, nmdbsrvname) = "Supporter(Processor)") Then
            strSQL = strSQL & "sup.fullname "
        Else
            strSQL = strSQL & "sup.name "
        End If

        ' Sorting by summed seconds puts the entity with the most working time first; ties have no
        ' defined order.
        strSQL = strSQL & "order by sum(sccd.seconds) desc"


        'Log the SQL statement to debug
        Log.debugLog("SQL:" & strSQL, 0, "tNMCReport", "SCWorkingtime.getSQL_withoutGroupingTable", 0)
        Return strSQL
    End Function

    ''' <summary>
    ''' Returns a graph query of two branches joined by UNION: the top displaytopsupporter entities
    ''' by summed seconds, each with orderby 0, and one 'Other' row with orderby 1 totalling every
    ''' remaining entity. With displaytopsupporter 5 and eight entities, the result holds five named
    ''' rows and one 'Other' row carrying the totals of the other three. Rows whose ref column is 0
    ''' are left out of both branches.
    ''' </summary>
    Public Shared Function getSQL_withoutGroupingGraph(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim Dataset_Result As New DataSet
        Dim Log As New NMRCBase.LogFile

        'Get the parameters if any has been chosen
        Dim strSQL As String
        Dim strstartdate = SqlText(ReportRunPar.load("starttime", reportrunref, nmdbsrvname, ""))
        Dim strenddate = SqlText(ReportRunPar.load("endtime", reportrunref, nmdbsrvname, ""))
        Dim strreqstateref = IdList(ReportRunPar.load("ermgroupref", reportrunref, nmdbsrvname, ""))
        Dim strprojectref = IdList(ReportRunPar.load("projectref", reportrunref, nmdbsrvname, ""))
        Dim strcompanyref = IdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))
        Dim strcostcenterref = IdList(ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, ""))
        Dim strlocationref = IdList(ReportRunPar.load("locationref", reportrunref, nmdbsrvname, ""))
        Dim strcategoryref = IdList(ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, ""))
        Dim strpriorityref = IdList(ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, ""))
        Dim strdepartmentref = IdList(ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, ""))
        Dim strcustomergroupref = IdList(ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, ""))
        Dim displaytopsupporter = IdList(ReportRunPar.load("displaytopsupporter", reportrunref, nmdbsrvname, ""))
        Dim strtasktyperef = IdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))

        ' The outer SELECT wraps the TOP query so it can keep its own ORDER BY inside a derived
        ' table, which SQL Server only accepts together with TOP or OFFSET. Column names of the
        ' UNION come from this first branch, so callers see the ref column's own name, not the
        ' supporteruserdataref alias of the 'Other' branch.
        strSQL = "select name, " & getRefName(reportrunref, nmdbsrvname) & ", " _
               & "supportername, " _
               & "orderby, " _
               & "supporterrequestcount, " _
               & "supporterworkingtime " _
               & "from ( " _
               & "select TOP " & displaytopsupporter & " " _
               & "'" & getAliasName(reportrunref, nmdbsrvname) & "' as name, " _
               & "sccd." & getRefName(reportrunref, nmdbsrvname) & ", "

        If (getAliasName(reportrunref, nmdbsrvname) = "Supporter(Processor)") Then
            strSQL = strSQL & "sup.fullname as supportername, "
        Else
            strSQL = strSQL & "sup.name as supportername, "
        End If

        ' Excluding ref value 0 keeps detail rows without an entity out of the ranking; since the
        ' 'Other' branch has the same condition, they count in neither part.
        strSQL = strSQL _
               & "0 as orderby, " _
               & "count(distinct sccd.taskref) as supporterrequestcount, " _
               & "sum(sccd.seconds) as supporterworkingtime " _
               & "from ErmSCCubeDetail sccd " _
               & "left outer join " & getTableName(reportrunref, nmdbsrvname) & " sup on sccd." & getRefName(reportrunref, nmdbsrvname) & " = sup.id " _
               & "where sccd.starttime >= '" & strstartdate & "' " _
               & "and sccd.starttime < '" & strenddate & "' " _
               & "and sccd." & getRefName(reportrunref, nmdbsrvname) & " <> 0 " _
               & "and sccd.seconds <> 0" 'Remove time that has been split out

        If Not (strreqstateref = "0") Then
            strSQL = strSQL & "AND sccd.groupref IN (" & strreqstateref & ") "
        End If
        If Not (strprojectref = "0") Then
            strSQL = strSQL & "AND sccd.projectref IN (" & strprojectref & ") "
        End If
        If Not (strcompanyref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref IN (" & strcompanyref & ") "
        End If
        If Not (strcostcenterref = "0") Then
            strSQL = strSQL & "AND sccd.usercostcenterref IN (" & strcostcenterref & ") "
        End If
        If Not (strlocationref = "0") Then
            strSQL = strSQL & "AND sccd.userlocationref IN (" & strlocationref & ") "
        End If
        If Not (strcategoryref = "0") Then
            strSQL = strSQL & "AND sccd.categoryref IN (" & strcategoryref & ") "
        End If
        If Not (strpriorityref = "0") Then
            strSQL = strSQL & "AND sccd.priorityref IN (" & strpriorityref & ") "
        End If
        If Not (strdepartmentref = "0") Then
            strSQL = strSQL & "AND sccd.userdepartmentref IN (" & strdepartmentref & ") "
        End If
        If Not (strcustomergroupref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & strcustomergroupref & ")) "
        End If
        If Not (strtasktyperef = "0") Then
            strSQL = strSQL & "AND sccd.tasktyperef IN (" & strtasktyperef & ") "
        End If

        strSQL = strSQL _
               & "group by sccd." & getRefName(reportrunref, nmdbsrvname) & ", "

        If (getAliasName(reportrunref, nmdbsrvname) = "Supporter(Processor)") Then
            strSQL = strSQL & "sup.fullname "
        Else
            strSQL = strSQL & "sup.name "
        End If

        ' UNION removes duplicate rows; the orderby of 0 versus 1 keeps a top row from ever
        ' matching the 'Other' row.
        strSQL = strSQL _
               & "order by sum(sccd.seconds) desc) tmp " _
               & "UNION "

        ' The 'Other' branch aggregates without GROUP BY, so it always returns exactly one row: if
        ' every entity already made the top list, the row still appears with a task count of 0 and
        ' a null working time. Its inner join means detail rows whose ref has no matching entity
        ' row do not count toward it.
        strSQL = strSQL _
               & "select '" & getAliasName(reportrunref, nmdbsrvname) & "' as name, " _
               & "0 as supporteruserdataref, " _
               & "'Other' as supportername, " _
               & "1 as orderby, " _
               & "count(distinct sccd.taskref) as supporterrequestcount, " _
               & "sum(sccd.seconds) as supporterworkingtime " _
               & "from ErmSCCubeDetail sccd " _
               & "inner join " & getTableName(reportrunref, nmdbsrvname) & " sup on sccd." & getRefName(reportrunref, nmdbsrvname) & " = sup.id " _
               & "where sccd.starttime >= '" & strstartdate & "' " _
               & "and sccd.starttime < '" & strenddate & "' " _
               & "and sccd." & getRefName(reportrunref, nmdbsrvname) & " <> 0 "

        If Not (strreqstateref = "0") Then
            strSQL = strSQL & "AND sccd.groupref IN (" & strreqstateref & ") "
        End If
        If Not (strprojectref = "0") Then
            strSQL = strSQL & "AND sccd.projectref IN (" & strprojectref & ") "
        End If
        If Not (strcompanyref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref IN (" & strcompanyref & ") "
        End If
        If Not (strcostcenterref = "0") Then
            strSQL = strSQL & "AND sccd.usercostcenterref IN (" & strcostcenterref & ") "
        End If
        If Not (strlocationref = "0") Then
            strSQL = strSQL & "AND sccd.userlocationref IN (" & strlocationref & ") "
        End If
        If Not (strcategoryref = "0") Then
            strSQL = strSQL & "AND sccd.categoryref IN (" & strcategoryref & ") "
        End If
        If Not (strpriorityref = "0") Then
            strSQL = strSQL & "AND sccd.priorityref IN (" & strpriorityref & ") "
        End If
        If Not (strdepartmentref = "0") Then
            strSQL = strSQL & "AND sccd.userdepartmentref IN (" & strdepartmentref & ") "
        End If
        If Not (strcustomergroupref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & strcustomergroupref & ")) "
        End If
        If Not (strtasktyperef = "0") Then
            strSQL = strSQL & "AND sccd.tasktyperef IN (" & strtasktyperef & ") "
        End If

        ' The NOT IN subquery repeats the ranking of the first branch, with the same date range
        ' and filters, to find the top ids; the two must stay identical, or an entity could be
        ' counted both by name and inside 'Other', or in neither.
        strSQL = strSQL _
               & "and sccd." & getRefName(reportrunref, nmdbsrvname) & " NOT IN ( " _
               & "select tmp." & getRefName(reportrunref, nmdbsrvname) & " from ( " _
               & "select TOP " & displaytopsupporter & " sccd." & getRefName(reportrunref, nmdbsrvname) & ", " _
               & "sum(sccd.seconds) as supporterworkingtime " _
               & "from ErmSCCubeDetail sccd " _
               & "left outer join " & getTableName(reportrunref, nmdbsrvname) & " sup on sccd." & getRefName(reportrunref, nmdbsrvname) & " = sup.id " _
               & "where sccd.starttime >= '" & strstartdate & "' " _
               & "and sccd.starttime < '" & strenddate & "' " _
               & "and sccd." & getRefName(reportrunref, nmdbsrvname) & " <> 0 "

        If Not (strreqstateref = "0") Then
            strSQL = strSQL & "AND sccd.groupref IN (" & strreqstateref & ") "
        End If
        If Not (strprojectref = "0") Then
            strSQL = strSQL & "AND sccd.projectref IN (" & strprojectref & ") "
        End If
        If Not (strcompanyref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref IN (" & strcompanyref & ") "
        End If
        If Not (strcostcenterref = "0") Then
            strSQL = strSQL & "AND sccd.usercostcenterref IN (" & strcostcenterref & ") "
        End If
        If Not (strlocationref = "0") Then
            strSQL = strSQL & "AND sccd.userlocationref IN (" & strlocationref & ") "
        End If
        If Not (strcategoryref = "0") Then
            strSQL = strSQL & "AND sccd.categoryref IN (" & strcategoryref & ") "
        End If
        If Not (strpriorityref = "0") Then
            strSQL = strSQL & "AND sccd.priorityref IN (" & strpriorityref & ") "
        End If
        If Not (strdepartmentref = "0") Then
            strSQL = strSQL & "AND sccd.userdepartmentref IN (" & strdepartmentref & ") "
        End If
        If Not (strcustomergroupref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & strcustomergroupref & ")) "
        End If
        If Not (strtasktyperef = "0") Then
            strSQL = strSQL & "AND sccd.tasktyperef IN (" & strtasktyperef & ") "
        End If

        ' The final ORDER BY works on the UNION's columns: top rows (orderby 0) by descending
        ' working time, then the 'Other' row last.
        strSQL = strSQL _
               & "group by sccd." & getRefName(reportrunref, nmdbsrvname) & " " _
               & "order by sum(sccd.seconds) desc) tmp " _
               & ") order by orderby, supporterworkingtime desc"


        'Log the SQL statement to debug
        Log.debugLog("SQL:" & strSQL, 0, "tNMCReport", "SCWorkingtime.getSQL_withoutGroupingGraph", 0)
        Return strSQL
    End Function

    ''' <summary>
    ''' Returns a detail query with one row per supporter, task and entity of the chosen dimension:
    ''' task reference and subject from ErmSCCube plus seconds summed from the detail rows in the
    ''' date range. ISNULL turns a detail row whose ref has no matching entity into id 0 and name
    ''' 'NOT ASSIGNED', so such time is listed rather than dropped.
    ''' </summary>
    Public Shared Function getServiceRequestSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim Dataset_Result As New DataSet
        Dim Log As New NMRCBase.LogFile

        'Get the parameters if any has been chosen
        Dim strSQL As String
        Dim strstartdate = SqlText(ReportRunPar.load("starttime", reportrunref, nmdbsrvname, ""))
        Dim strenddate = SqlText(ReportRunPar.load("endtime", reportrunref, nmdbsrvname, ""))
        Dim strreqstateref = IdList(ReportRunPar.load("ermgroupref", reportrunref, nmdbsrvname, ""))
        Dim strprojectref = IdList(ReportRunPar.load("projectref", reportrunref, nmdbsrvname, ""))
        Dim strcompanyref = IdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))
        Dim strcostcenterref = IdList(ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, ""))
        Dim strlocationref = IdList(ReportRunPar.load("locationref", reportrunref, nmdbsrvname, ""))
        Dim strcategoryref = IdList(ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, ""))
        Dim strpriorityref = IdList(ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, ""))
        Dim strdepartmentref = IdList(ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, ""))
        Dim strcustomergroupref = IdList(ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, ""))
        Dim displaytopsupporter = IdList(ReportRunPar.load("displaytopsupporter", reportrunref, nmdbsrvname, ""))
        Dim strtasktyperef = IdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))

        ' The dimension label is returned as alias because name holds the entity name; the
        ' supporter always comes from ErmSCUserdata through fullname, whatever dimension is
        ' chosen.
        strSQL = "SELECT '" & getAliasName(reportrunref, nmdbsrvname) & "' as alias, " _
                & "sup.id as supporteruserdataref, sup.fullname as supportername, " _
                & "scc.taskref, ISNULL(gr.id, 0) as id, " _
                & "ISNULL(gr.name, 'NOT ASSIGNED') as name, " _
                & "scc.reference, scc.subject, SUM(sccd.seconds) as seconds " _
                & "FROM ErmSCCube scc " _
                & "INNER JOIN ErmSCCubeDetail sccd ON scc.taskref = sccd.taskref " _
                & "INNER JOIN ErmSCUserdata sup ON sup.id = sccd.userdataref " _
                & "LEFT OUTER JOIN " & getTableName(reportrunref, nmdbsrvname) & " gr ON gr.id = sccd." & getRefName(reportrunref, nmdbsrvname) & " " _
                & "WHERE sccd.starttime >= '" & strstartdate & "' " _
                & "AND sccd.starttime < '" & strenddate & "' and sccd.seconds <> 0"

        If Not (strreqstateref = "0") Then
            strSQL = strSQL & "AND sccd.groupref IN (" & strreqstateref & ") "
        End If
        If Not (strprojectref = "0") Then
            strSQL = strSQL & "AND sccd.projectref IN (" & strprojectref & ") "
        End If
        If Not (strcompanyref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref IN (" & strcompanyref & ") "
        End If
        If Not (strcostcenterref = "0") Then
            strSQL = strSQL & "AND sccd.usercostcenterref IN (" & strcostcenterref & ") "
        End If
        If Not (strlocationref = "0") Then
            strSQL = strSQL & "AND sccd.userlocationref IN (" & strlocationref & ") "
        End If
        If Not (strcategoryref = "0") Then
            strSQL = strSQL & "AND sccd.categoryref IN (" & strcategoryref & ") "
        End If
        If Not (strpriorityref = "0") Then
            strSQL = strSQL & "AND sccd.priorityref IN (" & strpriorityref & ") "
        End If
        If Not (strdepartmentref = "0") Then
            strSQL = strSQL & "AND sccd.userdepartmentref IN (" & strdepartmentref & ") "
        End If
        If Not (strcustomergroupref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & strcustomergroupref & ")) "
        End If
        If Not (strtasktyperef = "0") Then
            strSQL = strSQL & "AND sccd.tasktyperef IN (" & strtasktyperef & ") "
        End If

        ' Grouping by supporter, task and entity together means a task worked by two supporters
        ' yields two rows; the longest task times come first, with scc.reference breaking ties.
        strSQL = strSQL _
                & "GROUP BY sup.id, sup.fullname, scc.taskref, gr.id, gr.name, scc.reference, scc.subject " _
                & " order by sum(sccd.seconds) desc, scc.reference"

        'Log the SQL statement to debug
        Log.debugLog("SQL:" & strSQL, 0, "tNMCReport", "SCWorkingtime.getServiceRequestSQL", 0)
        Return strSQL
    End Function

    ''' <summary>
    ''' Returns the same detail shape as getServiceRequestSQL without the supporter split: one row
    ''' per task and entity, so time logged on one task by several supporters is added into a single
    ''' seconds value.
    ''' </summary>
    Public Shared Function getServiceRequestNonGroupingSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim Dataset_Result As New DataSet
        Dim Log As New NMRCBase.LogFile

        'Get the parameters if any has been chosen
        Dim strSQL As String
        Dim strstartdate = SqlText(ReportRunPar.load("starttime", reportrunref, nmdbsrvname, ""))
        Dim strenddate = SqlText(ReportRunPar.load("endtime", reportrunref, nmdbsrvname, ""))
        Dim strreqstateref = IdList(ReportRunPar.load("ermgroupref", reportrunref, nmdbsrvname, ""))
        Dim strprojectref = IdList(ReportRunPar.load("projectref", reportrunref, nmdbsrvname, ""))
        Dim strcompanyref = IdList(ReportRunPar.load("companyref", reportrunref, nmdbsrvname, ""))
        Dim strcostcenterref = IdList(ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, ""))
        Dim strlocationref = IdList(ReportRunPar.load("locationref", reportrunref, nmdbsrvname, ""))
        Dim strcategoryref = IdList(ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, ""))
        Dim strpriorityref = IdList(ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, ""))
        Dim strdepartmentref = IdList(ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, ""))
        Dim strcustomergroupref = IdList(ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, ""))
        Dim displaytopsupporter = IdList(ReportRunPar.load("displaytopsupporter", reportrunref, nmdbsrvname, ""))
        Dim strtasktyperef = IdList(ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, ""))

        strSQL = "SELECT '" & getAliasName(reportrunref, nmdbsrvname) & "' as alias, " _
                & "scc.taskref, ISNULL(gr.id, 0) as id, "

        ' When the dimension is the supporter table itself, the entity name comes from
        ' gr.fullname; the GROUP BY below makes the same choice so the select list stays valid.
        If (getAliasName(reportrunref, nmdbsrvname) = "Supporter(Processor)") Then
            strSQL = strSQL & "ISNULL(gr.fullname, 'NOT ASSIGNED') as name, "
        Else
            strSQL = strSQL & "ISNULL(gr.name, 'NOT ASSIGNED') as name, "
        End If
        strSQL = strSQL _
                & "scc.reference, scc.subject, SUM(sccd.seconds) as seconds " _
                & "FROM ErmSCCube scc " _
                & "INNER JOIN ErmSCCubeDetail sccd ON scc.taskref = sccd.taskref " _
                & "LEFT OUTER JOIN " & getTableName(reportrunref, nmdbsrvname) & " gr ON gr.id = sccd." & getRefName(reportrunref, nmdbsrvname) & " " _
                & "WHERE sccd.starttime >= '" & strstartdate & "' " _
                & "AND sccd.starttime < '" & strenddate & "' and sccd.seconds <> 0"

        If Not (strreqstateref = "0") Then
            strSQL = strSQL & "AND sccd.groupref IN (" & strreqstateref & ") "
        End If
        If Not (strprojectref = "0") Then
            strSQL = strSQL & "AND sccd.projectref IN (" & strprojectref & ") "
        End If
        If Not (strcompanyref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref IN (" & strcompanyref & ") "
        End If
        If Not (strcostcenterref = "0") Then
            strSQL = strSQL & "AND sccd.usercostcenterref IN (" & strcostcenterref & ") "
        End If
        If Not (strlocationref = "0") Then
            strSQL = strSQL & "AND sccd.userlocationref IN (" & strlocationref & ") "
        End If
        If Not (strcategoryref = "0") Then
            strSQL = strSQL & "AND sccd.categoryref IN (" & strcategoryref & ") "
        End If
        If Not (strpriorityref = "0") Then
            strSQL = strSQL & "AND sccd.priorityref IN (" & strpriorityref & ") "
        End If
        If Not (strdepartmentref = "0") Then
            strSQL = strSQL & "AND sccd.userdepartmentref IN (" & strdepartmentref & ") "
        End If
        If Not (strcustomergroupref = "0") Then
            strSQL = strSQL & "AND sccd.usercompanyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & strcustomergroupref & ")) "
        End If
        If Not (strtasktyperef = "0") Then
            strSQL = strSQL & "AND sccd.tasktyperef IN (" & strtasktyperef & ") "
        End If

        strSQL = strSQL _
                & "GROUP BY scc.taskref, gr.id, "

        If (getAliasName(reportrunref, nmdbsrvname) = "Supporter(Processor)") Then
            strSQL = strSQL & "gr.fullname, "
        Else
            strSQL = strSQL & "gr.name, "
        End If

        ' Rows are ordered by descending task time, then by reference.
        strSQL = strSQL & "scc.reference, scc.subject order by sum(sccd.seconds) desc, scc.reference"

        'Log the SQL statement to debug
        Log.debugLog("SQL:" & strSQL, 0, "tNMCReport", "SCWorkingtime.getServiceRequestNonGroupingSQL", 0)
        Return strSQL
    End Function

    ''' <summary>
    ''' Maps the run's dimension parameter to the table joined for entity names. Any code not listed
    ''' returns an empty string, which leaves a missing table name in every query that uses it. Each
    ''' case here must have a matching case in getRefName and getAliasName.
    ''' </summary>
    Public Shared Function getTableName(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim supportergrouptableref = ReportRunPar.load("supportergrouptableref", reportrunref, nmdbsrvname, "")
        Dim supportertableref = ReportRunPar.load("supportertableref", reportrunref, nmdbsrvname, "")

        ' supportertableref wins whenever it is set; only an empty value falls back to
        ' supportergrouptableref, while a value such as '0' is kept and falls to Case Else.
        If supportertableref = "" Then
            supportertableref = supportergrouptableref
        End If

        Select Case supportertableref
            Case "3" ' Categories
                Return "ErmSCCategory"
            Case "5" ' Companies
                Return "ErmSCCompany"
            Case "2" ' CostCenters
                Return "ErmSCCostcenter"
            Case "4" ' Projects
                Return "ErmSCProject"
            Case "1" ' Supporter Groups
                Return "ErmSCGroup"
            Case "6" ' Supporter
                Return "ErmSCUserdata"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Gives the ErmSCCubeDetail column holding the key of the table that getTableName picks for
    ''' the same code; for the supporter case this is userdataref, the column getSQL joins to
    ''' ErmSCUserdata. The result is spliced in as a bare column name after 'sccd.' in every
    ''' builder.
    ''' </summary>
    Public Shared Function getRefName(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim supportergrouptableref = ReportRunPar.load("supportergrouptableref", reportrunref, nmdbsrvname, "")
        Dim supportertableref = ReportRunPar.load("supportertableref", reportrunref, nmdbsrvname, "")

        If supportertableref = "" Then
            supportertableref = supportergrouptableref
        End If

        Select Case supportertableref
            Case "3" ' Categories
                Return "categoryref"
            Case "5" ' Companies
                Return "usercompanyref"
            Case "2" ' CostCenters
                Return "usercostcenterref"
            Case "4" ' Projects
                Return "projectref"
            Case "1" ' Supporter Groups
                Return "groupref"
            Case "6" ' Supporter
                Return "userdataref"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Gives the label written into the result's name or alias column; the builders also compare it
    ''' with 'Supporter(Processor)' to choose fullname over name, so that case's wording is part of
    ''' the query logic, not only display.
    ''' </summary>
    Public Shared Function getAliasName(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String

        Dim supportergrouptableref = ReportRunPar.load("supportergrouptableref", reportrunref, nmdbsrvname, "")
        Dim supportertableref = ReportRunPar.load("supportertableref", reportrunref, nmdbsrvname, "")

        If supportertableref = "" Then
            supportertableref = supportergrouptableref
        End If

        Select Case supportertableref
            Case "3" ' Categories
                Return "Category"
            Case "5" ' Companies
                Return "Company"
            Case "2" ' CostCenters
                Return "Costcenter"
            Case "4" ' Projects
                Return "Project"
            Case "1" ' Supporter Groups
                Return "Supportergroup"
            Case "6" ' Supporter
                Return "Supporter(Processor)"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Doubles every apostrophe so a value can sit inside a single-quoted SQL literal: it's becomes
    ''' it''s. Null or empty input is returned as given, and VB concatenation treats Nothing as
    ''' empty, so the literal becomes ''.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Rewrites a comma-separated list of integers in invariant form: ' 7, +12 ,007' becomes
    ''' '7,12,7'. Each item is trimmed and parsed as Long with only a leading sign allowed, so any
    ''' other character, an empty item as in '1,,2', or a value beyond the Long range throws and
    ''' stops the builder. Null or empty input is returned unchanged; '0' stays '0', the no-filter
    ''' marker, while '0,0' does not equal it.
    ''' </summary>
    Private Shared Function IdList(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        Dim parts As String() = value.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            ' Because each item is re-rendered from the parsed number, only digits and an optional
            ' minus sign reach the SQL text.
            parts(i) = Long.Parse(parts(i).Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        ' Join uses a bare comma with no spaces, so a single id comes back as just that number and
        ' '0' matches the builders' comparisons exactly.
        Return String.Join(",", parts)
    End Function

End Class
