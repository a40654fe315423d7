Imports NMRCReport
Imports Xunit

Public Class ReportRunParTests
    Inherits DataTest

    <Fact>
    Public Sub InsertAddsThenUpdatesTheSameName()
        Assert.True(ReportRunPar.insert("reporttitle", "First", 5))
        Assert.True(ReportRunPar.insert("reporttitle", "Second", 5))
        ReportRunPar.insert("reporttitle", "Other run", 6)

        Assert.Equal("Second", ReportRunPar.load("reporttitle", 5))
        Assert.Equal("Other run", ReportRunPar.load("reporttitle", 6))
        Assert.Single(Records(O_ERMREPORTRUNPAR, ERM_P_REPORT, 5))
    End Sub

    <Fact>
    Public Sub UpdateChangesOnlyAnExistingParameter()
        ReportRunPar.insert("starttime", "2026-11-01", 5)

        Assert.True(ReportRunPar.update("starttime", "2026-12-01", 5))
        ' update returns True for a name that does not exist but creates nothing, so loading it
        ' still gives "".
        Assert.True(ReportRunPar.update("endtime", "2026-12-31", 5))

        Assert.Equal("2026-12-01", ReportRunPar.load("starttime", 5))
        Assert.Equal("", ReportRunPar.load("endtime", 5))
    End Sub

    <Fact>
    Public Sub LoadLongGivesMinusOneForAMissingOrNonNumericValue()
        ReportRunPar.insert("timezoneid", "42", 5)
        ReportRunPar.insert("reporttitle", "abc", 5)

        Assert.Equal(42, ReportRunPar.loadLong("timezoneid", 5))
        ' Non-numeric and missing values both give -1, so callers cannot tell the two apart.
        Assert.Equal(-1, ReportRunPar.loadLong("reporttitle", 5))
        Assert.Equal(-1, ReportRunPar.loadLong("companyref", 5))
    End Sub

    <Fact>
    Public Sub CopyGivesTheNewRunEveryParameter()
        ReportRunPar.insert("starttime", "2026-11-01", 5)
        ReportRunPar.insert("endtime", "2026-12-01", 5)

        ' copy adds every parameter of run 5 to run 9 and leaves the source's values in place.
        Assert.True(ReportRunPar.copy(5, 9))

        Assert.Equal("2026-11-01", ReportRunPar.load("starttime", 9))
        Assert.Equal("2026-12-01", ReportRunPar.load("endtime", 9))
        Assert.Equal("2026-11-01", ReportRunPar.load("starttime", 5))
    End Sub

    <Fact>
    Public Sub RunZeroWithAReportUuidGivesTheTemplateValue()
        Dim uuid = "0F4C7A1E-3B2D-4C5E-8F90-1A2B3C4D5E6F"
        Dim reportref = Store(O_ERMREPORT, P_NAME, "Template", ERM_P_UUID, New tgnmdblib.Uuid(uuid), P_VERSION, 0, P_DELETED, 0)
        Store(O_ERMREPORTPAR, ERM_P_REPORTPARREF, reportref, ERM_P_PARNAME, "companyref", ERM_P_PARVALUE, "3")

        ' For run 0, a report uuid makes load read the report template's ErmReportPar value.
        ' Without the uuid there is nothing to read, and the result is "".
        Assert.Equal("3", ReportRunPar.load("companyref", 0, "", uuid))
        Assert.Equal("", ReportRunPar.load("companyref", 0))
    End Sub
End Class
