' Builds, but does not run, the SQL text for a ticket list report from the parameters saved for
' one report run. getSQLTicketList loads the time window and each ref filter through
' ReportRunPar.load. For every filter whose value is not "0", it adds an IN clause whose list is
' first passed through cleanRefList. It then appends grouping and ordering, writes the statement
' to the debug log and returns it.
Imports System.Web.Services.Protocols
Imports System.Security.Cryptography
Imports NMRCBase
Imports System.Text
Imports System.Net.Mail

Public Class DRALERIACustomReports

    Const LOG_CAT As String = "NMRCReport"

    ''' <summary>
    ''' Tickets are selected when their start is at or after the start parameter, their end is
    ''' before the end parameter, and their stateref equals 4.
    ''' </summary>
    Public Shared Function getSQLTicketList(ByVal reportrunref As Long) As String
        Dim log As New LogFile()
        Dim ret As String
        Dim companyref As Object
        Dim starttime As Object
        Dim endtime As Object
        Dim projectref As Object
        Dim locationref As Object
        Dim categoryref As Object
        Dim priorityref As Object
        Dim tasktyperef As Object
        Dim DepartmentRef As Object

        starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        ' Rebuilds the loaded value as year-month-day hour:minute text for the SQL literal; parts
        ' are not zero-padded and seconds are dropped, so month 3 and minute 7 appear as "-3-" and
        ' ":7".
        starttime = CStr(Year(starttime)) & "-" & CStr(Month(starttime)) & "-" & CStr(Day(starttime)) & " " & CStr(Hour(starttime)) & ":" & CStr(Minute(starttime))

        endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = CStr(Year(endtime)) & "-" & CStr(Month(endtime)) & "-" & CStr(Day(endtime)) & " " & CStr(Hour(endtime)) & ":" & CStr(Minute(endtime))

        projectref = ReportRunPar.load("projectref", reportrunref, "", "")
        companyref = ReportRunPar.load("companyref", reportrunref, "", "")
        locationref = ReportRunPar.load("locationref", reportrunref, "", "")
        categoryref = ReportRunPar.load("categoryref", reportrunref, "", "")
        priorityref = ReportRunPar.load("priorityref", reportrunref, "", "")
        DepartmentRef = ReportRunPar.load("departmentref", reportrunref, "", "")
        tasktyperef = ReportRunPar.load("tasktyperef", reportrunref, "", "")
        ' A ticket can have several detail rows in the same state, so MAX takes the latest start
        ' among its stateref 7 rows and MIN the earliest among its stateref 4 rows; the LEFT JOINs
        ' keep tickets without such rows, leaving those columns NULL.
        ret = "SELECT sc.taskref, cat.name, sc.subject, prio.name as 'priority', ud.fullname as 'Enduser', initiator.fullname as 'Initiator',sc.starttime, max(scd.starttime) as 'WFCZeitpunkt', min(scd2.starttime) as 'ClosedZeitpunkt', runtimeslaworkinghour, runtimesla, tp.parvalue " & _
                "FROM ermsccube sc " & _
                "INNER JOIN ermsccategory cat on cat.id = sc.categoryref " & _
                "INNER JOIN ermscpriority prio on prio.id = sc.priorityref " & _
                "INNER JOIN ermscuserdata ud on ud.id = sc.userdataref " & _
                "LEFT JOIN ermscsupporteruserdata initiator on initiator.userref = sc.initiatoruserref " & _
                "LEFT JOIN ermsccubedetail scd on scd.taskref = sc.taskref and scd.stateref = 7 " & _
                "LEFT JOIN ermsccubedetail scd2 on scd2.taskref = sc.taskref and scd2.stateref = 4 " & _
                "LEFT JOIN ErmSCTaskpar as tp on sc.taskref=tp.ref AND tp.parname='draleria_rootcause' " & _
                "WHERE sc.starttime >= '" & starttime & "' " & _
                "AND sc.endtime < '" & endtime & "' " & _
                "AND sc.stateref = 4 "

        ' A value of "0" means no restriction; any other value, such as "3,5", adds "AND
        ' sc.projectref IN (3,5)". The same pattern repeats for each filter below.
        If projectref <> "0" Then
            ret = ret & "AND sc.projectref IN (" & cleanRefList(projectref) & ") "
        End If

        If categoryref <> "0" Then
            ret = ret & "AND sc.categoryref IN (" & cleanRefList(categoryref) & ") "
        End If

        If companyref <> "0" Then
            ret = ret & "AND sc.companyref IN (" & cleanRefList(companyref) & ") "
        End If

        If locationref <> "0" Then
            ret = ret & "AND sc.locationref IN (" & cleanRefList(locationref) & ") "
        End If

        If priorityref <> "0" Then
            ret = ret & "AND sc.priorityref IN (" & cleanRefList(priorityref) & ") "
        End If

        If DepartmentRef <> "0" Then
            ret = ret & "AND sc.departmentref IN (" & cleanRefList(DepartmentRef) & ") "
        End If

        If tasktyperef <> "0" Then
            ret = ret & "AND sc.tasktyperef IN (" & cleanRefList(tasktyperef) & ") "
        End If

        ' Lists every selected column that is not aggregated, so MAX and MIN collapse the detail
        ' rows into one row per ticket, ordered by ticket ref.
        ret = ret & "group by sc.taskref, cat.name, sc.subject, ud.fullname , initiator.fullname, sc.starttime, runtimeslaworkinghour, runtimesla, tp.parvalue, prio.name order by sc.taskref "

        log.debugLog(ret, 0, "DRALERIACustomReports", "DRALERIACustomReports.getSQLTicketList(" & CStr(reportrunref) & ")", 0)

        getSQLTicketList = ret
    End Function

    ' keeps only the characters of a comma separated list of numeric ref's
    Private Shared Function cleanRefList(ByVal value As Object) As String
        Dim result As New StringBuilder()
        ' Nothing or DBNull gives an empty string instead of failing in CStr.
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        For Each ch As Char In CStr(value)
            ' Only digits, commas, spaces and minus signs are kept, so "12, 7;x" becomes "12, 7".
            If (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c OrElse ch = " "c OrElse ch = "-"c Then
                result.Append(ch)
            End If
        Next
        Return result.ToString()
    End Function
End Class
