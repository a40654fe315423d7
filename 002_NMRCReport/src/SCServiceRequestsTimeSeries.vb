' Builds SQL Server query text for a time-series report of service requests, using the parameters
' stored for one report run. Each ticket enters an inner UNION up to twice: once at its start
' time, and once at its end time if its state is in the closed-state list. Counting starttime and
' endtime within each time bucket therefore gives separate Started and Closed figures.
' getCategorySQL splits these counts by category name, and getSQL totals them across categories.
' Both apply the same optional filters and the same class-wide closed-state list, and send every
' id list through getIdList.
Imports System.Globalization
Imports NMRCBase
Imports NMRCReport.SCUtils

Public Class SCServiceRequestsTimeSeries
	Private Const LOG_CAT As String = "NMRCReport"

    ''' <summary>
    ''' Shared fields are set once, on first use of the class. The server name is read from the
    ''' registry before the closed-state list is fetched with it, so these declarations must keep
    ''' this order.
    ''' </summary>
    Private Shared objReg = New Registry
    Private Shared nmdbsrvname = objReg.read("nmdbsrvname", "", objReg.PATH_TGRC)
    ''' <summary>
    ''' This comma-separated list of state ids comes from the registry's server, not from the
    ''' nmdbsrvname argument of the SQL builders. Nothing shown reassigns it while the process runs.
    ''' </summary>
    Private Shared thisClosedStates As String = getClosedRelevantStates(nmdbsrvname)

	''' <summary>
	''' Turns a comma-separated parameter into a canonical list of integers for an SQL IN clause.
	''' For example, " 3, -7 ,007" becomes "3,-7,7".
	''' </summary>
	Private Shared Function getIdList(ByVal value As Object) As String
		Dim text As String = Convert.ToString(value)
		' Convert.ToString turns Nothing into an empty string, so null, empty and whitespace-only
		' input all return "".
		If text Is Nothing OrElse text.Trim().Length = 0 Then Return ""
		Dim parts As String() = text.Split(","c)
		Dim ids As String() = New String(parts.Length - 1) {}
		For i As Integer = 0 To parts.Length - 1
			' Each part is trimmed, then parsed as a Long with an optional sign and no other
			' characters. An empty part, such as the one after a trailing comma, or any
			' non-numeric text throws FormatException. A value outside the Long range throws
			' OverflowException. Nothing is returned after a failure.
			ids(i) = Long.Parse(parts(i).Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
		Next
		Return String.Join(",", ids)
	End Function

	''' <summary>
	''' Returns the category-level query for one report run and logs it. Rows are counted per
	''' category, year, month, weekday and hour.
	''' </summary>
	Public Shared Function getCategorySQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
		Dim objLogFile As New LogFile
        Dim thisString As String
		Dim thisCompanyRef, thisCostCenterRef, thisLocationRef, thisCategoryRef, thisPriorityRef, thisDepartmentRef, thisCustomerGroupRef
		Dim thisTaskTypeRef, thisStartTime, thisEndTime, thisProjectRef
		thisStartTime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
		' Reduces the start time to year-month-day hour:minute without zero padding, so seconds
		' are dropped. Hour 9, minute 7 on day 5 of month 3 becomes "<year>-3-5 9:7".
		thisStartTime = Year(thisStartTime) & "-" & Month(thisStartTime) & "-" & Day(thisStartTime) & " " & Hour(thisStartTime) & ":" & Minute(thisStartTime)
		thisEndTime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
		thisEndTime = Year(thisEndTime) & "-" & Month(thisEndTime) & "-" & Day(thisEndTime) & " " & Hour(thisEndTime) & ":" & Minute(thisEndTime)
		thisProjectRef = ReportRunPar.load("projectref", reportrunref, nmdbsrvname, "")
		thisCompanyRef = ReportRunPar.load("companyref", reportrunref, nmdbsrvname, "")
		thisCostCenterRef = ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, "")
		thisLocationRef = ReportRunPar.load("locationref", reportrunref, nmdbsrvname, "")
		thisCategoryRef = ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, "")
		thisPriorityRef = ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, "")
		thisDepartmentRef = ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, "")
		thisCustomerGroupRef = ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, "")
		thisTaskTypeRef = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")

        ' The first branch emits every ticket with a start time, with endtime NULL. The second
        ' emits tickets in a closed state at their end time, with starttime NULL. The two branches
        ' never produce identical rows, and count() ignores NULLs, so Started and Closed each
        ' count only their own branch. The time window includes its start and excludes its end.
        thisString = "select categoryname, datename(year, calltime) as Year, datename(month, calltime) as month, datepart(month, calltime) as monthint, datename(weekday, calltime) as weekday_R, datepart(weekday, calltime) as weekdayint_R, datename(weekday, calltime) as weekdayC, datepart(weekday, calltime) as weekdayint_C, datepart(hour, calltime) as hour, count(starttime) as Started, " _
            & " count(endtime) as Closed " _
            & "   from ( " _
            & "select t.id, t.projectref, t.companyref, t.costcenterref, t.locationref, t.categoryref, t.priorityref, t.departmentref, t.tasktyperef, " _
            & "c.name as categoryname, t.starttime as calltime, t.starttime as starttime, NULL as endtime " _
            & "from ermsccube t inner join ermsccategory c on c.id=t.categoryref " _
            & "where not t.starttime is null " _
            & "union " _
            & "select t.id, t.projectref, t.companyref, t.costcenterref, t.locationref, t.categoryref, t.priorityref, t.departmentref, t.tasktyperef, " _
            & "c.name as categoryname, t.endtime as calltime, NULL as starttime, t.endtime as endtime " _
            & "from ermsccube t inner join ermsccategory c on c.id=t.categoryref " _
            & "where stateref in (" & thisClosedStates & ") " _
            & ") as reporttime " _
            & "where calltime >= '" & thisStartTime & "' " _
            & "and calltime < '" & thisEndTime & "' "

		' A parameter value of "0" means no filter on that dimension. Every other value adds an
		' AND condition, so all active filters must match together.
		If thisProjectRef <> "0" Then
			thisString = thisString & "AND projectref IN (" & getIdList(thisProjectRef) & ") "
		End If
		If thisCompanyRef <> "0" Then
			thisString = thisString & "AND companyref IN (" & getIdList(thisCompanyRef) & ") "
		End If
		If thisCostCenterRef <> "0" Then
			thisString = thisString & "AND costcenterref IN (" & getIdList(thisCostCenterRef) & ") "
		End If
		If thisLocationRef <> "0" Then
			thisString = thisString & "AND locationref IN (" & getIdList(thisLocationRef) & ") "
		End If
		If thisCategoryRef <> "0" Then
			thisString = thisString & "AND categoryref IN (" & getIdList(thisCategoryRef) & ") "
		End If
		If thisPriorityRef <> "0" Then
			thisString = thisString & "AND priorityref IN (" & getIdList(thisPriorityRef) & ") "
		End If
		If thisDepartmentRef <> "0" Then
			thisString = thisString & "AND departmentref IN (" & getIdList(thisDepartmentRef) & ") "
		End If
		If thisCustomerGroupRef <> "0" Then
			' The customer-group filter has no column of its own. It keeps tickets whose company
			' belongs to one of the selected groups.
			thisString = thisString & "AND companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & getIdList(thisCustomerGroupRef) & ")) "
		End If
		If thisTaskTypeRef <> "0" Then
			thisString = thisString & "AND tasktyperef IN (" & getIdList(thisTaskTypeRef) & ") "
		End If
		' Month is grouped and ordered by its number before its name, so months sort in calendar
		' order. Weekday is ordered by name before number, so days within a month sort by name.
		thisString = thisString & " group by categoryname, datename(year, calltime),datepart(month, calltime), datename(month, calltime), datename(weekday, calltime), datepart(weekday, calltime), datepart(hour, calltime) "
		thisString = thisString & " order by categoryname, datename(year, calltime),datepart(month, calltime), datename(month, calltime), datename(weekday, calltime), datepart(weekday, calltime), datepart(hour, calltime)"
		' The finished statement is written to the debug log before it is returned.
		objLogFile.debugLog(thisString, 0, "SCServiceRequestsTimeSeries", "SCServiceRequestsTimeSeries.getCategorySQL(" & reportrunref & ")", 0)
		Return thisString
	End Function

	''' <summary>
	''' Same as getCategorySQL but without the category breakdown. Each bucket sums over all
	''' categories that pass the filters.
	''' </summary>
	Public Shared Function getSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
		Dim objLogFile As New LogFile
		Dim thisString As String
		Dim thisCompanyRef, thisCostCenterRef, thisLocationRef, thisCategoryRef, thisPriorityRef, thisDepartmentRef, thisCustomerGroupRef
		Dim thisTaskTypeRef, thisStartTime, thisEndTime, thisProjectRef
		thisStartTime = ReportRunPar.load("starttime", reportrunref, nmdbsrvname, "")
		thisStartTime = Year(thisStartTime) & "-" & Month(thisStartTime) & "-" & Day(thisStartTime) & " " & Hour(thisStartTime) & ":" & Minute(thisStartTime)
		thisEndTime = ReportRunPar.load("endtime", reportrunref, nmdbsrvname, "")
		thisEndTime = Year(thisEndTime) & "-" & Month(thisEndTime) & "-" & Day(thisEndTime) & " " & Hour(thisEndTime) & ":" & Minute(thisEndTime)
		thisProjectRef = ReportRunPar.load("projectref", reportrunref, nmdbsrvname, "")
		thisCompanyRef = ReportRunPar.load("companyref", reportrunref, nmdbsrvname, "")
		thisCostCenterRef = ReportRunPar.load("costcenterref", reportrunref, nmdbsrvname, "")
		thisLocationRef = ReportRunPar.load("locationref", reportrunref, nmdbsrvname, "")
		thisCategoryRef = ReportRunPar.load("categoryref", reportrunref, nmdbsrvname, "")
		thisPriorityRef = ReportRunPar.load("priorityref", reportrunref, nmdbsrvname, "")
		thisDepartmentRef = ReportRunPar.load("departmentref", reportrunref, nmdbsrvname, "")
		thisCustomerGroupRef = ReportRunPar.load("customergroupref", reportrunref, nmdbsrvname, "")
		thisTaskTypeRef = ReportRunPar.load("tasktyperef", reportrunref, nmdbsrvname, "")

        ' The inner UNION, the window and the filters match getCategorySQL exactly. Only
        ' categoryname is left out of the outer select, group by and order by.
        thisString = "select datename(year, calltime) as Year, datename(month, calltime) as month, datepart(month, calltime) as monthint, datename(weekday, calltime) as weekday_R, datepart(weekday, calltime) as weekdayint_R, datename(weekday, calltime) as weekdayC, datepart(weekday, calltime) as weekdayint_C, datepart(hour, calltime) as hour, count(starttime) as Started, " _
            & " count(endtime) as Closed " _
            & "   from ( " _
            & "select t.id, t.projectref, t.companyref, t.costcenterref, t.locationref, t.categoryref, t.priorityref, t.departmentref, t.tasktyperef, " _
            & "c.name as categoryname, t.starttime as calltime, t.starttime as starttime, NULL as endtime " _
            & "from ermsccube t inner join ermsccategory c on c.id=t.categoryref " _
            & "where not t.starttime is null " _
            & "union " _
            & "select t.id, t.projectref, t.companyref, t.costcenterref, t.locationref, t.categoryref, t.priorityref, t.departmentref, t.tasktyperef, " _
            & "c.name as categoryname, t.endtime as calltime, NULL as starttime, t.endtime as endtime " _
            & "from ermsccube t inner join ermsccategory c on c.id=t.categoryref " _
            & "where stateref in (" & thisClosedStates & ") " _
            & ") as reporttime " _
            & "where calltime >= '" & thisStartTime & "' " _
            & "and calltime < '" & thisEndTime & "' "

		' Same rule: "0" skips a filter, and any other value goes through getIdList.
		If thisProjectRef <> "0" Then
			thisString = thisString & "AND projectref IN (" & getIdList(thisProjectRef) & ") "
		End If
		If thisCompanyRef <> "0" Then
			thisString = thisString & "AND companyref IN (" & getIdList(thisCompanyRef) & ") "
		End If
		If thisCostCenterRef <> "0" Then
			thisString = thisString & "AND costcenterref IN (" & getIdList(thisCostCenterRef) & ") "
		End If
		If thisLocationRef <> "0" Then
			thisString = thisString & "AND locationref IN (" & getIdList(thisLocationRef) & ") "
		End If
		If thisCategoryRef <> "0" Then
			thisString = thisString & "AND categoryref IN (" & getIdList(thisCategoryRef) & ") "
		End If
		If thisPriorityRef <> "0" Then
			thisString = thisString & "AND priorityref IN (" & getIdList(thisPriorityRef) & ") "
		End If
		If thisDepartmentRef <> "0" Then
			thisString = thisString & "AND departmentref IN (" & getIdList(thisDepartmentRef) & ") "
		End If
		If thisCustomerGroupRef <> "0" Then
			thisString = thisString & "AND companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & getIdList(thisCustomerGroupRef) & ")) "
		End If
		If thisTaskTypeRef <> "0" Then
			thisString = thisString & "AND tasktyperef IN (" & getIdList(thisTaskTypeRef) & ") "
		End If
		' Grouping has no category, so each row is one year, month, weekday and hour combination.
		thisString = thisString & " group by datename(year, calltime),datepart(month, calltime), datename(month, calltime), datename(weekday, calltime), datepart(weekday, calltime), datepart(hour, calltime) "
		thisString = thisString & " order by datename(year, calltime),datepart(month, calltime), datename(month, calltime), datename(weekday, calltime), datepart(weekday, calltime), datepart(hour, calltime)"
		objLogFile.debugLog(thisString, 0, "SCServiceRequestsTimeSeries", "SCServiceRequestsTimeSeries.getSQL(" & reportrunref & ")", 0)
		Return thisString
	End Function


End Class
