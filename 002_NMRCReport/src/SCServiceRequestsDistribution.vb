Option Strict Off
Option Explicit On


''' <summary>
''' Builds SQL text for the service request distribution report. Each method reads the period and
''' filter lists for reportrunref through ReportRunPar.Load and applies the same filter rules.
''' </summary>
Public Class SCServiceRequestsDistribution
  Private Const LOG_CAT = "NMRCReport"

  ''' <summary>
  ''' Normalizes a comma-separated id list before it is placed in an IN clause. After this, "00" or
  ''' "+0" equals "0" in the no-filter checks of the callers.
  ''' </summary>
  Private Shared Function RefList(ByVal value As Object) As String
    ' ReportRunPar.Load returns an Object, so CStr turns a numeric value such as 12 into "12".
    ' From then on it is handled like a one-element list.
    Dim sValue As String = CStr(value)
    ' Blank or whitespace-only input is returned as it is, without parsing.
    If Trim(sValue) = "" Then Return sValue
    ' Only commas separate elements. For " 3, +05,007" the parts are " 3", " +05" and "007", and
    ' the loop below turns them into "3", "5" and "7". A doubled or trailing comma yields an empty
    ' element, which the parse rejects.
    Dim parts() As String = sValue.Split(","c)
    For i As Integer = 0 To parts.Length - 1
      ' NumberStyles.AllowLeadingSign permits no whitespace, hence the Trim. Each element is
      ' written back as a plain integer: " +007" becomes "7" and "-0" becomes "0". An element that
      ' is non-numeric, empty or decimal throws FormatException. A value outside the Long range
      ' throws OverflowException. Either way, only integers reach the SQL.
      parts(i) = Long.Parse(parts(i).Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    Next
    ' Elements are joined with a bare comma and keep their input order, so the example above gives
    ' "3,5,7". Duplicates are kept. Only a single-element list can come out equal to "0", so "0,0"
    ' stays "0,0" and is not treated as no filter by the callers.
    Return String.Join(",", parts)
  End Function
  ''' <summary>
  ''' Returns SQL giving one row per response-time bucket (sortorder 1) and one "not responsed yet"
  ''' row (sortorder 2, id 0) for requests in the period with no response timestamp.
  ''' </summary>
  Public Shared Function getRequestSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
    Dim lLogfile As New NMRCBase.LogFile
    Dim sSQL As String
    Dim vCategoryRef As Object
    Dim vCompanyRef As Object
    Dim vCostcenterRef As Object
    Dim vCustomerGroupRef As Object
    Dim vDepartmentRef As Object
    Dim vLocationRef As Object
    Dim vPriorityRef As Object
    ' Each period and filter variable is an Object. It first holds the loaded value, then the
    ' formatted or normalized string that goes into the SQL.
    Dim vStarttime As Object
    Dim vEndtime As Object
    Dim vProjectRef As Object
    Dim vTaskTypeRef As Object

    '***************************************************
    '* Specify the starttime for the report
    '***************************************************
    vStarttime = ReportRunPar.Load("starttime", reportrunref, nmdbsrvname, "")
    ' Builds a year-month-day hour:minute literal without zero padding. Seconds are dropped, so
    ' the window starts and ends on whole minutes. The end bound is exclusive (< below).
    vStarttime = CStr(Year(vStarttime)) & "-" & CStr(Month(vStarttime)) & "-" & CStr(Day(vStarttime)) & " " & CStr(Hour(vStarttime)) & ":" & CStr(Minute(vStarttime))
    ' The end bound is cut to the minute in the same way. An end time of 14:30:59 becomes "14:30",
    ' so a request starting at 14:30:10 is outside the window because the bound is exclusive.
    ' Year, Month and the other parts convert the loaded value to a date first, so a value that
    ' cannot convert makes the call throw.
    vEndtime = ReportRunPar.Load("endtime", reportrunref, nmdbsrvname, "")
    vEndtime = CStr(Year(vEndtime)) & "-" & CStr(Month(vEndtime)) & "-" & CStr(Day(vEndtime)) & " " & CStr(Hour(vEndtime)) & ":" & CStr(Minute(vEndtime))

    ' Every filter list is loaded and normalized before any SQL is built. One malformed element in
    ' any list makes the method throw, and no partial statement is returned. Each list feeds only
    ' its own condition, so the load order does not matter.
    vProjectRef = RefList(ReportRunPar.Load("projectref", reportrunref, nmdbsrvname, ""))
    vCompanyRef = RefList(ReportRunPar.Load("companyref", reportrunref, nmdbsrvname, ""))
    vCostcenterRef = RefList(ReportRunPar.Load("costcenterref", reportrunref, nmdbsrvname, ""))
    vLocationRef = RefList(ReportRunPar.Load("locationref", reportrunref, nmdbsrvname, ""))
    vCategoryRef = RefList(ReportRunPar.Load("categoryref", reportrunref, nmdbsrvname, ""))
    vPriorityRef = RefList(ReportRunPar.Load("priorityref", reportrunref, nmdbsrvname, ""))
    vDepartmentRef = RefList(ReportRunPar.Load("departmentref", reportrunref, nmdbsrvname, ""))
    vCustomerGroupRef = RefList(ReportRunPar.Load("customergroupref", reportrunref, nmdbsrvname, ""))
    vTaskTypeRef = RefList(ReportRunPar.Load("tasktyperef", reportrunref, nmdbsrvname, ""))

    ' RIGHT OUTER JOIN keeps every ErmSCResponsetime row. The period and response checks sit in
    ' the ON clause, not in a WHERE, so a bucket with no matching request still appears.
    ' count(scc.taskref) ignores the nulls of the unmatched side and reports 0 for that bucket.
    ' Moving these tests to a WHERE would drop the empty buckets.
    sSQL = "select 1 as sortorder, count(scc.taskref) as callcount, rt.id, rt.responsetimestr as callresponsetime " _
    & "FROM ErmSCCube scc " _
    & "RIGHT OUTER JOIN ErmSCResponsetime rt ON scc.responsetimeref = rt.id " _
    & "AND scc.starttime >= '" & vStarttime & "' " _
    & "AND scc.starttime < '" & vEndtime & "' " _
    & "AND scc.responsetimestamp Is Not null "

    ' "0" means the filter is not applied. Any other list restricts the column with IN. All
    ' filters are joined with AND.
    If vProjectRef <> "0" Then
      ' No WHERE has been opened in this half, so each filter appended here extends the ON clause.
      ' Like the period test, it decides which requests are counted per bucket, not which buckets
      ' are listed.
      sSQL = sSQL & "AND scc.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND scc.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND scc.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND scc.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND scc.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND scc.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      ' Keeps requests whose company belongs to any listed customer group in
      ' ermsccustomergroupcompany. When a company filter is also set, both must hold.
      sSQL = sSQL & "AND scc.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND scc.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' GROUP BY ends the first half with one row per bucket id and label. The second half has a
    ' WHERE and no GROUP BY, so its aggregate always yields exactly one row, with callcount 0 when
    ' nothing matches. UNION removes duplicate rows, but the constants sortorder 1 and 2 keep rows
    ' of the two halves from ever being equal.
    sSQL = sSQL & _
    "group by rt.id, rt.responsetimestr " & _
    "union " & _
    "select 2 as sortorder, count(scc.taskref) as callcount, 0 as id, " & _
    "'not responsed yet' as callresponsetime " & _
    "FROM ErmSCCube scc " & _
    "WHERE scc.starttime >= '" & vStarttime & "' " & _
    "AND scc.starttime < '" & vEndtime & "' " & _
    "AND scc.responsetimestamp is null "

    ' The second half repeats the same filters, so both halves count the same set of requests.
    If vProjectRef <> "0" Then
      ' Here the filters are appended to a WHERE rather than an ON clause. This half has no outer
      ' join, so the placement selects the same requests as the ON conditions of the first half.
      sSQL = sSQL & "AND scc.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND scc.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND scc.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND scc.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND scc.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND scc.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND scc.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' This ORDER BY sorts the whole union. All bucket rows come first, ordered by bucket id, and
    ' the not-responded row follows with its constant id 0.
    sSQL = sSQL & "order by sortorder, rt.id"



    ' Only the SQL text is returned; nothing here runs the query.
    getRequestSQL = sSQL

  End Function
  ''' <summary>
  ''' Returns SQL giving one row per close-time bucket for closed requests (notclosedyet = 0), plus
  ''' one "not closed yet" row (sortorder 2, id 0) for requests with notclosedyet &gt; 0.
  ''' </summary>
  Public Shared Function getClosedSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
    Dim lLogfile As New NMRCBase.LogFile
    Dim sSQL As String
    Dim vCategoryRef As Object
    Dim vCompanyRef As Object
    Dim vCostcenterRef As Object
    Dim vCustomerGroupRef As Object
    Dim vDepartmentRef As Object
    Dim vLocationRef As Object
    Dim vPriorityRef As Object
    Dim vStarttime As Object
    Dim vEndtime As Object
    Dim vProjectRef As Object
    Dim vTaskTypeRef As Object

    '***************************************************
    '* Specify the starttime for the report
    '***************************************************
    vStarttime = ReportRunPar.Load("starttime", reportrunref, nmdbsrvname, "")
    vStarttime = CStr(Year(vStarttime)) & "-" & CStr(Month(vStarttime)) & "-" & CStr(Day(vStarttime)) & " " & CStr(Hour(vStarttime)) & ":" & CStr(Minute(vStarttime))
    vEndtime = ReportRunPar.Load("endtime", reportrunref, nmdbsrvname, "")
    vEndtime = CStr(Year(vEndtime)) & "-" & CStr(Month(vEndtime)) & "-" & CStr(Day(vEndtime)) & " " & CStr(Hour(vEndtime)) & ":" & CStr(Minute(vEndtime))

    ' The filter lists are loaded and normalized as in getRequestSQL. The methods share no state,
    ' so each call reads ReportRunPar again for the same reportrunref.
    vProjectRef = RefList(ReportRunPar.Load("projectref", reportrunref, nmdbsrvname, ""))
    vCompanyRef = RefList(ReportRunPar.Load("companyref", reportrunref, nmdbsrvname, ""))
    vCostcenterRef = RefList(ReportRunPar.Load("costcenterref", reportrunref, nmdbsrvname, ""))
    vLocationRef = RefList(ReportRunPar.Load("locationref", reportrunref, nmdbsrvname, ""))
    vCategoryRef = RefList(ReportRunPar.Load("categoryref", reportrunref, nmdbsrvname, ""))
    vPriorityRef = RefList(ReportRunPar.Load("priorityref", reportrunref, nmdbsrvname, ""))
    vDepartmentRef = RefList(ReportRunPar.Load("departmentref", reportrunref, nmdbsrvname, ""))
    vCustomerGroupRef = RefList(ReportRunPar.Load("customergroupref", reportrunref, nmdbsrvname, ""))
    vTaskTypeRef = RefList(ReportRunPar.Load("tasktyperef", reportrunref, nmdbsrvname, ""))

    ' As in getRequestSQL, the right join lists every ErmSCClosetime bucket, with count 0 where no
    ' request matches. The test notclosedyet = 0 sits in the ON clause and limits the counted
    ' requests to closed ones. The second half tests notclosedyet > 0, so a request is counted in
    ' at most one of the two halves.
    sSQL = "select 1 as sortorder, count(scc.taskref) as callcount, ct.id, ct.closetimestr as callclosetime " _
    & "FROM ErmSCCube scc " _
    & "RIGHT OUTER JOIN ErmSCClosetime ct ON scc.closetimeref = ct.id " _
    & "AND scc.starttime >= '" & vStarttime & "' " _
    & "AND scc.starttime < '" & vEndtime & "' " _
    & "AND scc.notclosedyet = 0 "

    ' These filters extend the ON clause. They narrow the counted requests without removing empty
    ' close-time buckets.
    If vProjectRef <> "0" Then
      sSQL = sSQL & "AND scc.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND scc.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND scc.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND scc.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND scc.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND scc.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND scc.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' The not-closed half opens its own WHERE with the period only. It has no GROUP BY, so it
    ' returns a single row with id 0 and the fixed label.
    sSQL = sSQL & _
    "group by ct.id, ct.closetimestr " & _
    "union " & _
    "select 2 as sortorder, count(scc.taskref) as callcount, " & _
    "0 as id, 'not closed yet' as callclosetime " & _
    "FROM ErmSCCube scc " & _
    "WHERE scc.starttime >= '" & vStarttime & "' " & _
    "AND scc.starttime < '" & vEndtime & "' "

    If vProjectRef <> "0" Then
      ' These filters narrow the requests counted in the not-closed row in the same way as in the
      ' first half, so the two halves cover the same scope.
      sSQL = sSQL & "AND scc.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND scc.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND scc.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND scc.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND scc.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND scc.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND scc.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' The not-closed test is appended after the run filters. AND order does not change the result,
    ' but the test must come before ORDER BY, which closes the union.
    sSQL = sSQL & "AND scc.notclosedyet > 0 order by sortorder, ct.id"


    getClosedSQL = sSQL

  End Function
  ''' <summary>
  ''' Returns SQL giving one row per start time slot, counting requests started in the period and
  ''' ordered by slot id.
  ''' </summary>
  Public Shared Function getStartSQL(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
    Dim lLogfile As New NMRCBase.LogFile
    Dim sSQL As String
    Dim vCategoryRef As Object
    Dim vCompanyRef As Object
    Dim vCostcenterRef As Object
    Dim vCustomerGroupRef As Object
    Dim vDepartmentRef As Object
    Dim vLocationRef As Object
    Dim vPriorityRef As Object
    Dim vStarttime As Object
    Dim vEndtime As Object
    Dim vProjectRef As Object
    Dim vTaskTypeRef As Object

    '***************************************************
    '* Specify the starttime for the report
    '***************************************************
    vStarttime = ReportRunPar.Load("starttime", reportrunref, nmdbsrvname, "")
    vStarttime = CStr(Year(vStarttime)) & "-" & CStr(Month(vStarttime)) & "-" & CStr(Day(vStarttime)) & " " & CStr(Hour(vStarttime)) & ":" & CStr(Minute(vStarttime))
    vEndtime = ReportRunPar.Load("endtime", reportrunref, nmdbsrvname, "")
    vEndtime = CStr(Year(vEndtime)) & "-" & CStr(Month(vEndtime)) & "-" & CStr(Day(vEndtime)) & " " & CStr(Hour(vEndtime)) & ":" & CStr(Minute(vEndtime))

    vProjectRef = RefList(ReportRunPar.Load("projectref", reportrunref, nmdbsrvname, ""))
    vCompanyRef = RefList(ReportRunPar.Load("companyref", reportrunref, nmdbsrvname, ""))
    vCostcenterRef = RefList(ReportRunPar.Load("costcenterref", reportrunref, nmdbsrvname, ""))
    vLocationRef = RefList(ReportRunPar.Load("locationref", reportrunref, nmdbsrvname, ""))
    vCategoryRef = RefList(ReportRunPar.Load("categoryref", reportrunref, nmdbsrvname, ""))
    vPriorityRef = RefList(ReportRunPar.Load("priorityref", reportrunref, nmdbsrvname, ""))
    vDepartmentRef = RefList(ReportRunPar.Load("departmentref", reportrunref, nmdbsrvname, ""))
    vCustomerGroupRef = RefList(ReportRunPar.Load("customergroupref", reportrunref, nmdbsrvname, ""))
    vTaskTypeRef = RefList(ReportRunPar.Load("tasktyperef", reportrunref, nmdbsrvname, ""))

    ' A single select with no union returns one row per ErmSCStarttime slot. The right join keeps
    ' its period and filters in the ON clause, so slots with no requests stay in the result with
    ' count 0. A request is placed in a slot by its starttimeref, while the period test uses its
    ' starttime.
    sSQL = "select count(scc.taskref) as callcount, st.id, st.intervalstr as callstarttime " & _
    "FROM ErmSCCube scc " & _
    "RIGHT OUTER JOIN ErmSCStarttime st ON scc.starttimeref = st.id " & _
    "AND scc.starttime >= '" & vStarttime & "' " & _
    "AND scc.starttime < '" & vEndtime & "' "

    ' The filters extend the ON clause, as in the other bucket queries, so they never remove a
    ' slot row.
    If vProjectRef <> "0" Then
      sSQL = sSQL & "AND scc.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND scc.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND scc.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND scc.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND scc.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND scc.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND scc.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND scc.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' There is no sortorder column here; rows are ordered by slot id only.
    sSQL = sSQL & "group by st.id, st.intervalstr order by st.id"


    getStartSQL = sSQL

  End Function

  ''' <summary>
  ''' ref, name, cuberef and table are placed into the SQL text as they are. They must be column and
  ''' table expressions that are valid for ErmSCCube LEFT JOIN table, and name must be groupable.
  ''' Cube rows without a match have a null id and the name NOT ASSIGNED, and they group into one
  ''' row. Rows come out ordered by count, descending.
  ''' </summary>
  Public Shared Function getDistributionSQL(ByVal [ref] As Object, ByVal name As Object, ByVal cuberef As Object, table As Object, ByVal reportrunref As Object, Optional ByVal nmdbsrvname As Object = "") As String
    Dim lLogfile As New NMRCBase.LogFile
    Dim sSQL As String
    Dim vCategoryRef As Object
    Dim vCompanyRef As Object
    Dim vCostcenterRef As Object
    Dim vCustomerGroupRef As Object
    Dim vDepartmentRef As Object
    Dim vLocationRef As Object
    Dim vPriorityRef As Object
    Dim vStarttime As Object
    Dim vEndtime As Object
    Dim vProjectRef As Object
    Dim vTaskTypeRef As Object
    Dim vRelevantStates As String
    Dim vDisplaySnapshot As Object

    '***************************************************
    '* Specify the starttime for the report
    '***************************************************
    vStarttime = ReportRunPar.Load("starttime", reportrunref, nmdbsrvname, "")
    vStarttime = CStr(Year(vStarttime)) & "-" & CStr(Month(vStarttime)) & "-" & CStr(Day(vStarttime)) & " " & CStr(Hour(vStarttime)) & ":" & CStr(Minute(vStarttime))
    vEndtime = ReportRunPar.Load("endtime", reportrunref, nmdbsrvname, "")
    vEndtime = CStr(Year(vEndtime)) & "-" & CStr(Month(vEndtime)) & "-" & CStr(Day(vEndtime)) & " " & CStr(Hour(vEndtime)) & ":" & CStr(Minute(vEndtime))

    vProjectRef = RefList(ReportRunPar.Load("projectref", reportrunref, nmdbsrvname, ""))
    vCompanyRef = RefList(ReportRunPar.Load("companyref", reportrunref, nmdbsrvname, ""))
    vCostcenterRef = RefList(ReportRunPar.Load("costcenterref", reportrunref, nmdbsrvname, ""))
    vLocationRef = RefList(ReportRunPar.Load("locationref", reportrunref, nmdbsrvname, ""))
    vCategoryRef = RefList(ReportRunPar.Load("categoryref", reportrunref, nmdbsrvname, ""))
    vPriorityRef = RefList(ReportRunPar.Load("priorityref", reportrunref, nmdbsrvname, ""))
    vDepartmentRef = RefList(ReportRunPar.Load("departmentref", reportrunref, nmdbsrvname, ""))
    vCustomerGroupRef = RefList(ReportRunPar.Load("customergroupref", reportrunref, nmdbsrvname, ""))
    vTaskTypeRef = RefList(ReportRunPar.Load("tasktyperef", reportrunref, nmdbsrvname, ""))
    ' hd_relevantstates is a list of state ids and goes through RefList like the filters, so "00"
    ' also counts as "0" for the state test. hd_displaysnapshot is kept as loaded and compared
    ' with "0" without being normalized.
    vRelevantStates = RefList(ReportRunPar.Load("hd_relevantstates", reportrunref, nmdbsrvname, ""))
    vDisplaySnapshot = ReportRunPar.Load("hd_displaysnapshot", reportrunref, nmdbsrvname, "")

    ' Unlike the bucket queries, the cube is the left side of the join and the period sits in a
    ' WHERE. Only attribute values that have at least one request in the period and filters come
    ' back; values with no requests do not appear with 0. With table "ErmSCState", for example,
    ' ref names a column of ErmSCState and cuberef names the matching column of ErmSCCube.
    sSQL = "SELECT COUNT(ErmSCCube.taskref) AS callcount, " & [ref] & " as id, " & _
          "ISNULL(" & name & ", 'NOT ASSIGNED') as name " & _
          "FROM ErmSCCube " & _
          "LEFT JOIN " & table & " ON " & [ref] & " = " & cuberef & " " & _
          "WHERE ErmSCCube.starttime >= '" & vStarttime & "' " & _
          "AND ErmSCCube.starttime < '" & vEndtime & "' "

    ' The state filter applies only when table is "ErmSCState" and neither hd_relevantstates nor
    ' hd_displaysnapshot is "0". And, unlike AndAlso, evaluates all three comparisons.
    If table = "ErmSCState" And vRelevantStates <> "0" And vDisplaySnapshot <> "0" Then
      sSQL += "AND ErmSCCube.stateref IN (" & vRelevantStates & ") "
    End If

    ' Every filter from here on is part of the WHERE, so it removes cube rows before they are
    ' grouped.
    If vProjectRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' GROUP BY uses the raw name, while the select shows ISNULL(name, 'NOT ASSIGNED'). The select
    ' expression is built only from a grouped column, so all unmatched rows fall into the single
    ' NOT ASSIGNED group. Rows with equal counts have no defined order among themselves.
    sSQL += "GROUP BY " & [ref] & ", " & name & " " & _
    "ORDER BY count(ErmSCCube.taskref) DESC"

    getDistributionSQL = sSQL

  End Function

  ''' <summary>
  ''' Returns the top N values of a chosen attribute by request count (sortorder 1), plus one Other
  ''' row (sortorder 2, id 0) that counts the remaining requests in the same period and filters. N
  ''' comes from displaytop.
  ''' </summary>
  Public Shared Function getDistributionSQLGraph(ByVal [ref] As Object, ByVal name As Object, ByVal cuberef As Object, table As Object, ByVal reportrunref As Object, Optional ByVal nmdbsrvname As Object = "") As String
    Dim lLogfile As New NMRCBase.LogFile
    Dim sSQL As String
    Dim vCategoryRef As Object
    Dim vCompanyRef As Object
    Dim vCostcenterRef As Object
    Dim vCustomerGroupRef As Object
    Dim vDepartmentRef As Object
    Dim vLocationRef As Object
    Dim vPriorityRef As Object
    Dim vStarttime As Object
    Dim vEndtime As Object
    Dim vProjectRef As Object
    Dim vTaskTypeRef As Object
    ' vDisplayTop is used for both TOP clauses, so the rows shown and the ids that Other excludes
    ' come from the same N.
    Dim vDisplayTop As Object
    Dim vRelevantStates As String
    Dim vDisplaySnapshot As Object

    '***************************************************
    '* Specify the starttime for the report
    '***************************************************
    vStarttime = ReportRunPar.Load("starttime", reportrunref, nmdbsrvname, "")
    vStarttime = CStr(Year(vStarttime)) & "-" & CStr(Month(vStarttime)) & "-" & CStr(Day(vStarttime)) & " " & CStr(Hour(vStarttime)) & ":" & CStr(Minute(vStarttime))
    vEndtime = ReportRunPar.Load("endtime", reportrunref, nmdbsrvname, "")
    vEndtime = CStr(Year(vEndtime)) & "-" & CStr(Month(vEndtime)) & "-" & CStr(Day(vEndtime)) & " " & CStr(Hour(vEndtime)) & ":" & CStr(Minute(vEndtime))

    vProjectRef = RefList(ReportRunPar.Load("projectref", reportrunref, nmdbsrvname, ""))
    vCompanyRef = RefList(ReportRunPar.Load("companyref", reportrunref, nmdbsrvname, ""))
    vCostcenterRef = RefList(ReportRunPar.Load("costcenterref", reportrunref, nmdbsrvname, ""))
    vLocationRef = RefList(ReportRunPar.Load("locationref", reportrunref, nmdbsrvname, ""))
    vCategoryRef = RefList(ReportRunPar.Load("categoryref", reportrunref, nmdbsrvname, ""))
    vPriorityRef = RefList(ReportRunPar.Load("priorityref", reportrunref, nmdbsrvname, ""))
    vDepartmentRef = RefList(ReportRunPar.Load("departmentref", reportrunref, nmdbsrvname, ""))
    vCustomerGroupRef = RefList(ReportRunPar.Load("customergroupref", reportrunref, nmdbsrvname, ""))
    ' displaytop does not go through RefList. CInt below converts it as a number: "10" gives TOP
    ' 10, 2.5 rounds to 2, and a non-numeric value throws before any SQL is returned. With
    ' displaytop 0 the top half is empty and the NOT IN list below holds no ids.
    vDisplayTop = ReportRunPar.Load("displaytop", reportrunref, nmdbsrvname, "")
    vTaskTypeRef = RefList(ReportRunPar.Load("tasktyperef", reportrunref, nmdbsrvname, ""))
    vRelevantStates = RefList(ReportRunPar.Load("hd_relevantstates", reportrunref, nmdbsrvname, ""))
    vDisplaySnapshot = ReportRunPar.Load("hd_displaysnapshot", reportrunref, nmdbsrvname, "")

    ' The inner select is the grouping of getDistributionSQL with TOP added. SQL Server accepts
    ' its ORDER BY inside the derived table tmp only because of TOP, and that ORDER BY decides
    ' which N groups are kept. Example: with counts A=50, B=30, C=20, D=5 and displaytop 2, the
    ' rows are A and B, and Other counts 25.
    sSQL = "SELECT 1 as sortorder, callcount, id, name " & _
        "FROM ( " & _
        "SELECT TOP " & CInt(vDisplayTop) & " COUNT(ErmSCCube.taskref) AS callcount, " & [ref] & " as id, " & _
          "ISNULL(" & name & ", 'NOT ASSIGNED') as name " & _
          "FROM ErmSCCube " & _
          "LEFT JOIN " & table & " ON " & [ref] & " = " & cuberef & " " & _
          "WHERE ErmSCCube.starttime >= '" & vStarttime & "' " & _
          "AND ErmSCCube.starttime < '" & vEndtime & "' "

    ' The state test and every filter appear in all three query parts: the top rows, the NOT IN
    ' subquery and the Other select. They must stay identical, or Other would count requests under
    ' different rules than the top rows.
    If table = "ErmSCState" And vRelevantStates <> "0" And vDisplaySnapshot <> "0" Then
      sSQL += "AND ErmSCCube.stateref IN (" & vRelevantStates & ") "
    End If

    If vProjectRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' This closes the top-N derived table. The Other half repeats the same TOP query inside NOT IN
    ' to find which ids were shown. ISNULL(tmp.id, 0) turns the null id of the NOT ASSIGNED group
    ' into 0, so the NOT IN list holds no null. A null in that list would make every NOT IN test
    ' unknown, and Other would count nothing.
    sSQL += "GROUP BY " & [ref] & ", " & name & " " & _
    "ORDER BY count(ErmSCCube.taskref) DESC) tmp " & _
    "UNION " & _
    "SELECT  2 as sortorder, COUNT(ErmSCCube.taskref) AS callcount, " & _
          "0 as id, 'Other' as name " & _
          "FROM ErmSCCube " & _
          "LEFT JOIN " & table & " ON " & [ref] & " = " & cuberef & " " & _
          "WHERE " & [ref] & " NOT IN (" & _
          "SELECT ISNULL(tmp.id, 0) FROM (" & _
          "SELECT TOP " & CInt(vDisplayTop) & " COUNT(ErmSCCube.taskref) AS callcount, " & [ref] & " as id, " & _
          name & " " & _
          "FROM ErmSCCube " & _
          "LEFT JOIN " & table & " ON " & [ref] & " = " & cuberef & " " & _
          "WHERE ErmSCCube.starttime >= '" & vStarttime & "' " & _
          "AND ErmSCCube.starttime < '" & vEndtime & "' "

    ' These filters belong to the inner TOP query that picks the excluded ids. Its WHERE must
    ' match the top half exactly so that the same N groups are excluded.
    If table = "ErmSCState" And vRelevantStates <> "0" And vDisplaySnapshot <> "0" Then
      sSQL += "AND ErmSCCube.stateref IN (" & vRelevantStates & ") "
    End If

    If vProjectRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.tasktyperef IN (" & vTaskTypeRef & ") "
    End If

    ' Closes the NOT IN subquery, then adds the period to the Other select's own WHERE. The
    ' filters below bound Other to the same scope as the top-N rows.
    sSQL += "GROUP BY " & [ref] & ", " & name & " " & _
    "ORDER BY count(ErmSCCube.taskref) DESC" & _
    ") tmp " & _
    ") " & _
    "AND ErmSCCube.starttime >= '" & vStarttime & "' " & _
    "AND ErmSCCube.starttime < '" & vEndtime & "' "

    ' From here the state test and filters go into the WHERE of the Other select itself, after its
    ' period test.
    If table = "ErmSCState" And vRelevantStates <> "0" And vDisplaySnapshot <> "0" Then
      sSQL += "AND ErmSCCube.stateref IN (" & vRelevantStates & ") "
    End If

    If vProjectRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.projectref IN (" & vProjectRef & ") "
    End If

    If vCompanyRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref IN (" & vCompanyRef & ") "
    End If

    If vCostcenterRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.costcenterref IN (" & vCostcenterRef & ") "
    End If

    If vLocationRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.locationref IN (" & vLocationRef & ") "
    End If

    If vCategoryRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.categoryref IN (" & vCategoryRef & ") "
    End If
    If vPriorityRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.priorityref IN (" & vPriorityRef & ") "
    End If

    If vDepartmentRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.departmentref IN (" & vDepartmentRef & ") "
    End If

    If vCustomerGroupRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.companyref in (select companyref from ermsccustomergroupcompany where customergroupref IN (" & vCustomerGroupRef & ")) "
    End If

    If vTaskTypeRef <> "0" Then
      sSQL = sSQL & "AND ErmSCCube.tasktyperef IN (" & vTaskTypeRef & ") "
    End If
    ' HAVING applies to the Other select, which has no GROUP BY and so always yields exactly one
    ' row. HAVING drops that row when its count is 0. The final ORDER BY sorts the whole union:
    ' the top rows by count descending, then Other.
    sSQL += "HAVING COUNT(ErmSCCube.taskref) > 0 " & _
    "ORDER BY sortorder, callcount DESC"

    getDistributionSQLGraph = sSQL

  End Function

End Class
