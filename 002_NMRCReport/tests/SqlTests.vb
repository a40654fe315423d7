Imports NMRCReport
Imports Xunit

''' <summary>
''' The SQL that the reports' datasets run, built from a run's parameters. Every run here covers
''' November 2026 (06:30 to 07:00) with no filters unless a test sets one; states 5 and 6 are the
''' closed relevant ones.
''' </summary>
Public Class SqlTests
    Inherits DataTest

    ''' <summary>
    ''' Object and property ids passed to Store for the records these SQL tests need.
    ''' </summary>
    Private Const O_ERMCOMPANY = 9485, O_ERMCATEGORY = 9521, O_ERMSTATE = 9647
    Private Const ERM_P_CLASSID = 10175, ERM_P_STATEID = 10244, P_FULLNAME = 10502, ERM_P_UNIT = 1613, ERM_P_DISPLAYNAME = 10082
    Private Const O_ERMDIMENSIONRATIO = 9844, O_ERMDIMENSIONRATIOREPORT = 9845, O_ERMUNIT = 9846, ERM_P_FILTERNAME = 10662
    Private Const ERM_P_COLFILTER = 10663, ERM_P_DIMENSIONRATIOREF = 10664, ERM_P_SI = 10665, ERM_P_SIDIFF = 10666
    Private Const ERM_P_LEFTJOIN = 10667, ERM_P_COLUMN = 10668
    ''' <summary>
    ''' Dates appear without zero padding. The upper bound always carries the "scc." prefix, while
    ''' callers decide whether the lower bound gets it.
    ''' </summary>
    Private Const Period = "starttime >= '2026-11-1 6:30' AND scc.starttime < '2026-12-1 7:0'"
    ''' <summary>
    ''' Run ids start at 101 and increase with each Run call. xUnit builds a fresh instance for each
    ''' test, so every test starts again at 101.
    ''' </summary>
    Private m_run As Integer = 100

    Public Sub New()
        Store(O_ERMSTATE, ERM_P_STATEID, 5, ERM_P_CLASSID, 1)
        Store(O_ERMSTATE, ERM_P_STATEID, 6, ERM_P_CLASSID, 2)
        Store(O_ERMSTATE, ERM_P_STATEID, 7, ERM_P_CLASSID, 3)
    End Sub

    ''' <summary>Stores the parameters (name, value, ...) of a new run over the defaults and returns its id.</summary>
    Private Function Run(ByVal ParamArray pairs() As String) As Integer
        m_run += 1
        ' The defaults cover November 2026, and every filter is "0". The assertions below show
        ' that "0" produces no IN clause.
        Dim values As New Dictionary(Of String, String) From {{"starttime", "2026-11-01 06:30:00"}, {"endtime", "2026-12-01 07:00:00"}}
        For Each name In {"projectref", "companyref", "costcenterref", "locationref", "categoryref", "priorityref", "departmentref", "customergroupref", "tasktyperef", "ermgroupref"}
            values(name) = "0"
        Next
        ' Pairs are read as name, value. A later pair overwrites an earlier one or a default of
        ' the same name.
        For i = 0 To pairs.Length - 1 Step 2
            values(pairs(i)) = pairs(i + 1)
        Next
        For Each pair In values
            ReportRunPar.insert(pair.Key, pair.Value, m_run)
        Next
        Return m_run
    End Function

    Private Shared Sub AssertHas(ByVal query As String, ByVal ParamArray parts() As String)
        For Each part In parts
            Assert.Contains(part, query)
        Next
    End Sub

    <Fact>
    Public Sub ServiceRequestDatasetsTakeThePeriodTheTaskTypesAndTheClosedStates()
        ' "3,x4" comes out as "3,4": non-digit characters inside an element are dropped.
        Dim filtered = Run("tasktyperef", "3,x4"), unfiltered = Run()
        Dim builders As Func(Of Long, String, String)() = {AddressOf SCServiceRequests.getDataSetCategorySQL, AddressOf SCServiceRequests.getDataSetCompanySQL,
            AddressOf SCServiceRequests.getDataSetProjectSQL, AddressOf SCServiceRequests.getDataSetSupporterSQL,
            AddressOf SCServiceRequests.getDataSetSupportergroupSQL, AddressOf SCServiceRequests.getDetailedSQL}
        For Each build In builders
            ' Every service-request dataset contains the scc-prefixed period, the task-type filter
            ' and the closed states.
            AssertHas(build(filtered, ""), "scc." & Period, "tasktyperef IN (3,4)", "stateref IN (5, 6)")
            Assert.DoesNotContain("tasktyperef IN", build(unfiltered, ""))
        Next
    End Sub

    <Fact>
    Public Sub SupporterDatasetGivesEachMeasureItsOwnSlotForAssignedAndUnassignedTickets()
        ' Captures, for each block, the orderby slot, the measure name and whether the block reads
        ' a joined count (tmp) or the literal "0 as".
        Dim blocks = Text.RegularExpressions.Regex.Matches(SCServiceRequests.getDataSetSupporterSQL(Run()), "SELECT (\d) as orderby, scc.taskref, 0 as stateref, '([^']*)' AS statename, (tmp|0 as)")
        Dim slots = blocks.Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value & " " & m.Groups(3).Value)
        ' Each of the four measures, in slots 1, 3, 4 and 5, appears once with tmp and once with
        ' the literal zero. Ordinal sorting keeps the expected order fixed.
        Assert.Equal({"1 Total Logged 0 as", "1 Total Logged tmp", "3 Avg. Runtime (hh:mm:ss) 0 as", "3 Avg. Runtime (hh:mm:ss) tmp",
            "4 Avg. Runtime Workinghour (hh:mm:ss) 0 as", "4 Avg. Runtime Workinghour (hh:mm:ss) tmp", "5 Processing Time (hh:mm:ss) 0 as", "5 Processing Time (hh:mm:ss) tmp"}, slots.OrderBy(Function(x) x, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub FieldsSqlListsTheGroupingsSwitchedOn()
        ' Run 7 has two flags switched on, one switched off and one whose name contains a quote.
        For Each flag In {"hd_displaycompany=1", "hd_displaycategory=0", "hd_displayproject=1", "it's=1"}
            ReportRunPar.insert(flag.Split("="c)(0), flag.Split("="c)(1), 7)
        Next
        Dim query = SCServiceRequests.getFieldsSQL(7)
        ' The names of the flags switched on go into an IN list with a leading '', and the quote
        ' in "it's" is doubled. The switched-off category flag becomes the tested value.
        AssertHas(query, "'hd_displaycategory' IN ('', 'hd_displaycompany', 'hd_displayproject', 'it''s')", "'ErmSCCompany' tablename")
    End Sub

    <Fact>
    Public Sub ByCompanyQueriesFilterOnCompaniesAndTaskTypes()
        ' "4, 9;x" keeps its spacing as "4, 9" and the ";x" part is dropped, unlike the
        ' distribution queries, which rebuild the list as "7,8".
        Dim filtered = Run("companyref", "4, 9;x", "tasktyperef", "2"), unfiltered = Run()
        Dim builders As Func(Of Long, String, String)() = {AddressOf SCServiceRequestsByCompany.getDataSetCategorySQL,
            AddressOf SCServiceRequestsByCompany.getDataSetCategorySQLDoubleCross, AddressOf SCServiceRequestsByCompany.getDataSetProjectSQLDoubleCross,
            AddressOf SCServiceRequestsByCompany.getDataSetSupporterSQLDoubleCross, AddressOf SCServiceRequestsByCompany.getDataSetGroupSQLDoubleCross}
        For Each build In builders
            ' The by-company queries use the period without the "scc." prefix on its lower bound,
            ' and the closed states appear as "IN (5, 6)".
            AssertHas(build(filtered, ""), Period, "companyref IN (4, 9) ", "tasktyperef IN (2)", "IN (5, 6)")
            Assert.DoesNotContain("companyref IN (", build(unfiltered, ""))
        Next
    End Sub

    <Fact>
    Public Sub ByCompanyDivisionQueriesFilterOnCompaniesAndTaskTypes()
        Dim filtered = Run("companyref", "1, 2x", "tasktyperef", "0")
        ' "1, 2x" becomes "1, 2", and tasktyperef "0" means no task-type filter. getSQL counts
        ' tickets outside the closed states, while getSQLAll groups by category under the company
        ' name 'ALL'.
        AssertHas(SCServiceRequestsByCompanyDivision.getSQL(filtered), "WHERE scc." & Period, "AND scc.companyref IN (1, 2) GROUP BY scc.companyref", "NOT IN (5, 6)")
        AssertHas(SCServiceRequestsByCompanyDivision.getSQLAll(filtered), "'ALL' as sqlcompanyname", "scc.companyref IN (1, 2) GROUP BY scc.categoryref", "IN (5, 6)")
        Assert.DoesNotContain("tasktyperef IN", SCServiceRequestsByCompanyDivision.getSQLAll(filtered))
        Assert.DoesNotContain("companyref IN", SCServiceRequestsByCompanyDivision.getSQL(Run()))
        ' Empty and non-numeric values must never leave an empty "IN ()" behind.
        Dim unset = Run("companyref", "", "tasktyperef", "none")
        For Each query In {SCServiceRequestsByCompanyDivision.getSQL(unset), SCServiceRequestsByCompanyDivision.getSQLAll(unset)}
            Assert.DoesNotContain("IN ()", query)
        Next
    End Sub

    <Fact>
    Public Sub DistributionQueriesNormalizeTheirIdListsAndRejectOthers()
        ' " +007, 8" is parsed element by element and rejoined as "7,8", dropping signs, leading
        ' zeros and spaces. projectref keeps its default "0" and so gets no filter.
        Dim filtered = Run("companyref", " +007, 8", "customergroupref", "3", "displaytop", "5", "hd_relevantstates", "0")
        For Each query In {SCServiceRequestsDistribution.getRequestSQL(filtered), SCServiceRequestsDistribution.getClosedSQL(filtered),
                SCServiceRequestsDistribution.getStartSQL(filtered),
                SCServiceRequestsDistribution.getDistributionSQL("ErmSCCompany.id", "ErmSCCompany.name", "scc.companyref", "ErmSCCompany", filtered),
                SCServiceRequestsDistribution.getDistributionSQLGraph("ErmSCCompany.id", "ErmSCCompany.name", "scc.companyref", "ErmSCCompany", filtered)}
            AssertHas(query, "'2026-11-1 6:30'", "'2026-12-1 7:0'", "companyref IN (7,8)", "customergroupref IN (3)")
            Assert.DoesNotContain("projectref IN", query)
        Next
        Dim snapshot = Run("displaytop", "5", "hd_relevantstates", "5, 6", "hd_displaysnapshot", "1")
        ' With the snapshot flag, displaytop becomes TOP 5 and the relevant states filter the
        ' given state column as "IN (5,6)".
        AssertHas(SCServiceRequestsDistribution.getDistributionSQLGraph("ErmSCState.id", "ErmSCState.defaultname", "ErmSCCube.stateref", "ErmSCState", snapshot), "SELECT TOP 5 ", "ErmSCCube.stateref IN (5,6)")
        ' An element that is not an integer makes the builder throw FormatException instead of
        ' returning SQL.
        Assert.Throws(Of FormatException)(Function() SCServiceRequestsDistribution.getRequestSQL(Run("projectref", "1) OR (1=1")))
    End Sub

    <Fact>
    Public Sub TimeSeriesQueriesTakeThePeriodAndTheFilters()
        ' " 3, +7" becomes "3,7". Here the closed states appear in lower case as "stateref in (5,
        ' 6)".
        Dim filtered = Run("priorityref", " 3, +7", "customergroupref", "2")
        For Each query In {SCServiceRequestsTimeSeries.getSQL(filtered), SCServiceRequestsTimeSeries.getCategorySQL(filtered)}
            AssertHas(query, "'2026-11-1 6:30'", "'2026-12-1 7:0'", "priorityref IN (3,7)", "customergroupref IN (2)", "stateref in (5, 6)")
            Assert.DoesNotContain("projectref IN", query)
        Next
    End Sub

    <Fact>
    Public Sub SCUtilsBuildsTheDistributionAndReadsStatesAndTheServiceCenterPath()
        ' The exact statement counts tickets per id and name through the join and sorts by that
        ' count, largest first.
        Assert.Equal("SELECT COUNT(ErmSCCube.taskref) AS callcount, p.id, p.name FROM ErmSCCube INNER JOIN ErmSCProject p ON p.id = ErmSCCube.projectref GROUP BY p.id, p.name ORDER BY count(ErmSCCube.taskref) DESC",
            SCUtils.getDistributionSQL("p.id", "p.name", "ErmSCCube.projectref", "ErmSCProject p"))
        Assert.Equal("5, 6", SCUtils.getClosedRelevantStates())
        ' The URL is empty until a sys_hd_path user parameter exists, and then it is returned
        ' unchanged.
        Assert.Equal("", SCUtils.getServiceCenterURL())
        Store(O_ERMUSERPAR, ERM_P_PARNAME, "sys_hd_path", ERM_P_PARVALUE, "http://helpdesk/sc")
        Assert.Equal("http://helpdesk/sc", SCUtils.getServiceCenterURL())
    End Sub

    <Fact>
    Public Sub WorkingtimeQueriesGroupByTheChosenTableAndFilter()
        ' The working-time queries use zero-padded dates. companyref filters usercompanyref,
        ' supporter table 5 groups by company, and displaytopsupporter 3 limits the counter.
        Dim filtered = Run("supportertableref", "5", "supportergrouptableref", "1", "companyref", " 12, 007", "displaytopsupporter", "3")
        For Each query In {SCWorkingtime.getSQL(filtered), SCWorkingtime.getSQL_withoutGroupingTable(filtered), SCWorkingtime.getSQL_withoutGroupingGraph(filtered),
                SCWorkingtime.getServiceRequestSQL(filtered), SCWorkingtime.getServiceRequestNonGroupingSQL(filtered)}
            AssertHas(query, "'2026-11-01 06:30:00'", "'2026-12-01 07:00:00'", "usercompanyref IN (12,7)")
            Assert.DoesNotContain("projectref IN", query)
        Next
        AssertHas(SCWorkingtime.getSQL(filtered), "SELECT 'Company' as name", "INNER JOIN ErmSCCompany co ON co.id = sccd.usercompanyref", "counter <= 3 ",
            "(SELECT	min(id)-1 as minid, groupbyref FROM ErmSCSupporterRequestCount WHERE reportrunref = " & filtered & " GROUP BY groupbyref ) t")
        ' An empty element between commas also throws FormatException.
        Assert.Throws(Of FormatException)(Function() SCWorkingtime.getSQL(Run("projectref", "1,,2")))
    End Sub

    <Fact>
    Public Sub WorkingtimeNamesTheSupporterTableBeforeTheGroupTable()
        ' A supporter table reference wins over the group table. Table 6 gives the user data
        ' names, group table 3 alone gives category, and an unknown table 9 gives three empty
        ' strings.
        Dim supporter = Run("supportertableref", "6", "supportergrouptableref", "3"), group = Run("supportergrouptableref", "3"), other = Run("supportertableref", "9")
        Assert.Equal({"ErmSCUserdata", "userdataref", "Supporter(Processor)"}, {SCWorkingtime.getTableName(supporter), SCWorkingtime.getRefName(supporter), SCWorkingtime.getAliasName(supporter)})
        Assert.Equal({"ErmSCCategory", "categoryref", "Category"}, {SCWorkingtime.getTableName(group), SCWorkingtime.getRefName(group), SCWorkingtime.getAliasName(group)})
        Assert.Equal({"", "", ""}, {SCWorkingtime.getTableName(other), SCWorkingtime.getRefName(other), SCWorkingtime.getAliasName(other)})
    End Sub

    <Fact>
    Public Sub CriteriaNameTheChosenObjects()
        ' Beta is stored before Alpha, yet the criteria list comes back in alphabetical order.
        Dim beta = Store(O_ERMCOMPANY, P_NAME, "Beta"), alpha = Store(O_ERMCOMPANY, P_NAME, "Alpha")
        Store(O_ERMCATEGORY, P_NAME, "net", P_FULLNAME, "Network / Switches")
        Dim chosen = Run("companyref", beta & ", " & alpha, "categoryref", "1", "projectref", "4711")

        ' Each name is followed by a comma, categories use their full name, and both an unset
        ' filter and an id with no record give "*".
        Assert.Equal("Alpha,Beta,", SCServiceRequestsCriteria.getCriteria("companyref", "ErmSCCompany", chosen))
        Assert.Equal("Network / Switches,", SCServiceRequestsCriteria.getCriteria("categoryref", "ErmSCCategory", chosen))
        Assert.Equal("*", SCServiceRequestsCriteria.getCriteria("priorityref", "ErmSCPriority", chosen))
        Assert.Equal("*", SCServiceRequestsCriteria.getCriteria("projectref", "ErmSCProject", chosen))
    End Sub

    <Fact>
    Public Sub MatrixTableSelectsRowsAndColumnsFromTheChosenCube()
        ' Two unit records, minutes with factor 60 and hours with factor 3600. The runtime column
        ' uses minutes, which is why the SQL divides by 60.0.
        Dim minute = Store(O_ERMUNIT, ERM_P_SI, "min", ERM_P_SIDIFF, 60)
        Store(O_ERMUNIT, ERM_P_SI, "h", ERM_P_SIDIFF, 3600)
        Dim row = Store(O_ERMDIMENSIONRATIO, ERM_P_COLUMN, "ErmSCCompany.name", ERM_P_DISPLAYNAME, "Company", ERM_P_LEFTJOIN, "LEFT JOIN ErmSCCompany ON ErmSCCompany.id = ErmSCCube.companyref")
        Dim column = Store(O_ERMDIMENSIONRATIO, ERM_P_COLUMN, "SUM(ErmSCCube.runtime)", ERM_P_DISPLAYNAME, "Runtime", ERM_P_UNIT, minute)
        Dim companies = Store(O_ERMDIMENSIONRATIO, ERM_P_FILTERNAME, "companyref", ERM_P_COLFILTER, "ErmSCCube.companyref")
        Dim references = Store(O_ERMDIMENSIONRATIO, ERM_P_PARNAME, "ticket", ERM_P_COLFILTER, "ErmSCCube.reference")
        Dim closed = Store(O_ERMDIMENSIONRATIO, ERM_P_COLUMN, "SUM(ErmSCCube.numberClosed)")
        Store(O_ERMDIMENSIONRATIOREPORT, ERM_P_DIMENSIONRATIOREF, column, ERM_P_PARENTUUID, New tgnmdblib.Uuid(Guid.Empty.ToString()))
        Store(O_ERMDIMENSIONRATIOREPORT, ERM_P_DIMENSIONRATIOREF, closed, ERM_P_PARENTUUID, New tgnmdblib.Uuid("89B6CB9A-16C3-4970-B77B-F11617E126CF"))
        ' The row becomes dimension1 with its join, and the column becomes field1. The company
        ' filter gives "in (3,4)", and the filter named by parameter "ticket" quotes each value,
        ' doubling the quote in INC'2.
        Dim chosen = Run("matrixtablerows", CStr(row), "matrixtablecolumns", CStr(column), "matrixtablefilters", companies & "," & references, "companyref", "3,4", "ticket", "INC1, INC'2")

        Assert.Equal("SELECT ErmSCCompany.name as dimension1,SUM(ErmSCCube.runtime)/60.0 as field1  FROM ErmSCCube  LEFT JOIN ErmSCCompany ON ErmSCCompany.id = ErmSCCube.companyref " &
            "WHERE (ErmSCCube.starttime >= '2026-11-01 06:30:00' AND ErmSCCube.starttime <= '2026-12-01 07:00:00' )  AND ErmSCCube.companyref in (3,4) AND ErmSCCube.reference in ('INC1', 'INC''2') ORDER BY 1",
            MatrixTable.getSQL(chosen))
        AssertHas(MatrixTable.getSQL(Run("matrixtablerows", CStr(row), "matrixtablecolumns", CStr(closed), "companyref", "0")),
            "FROM ErmSCProblemCube ", "WHERE (ErmSCProblemCube.endtime >= '2026-11-01 06:30:00' AND ErmSCProblemCube.endtime <= '2026-12-01 07:00:00' AND ErmSCProblemCube.stateref in (5, 6) )")
        ' Row 1 is headed Company and column 2 Runtime, while a second row that does not exist
        ' gets "". getUnit of column 1 gives "[h]", and passing 0 as the third argument gives "".
        Assert.Equal({"Company", "Runtime", ""}, {MatrixTable.getColHeader(chosen, 1, 1), MatrixTable.getColHeader(chosen, 1, 2), MatrixTable.getColHeader(chosen, 2, 1)})
        Assert.Equal({"[h]", ""}, {MatrixTable.getUnit(chosen, 1), MatrixTable.getUnit(chosen, 1, 0)})
    End Sub

    <Fact>
    Public Sub MatrixTableLeavesOutOpenFiltersAndTakesColumnsWithoutRows()
        Dim column = Store(O_ERMDIMENSIONRATIO, ERM_P_COLUMN, "SUM(ErmSCCube.runtime)")
        Dim companies = Store(O_ERMDIMENSIONRATIO, ERM_P_FILTERNAME, "companyref", ERM_P_COLFILTER, "ErmSCCube.companyref")
        Dim references = Store(O_ERMDIMENSIONRATIO, ERM_P_PARNAME, "ticket", ERM_P_COLFILTER, "ErmSCCube.reference")
        Dim deleted = Store(O_ERMDIMENSIONRATIO, ERM_P_FILTERNAME, "dispDeletedNodes", ERM_P_COLFILTER, "ErmSCCube.deleted")
        Store(O_ERMDIMENSIONRATIOREPORT, ERM_P_DIMENSIONRATIOREF, column, ERM_P_PARENTUUID, New tgnmdblib.Uuid(Guid.Empty.ToString()))
        ' "*" and "0" leave their filters out. dispDeletedNodes has no parameter at all and still
        ' yields "deleted in (0)".
        Dim chosen = Run("matrixtablecolumns", CStr(column), "matrixtablefilters", companies & "," & references & "," & deleted, "companyref", "*", "ticket", "0")

        ' Without rows there is no dimension alias and no join, only the column's field1.
        Assert.Equal("SELECT SUM(ErmSCCube.runtime) as field1  FROM ErmSCCube  " &
            "WHERE (ErmSCCube.starttime >= '2026-11-01 06:30:00' AND ErmSCCube.starttime <= '2026-12-01 07:00:00' )  AND ErmSCCube.deleted in (0)",
            MatrixTable.getSQL(chosen))
        Assert.Equal(0, MatrixTable.getColAggtype(chosen, 1))
    End Sub

    <Fact>
    Public Sub MatrixTableReportFilterNamesEveryChosenFilter()
        ' "3, x,05" is filtered down to the ids 3 and 5.
        ReportRunPar.insert("companyref", "3, x,05", 50)
        ReportRunPar.insert("projectref", "0", 50)
        ReportRunPar.insert("reference", "INC'1", 50)

        ' Each filter becomes a SELECT joined by union. Company ids are resolved to names, project
        ' 0 shows '*', and the reference value is quoted.
        AssertHas(MatrixTable.getReportFilter(50), "union SELECT 'Company: ' as filter, name from ermsccompany where id in (3,5)", " SELECT 'Project: ' as filter, '*' as name", "where reference in ('INC''1')")
        ' A run without filters still gets one placeholder row.
        Assert.Equal("SELECT '' as filter, '' as name", MatrixTable.getReportFilter(51))
    End Sub

    <Fact>
    Public Sub CustomReportsTakeThePeriodAndTheirFilters()
        ' The ticket list bounds sc.starttime from below and sc.endtime from above, and "12, 7;x"
        ' keeps only "12, 7".
        AssertHas(DRALERIACustomReports.getSQLTicketList(Run("projectref", "12, 7;x")), "sc.starttime >= '2026-11-1 6:30' AND sc.endtime < '2026-12-1 7:0'", "sc.projectref IN (12, 7) ")
        Assert.DoesNotContain("IN (", DRALERIACustomReports.getSQLTicketList(Run()))

        ' The negative element survives as "-4", while categoryref "00" counts as zero and adds no
        ' filter.
        Dim filtered = Run("projectref", " 3, -04", "categoryref", "00", "threshold1", "2", "threshold2", " 5.5")
        For Each query In {DRAVOFENCustomReports.getSQLTermintreue(filtered), DRAVOFENCustomReports.getSQLNettoTicketlaufzeit(filtered),
                DRAVOFENCustomReports.getSQLErstloesungsquoten(filtered), DRAVOFENCustomReports.getSQLReklamationsquoten(filtered),
                DRAVOFENCustomReports.getSQLSupportLevel(filtered, 1), DRAVOFENCustomReports.getSQLDetailedCapacity(filtered),
                DRAVOFENCustomReports.getSQLBruttoTicketlaufzeit(filtered), DRAVOFENCustomReports.getSQLStatistic(filtered, "c.runtime"),
                DRAVOFENCustomReports.getSQLStatisticOpenCalls(filtered, "c.runtime")}
            AssertHas(query, "'2026-11-1 6:30'", "'2026-12-1 7:0'", "projectref IN (3,-4)")
            Assert.DoesNotContain("categoryref IN", query)
        Next
        ' Threshold 2 builds the "< 2" bucket, and thresholds 2 and 5.5 label the bucket "2 -
        ' 5.5". Runtime is divided by 86400.
        AssertHas(DRAVOFENCustomReports.getSQLStatistic(filtered, "c.runtime"), "c.runtime/ 86400 < 2 THEN '< 2'", "ELSE '2 - 5.5'", "IN(5, 6)")
        ' A threshold written as "1,5" is not accepted as a number, and getSQLStatistic throws
        ' FormatException.
        Assert.Throws(Of FormatException)(Function() DRAVOFENCustomReports.getSQLStatistic(Run("threshold1", "1,5", "threshold2", "3"), "c.runtime"))
    End Sub

    <Fact>
    Public Sub SecToTimeWritesDaysHoursMinutesAndSeconds()
        ' 90061 seconds is 86400 + 3600 + 60 + 1, which gives one day, hour, minute and second.
        Assert.Equal("01:01:01:01", DRAVOFENCustomReports.secToTime(90061))
        ' A negative duration keeps its minus sign in front of the formatted magnitude.
        Assert.Equal("-00:01:00:00", DRAVOFENCustomReports.secToTime(-3600))
        Assert.Equal("00:00:00:00", DRAVOFENCustomReports.secToTime(0))
    End Sub

    <Fact>
    Public Sub GetColorRunsThroughTwentyColoursAndStartsAgain()
        ' The colour position is shared between calls, so the test first resets it.
        ' PrintStringAndResetColor returns its argument unchanged.
        ReportBasics.PrintStringAndResetColor("")
        Dim colours = Enumerable.Range(0, 21).Select(Function(i) ReportBasics.GetColor()).ToList()
        Assert.Equal(20, colours.Take(20).Distinct().Count())
        ' The 21st call wraps back to the first of the 20 colours, and a reset also returns to
        ' that first colour.
        Assert.Equal(colours(0), colours(20))
        Assert.Equal("title", ReportBasics.PrintStringAndResetColor("title"))
        Assert.Equal(colours(0), ReportBasics.GetColor())
    End Sub
End Class
