' Builds the SQL text for a service-request report that summarises ErmSCCube rows per category and
' priority, either split by company (getSQL) or with all companies merged into one 'ALL' row
' (getSQLAll). The shared constructor reads the server name from the registry once and caches the
' closed-state id list, which both builders splice into their counts and averages. Each builder
' loads its time window and its company and task-type filters from the report run's parameters,
' appends a filter clause only when it holds ids, and returns the query without running it.
Option Explicit On
Imports System.Text
Imports NMRCBase

Public Class SCServiceRequestsByCompanyDivision
    Private Const LOG_CAT As String = "NMRCReport"
    Private Shared objReg
    Private Shared nmdbsrvname
    ''' <summary>
    ''' Comma-separated closed state ids spliced directly into IN (...) clauses; they are fetched
    ''' for the server named in the registry, not for the nmdbsrvname passed to getSQL or getSQLAll.
    ''' </summary>
    Private Shared thisClosedStates As String
    ''' <summary>
    ''' Runs once before the class is first used, so a later change to the registry value is not
    ''' seen within the same process.
    ''' </summary>
    Shared Sub New()
        objReg = New Registry
        nmdbsrvname = objReg.read("nmdbsrvname", "", objReg.PATH_TGRC)
        thisClosedStates = SCUtils.getClosedRelevantStates(nmdbsrvname)
    End Sub

    Public Shared Function getSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim LogFile As LogFile = New LogFile()
        Dim mySQL As String
        Dim companyref, tasktyperef, starttime, endtime
        starttime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        ' Reformats the loaded value as year-month-day hour:minute with no zero padding and no
        ' seconds, so 9 h 5 min becomes '9:5' and the window is cut to whole minutes before being
        ' quoted into the WHERE clause.
        starttime = CStr(Year(starttime)) & "-" & CStr(Month(starttime)) & "-" & CStr(Day(starttime)) & " " & _
            CStr(Hour(starttime)) & ":" & CStr(Minute(starttime))
        endtime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        endtime = CStr(Year(endtime)) & "-" & CStr(Month(endtime)) & "-" & CStr(Day(endtime)) & " " & _
            CStr(Hour(endtime)) & ":" & CStr(Minute(endtime))
        tasktyperef = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        companyref = ReportRunPar.load("companyref", reportrunref, nmdbsrvname, "")

        ' Outer joins keep cube rows whose company, category or priority has no lookup row and
        ' show them as 'NOT ASSIGNED'. Open calls are counted with NOT IN the closed states, while
        ' close time averages runtimeclosedrelevant over closed rows only; ISNULL turns an AVG
        ' with no qualifying rows into 0 instead of NULL.
        mySQL = "SELECT " & _
            "scc.companyref as sqlcompanyref, " & _
            "ISNULL(ErmSCCompany.name, 'NOT ASSIGNED') as sqlcompanyname, " & _
            "scc.categoryref as sqlcategoryref, " & _
            "ISNULL(ErmSCCategory.name, 'NOT ASSIGNED') as sqlcategoryname, " & _
            "scc.priorityref as sqlpriorityref, " & _
            "ISNULL(ErmSCPriority.name, 'NOT ASSIGNED') as sqlpriorityname, " & _
            "COUNT(scc.taskref) as sqlcallnumber, " & _
            "SUM(scc.reopened) as sqlreopenedcallnumber, " & _
            "COUNT(CASE WHEN scc.stateref NOT IN (" & thisClosedStates & ") " & "THEN scc.taskref END) as sqlnotclosedcallnumber, " & _
            "COUNT(CASE WHEN statechangetimeperiod is null THEN scc.taskref END) AS sqlnotchangedcallnumber, " & _
            "ISNULL(AVG(CASE WHEN responsetimeperiod is not null THEN scc.responsetimeperiod END), 0) AS sqlresponsetime, " & _
            "ISNULL(AVG(CASE WHEN statechangetimeperiod is not null THEN scc.statechangetimeperiod END), 0) AS sqlstatechangetime, " & _
            "ISNULL(AVG(CASE WHEN scc.stateref IN (" & thisClosedStates & ")" & _
            " THEN scc.runtimeclosedrelevant END), 0) as sqlclosetime " & _
            "FROM ErmSCCube scc " & _
            "LEFT OUTER JOIN ErmSCCompany ON scc.companyref = ErmSCCompany.id " & _
            "LEFT OUTER JOIN ErmSCCategory ON scc.categoryref = ErmSCCategory.id " & _
            "LEFT OUTER JOIN ErmSCPriority ON scc.priorityref = ErmSCPriority.id " & _
            "WHERE scc.starttime >= '" & starttime & "' " & _
            "AND scc.starttime < '" & endtime & "' "

        ' A value of "0", or one that holds no id, means no filter. Any other value is treated as
        ' a list of ids.
        If companyref <> "0" And sanitizeIdList(companyref).Trim(" "c, ","c) <> "" Then
            ' The list is cleaned again here, so only digits, commas and spaces reach the IN
            ' clause; for example '12, x7' becomes '12, 7'.
            mySQL = mySQL & "AND scc.companyref IN (" & sanitizeIdList(companyref) & ") "
        End If
        ' Same rule as the company filter, applied to the task type column.
        If tasktyperef <> "0" And sanitizeIdList(tasktyperef).Trim(" "c, ","c) <> "" Then
            mySQL = mySQL & "AND scc.tasktyperef IN (" & sanitizeIdList(tasktyperef) & ") "
        End If

        ' Priority sortorder has to stay in GROUP BY because ORDER BY uses it to list priorities
        ' in their defined order rather than by name.
        mySQL = mySQL & "GROUP BY scc.companyref, ErmSCCompany.name, scc.categoryref, ErmSCCategory.name, scc.priorityref, ErmSCPriority.name, ErmSCPriority.sortorder ORDER BY ErmSCCompany.name, ErmSCCategory.name, ErmSCPriority.sortorder"

        Return mySQL
    End Function

    ''' <summary>
    ''' Same query as getSQL except the company columns are constants (0 and 'ALL'), so each
    ''' category and priority pair yields one row summed over every company that passes the filters;
    ''' the company filter still limits which rows are counted.
    ''' </summary>
    Public Shared Function getSQLAll(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Dim LogFile As LogFile = New LogFile()
        Dim mySQL As String
        Dim companyref, tasktyperef, starttime, endtime
        starttime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
        starttime = CStr(Year(starttime)) & "-" & CStr(Month(starttime)) & "-" & CStr(Day(starttime)) & " " & _
            CStr(Hour(starttime)) & ":" & CStr(Minute(starttime))
        endtime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
        endtime = CStr(Year(endtime)) & "-" & CStr(Month(endtime)) & "-" & CStr(Day(endtime)) & " " & _
            CStr(Hour(endtime)) & ":" & CStr(Minute(endtime))
        tasktyperef = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")
        companyref = ReportRunPar.load("companyref", reportrunref, nmdbsrvname, "")

        mySQL = "SELECT " & _
            "0 as sqlcompanyref, " & _
            "'ALL' as sqlcompanyname, " & _
            "scc.categoryref as sqlcategoryref, " & _
            "ISNULL(ErmSCCategory.name, 'NOT ASSIGNED') as sqlcategoryname, " & _
            "scc.priorityref as sqlpriorityref, " & _
            "ISNULL(ErmSCPriority.name, 'NOT ASSIGNED') as sqlpriorityname, " & _
            "count(scc.taskref) as sqlcallnumber, " & _
            "sum(scc.reopened) as sqlreopenedcallnumber, " & _
            "COUNT(CASE WHEN scc.stateref NOT IN (" & thisClosedStates & ") " & "THEN scc.taskref END) as sqlnotclosedcallnumber, " & _
            "count(CASE WHEN statechangetimeperiod is null THEN scc.taskref END) AS sqlnotchangedcallnumber, " & _
            "ISNULL(AVG(CASE WHEN responsetimeperiod is not null THEN scc.responsetimeperiod END), 0) AS sqlresponsetime, " & _
            "ISNULL(AVG(CASE WHEN statechangetimeperiod is not null THEN scc.statechangetimeperiod END), 0) AS sqlstatechangetime, " & _
            "ISNULL(AVG(CASE WHEN scc.stateref IN (" & thisClosedStates & ")" & _
            " THEN scc.runtimeclosedrelevant END), 0) as sqlclosetime " & _
            "FROM ErmSCCube scc " & _
            "LEFT OUTER JOIN ErmSCCompany ON scc.companyref = ErmSCCompany.id " & _
            "LEFT OUTER JOIN ErmSCCategory ON scc.categoryref = ErmSCCategory.id " & _
            "LEFT OUTER JOIN ErmSCPriority ON scc.priorityref = ErmSCPriority.id " & _
            "WHERE scc.starttime >= '" & starttime & "' " & _
            "AND scc.starttime < '" & endtime & "' "

        If companyref <> "0" And sanitizeIdList(companyref).Trim(" "c, ","c) <> "" Then
            mySQL = mySQL & "AND scc.companyref IN (" & sanitizeIdList(companyref) & ") "
        End If
        If tasktyperef <> "0" And sanitizeIdList(tasktyperef).Trim(" "c, ","c) <> "" Then
            mySQL = mySQL & "AND scc.tasktyperef IN (" & sanitizeIdList(tasktyperef) & ") "
        End If
        ' Company columns are left out of GROUP BY here, which is what merges all companies into a
        ' single row per category and priority.
        mySQL = mySQL & "GROUP BY scc.categoryref, ErmSCCategory.name, scc.priorityref, ErmSCPriority.name, ErmSCPriority.sortorder order by ErmSCCategory.name, ErmSCPriority.sortorder "

        Return mySQL
    End Function

    ' Keeps only digits, commas and spaces of an id list
    Private Shared Function sanitizeIdList(ByVal idlist As Object) As String
        ' Null or DBNull becomes an empty string, which both callers treat as no filter.
        If idlist Is Nothing OrElse IsDBNull(idlist) Then
            Return ""
        End If
        Dim result As New StringBuilder()
        For Each ch As Char In CStr(idlist) & ""
            ' Other characters are dropped rather than splitting the list, so '3a4' becomes '34';
            ' an input like ', ,' is kept as it is and is then rejected by the callers' trim
            ' check.
            If (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c OrElse ch = " "c Then
                result.Append(ch)
            End If
        Next
        Return result.ToString()
    End Function

End Class
