Imports NMRCReport
Imports Xunit

Public Class NameTests
    Inherits DataTest

    ''' <summary>
    ''' Object and property ids passed to Store when the time-zone test builds its description,
    ''' select and daylight-savings records; only that test uses them.
    ''' </summary>
    Private Const O_ERMDAYLIGHTSAVINGS = 9824, O_ERMSELECT = 9547, O_ERMTDESCRIPTION = 9509
    Private Const ERM_P_TDESCRIPTIONREF = 9487, ERM_P_SELECTGROUP = 9593, ERM_P_OPTIONVALUE = 10010, ERM_P_MINOFFSET = 10613

    <Fact>
    Public Sub ReplaceReportVariablesFillsEveryVariableAndCleansOnRequest()
        Dim run = InsertRun(StoreReport())
        run.createdByUserRef = Store(O_ERMUSER, P_NAME, "admin")
        ReportRunPar.insert("reporttitle", "Weekly traffic summary", run.id)
        ReportRunPar.insert("reportlayoutprofileref", "7", run.id)
        ' Every report variable appears once here, separated by spaces, '/' and '.', so the two
        ' expected strings below show exactly what cleaning does to each separator.
        Dim text = "$REP_NAME$ $REP_ID$/$REP_TITLE$.$REP_SCHEDULED$ $REP_GEN_USER$ $REP_LAYOUTNR$"

        ' Without cleaning, the report name keeps its space but the title parameter already comes
        ' back with underscores, and an unscheduled run yields "NOTScheduled". With cleaning,
        ' spaces become underscores and the '/' and '.' disappear, so "CPU Load 42/Weekly..."
        ' turns into "CPU_Load_42Weekly...".
        Assert.Equal("CPU Load " & run.id & "/Weekly_traffic_summary.NOTScheduled admin 7", run.replaceReportVariables(text, False))
        Assert.Equal("CPU_Load_" & run.id & "Weekly_traffic_summaryNOTScheduled_admin_7", run.replaceReportVariables(text, True))
        Assert.Equal(run.runuuid.ToString(), run.replaceReportVariables("$REP_UUID$", False))
        Assert.Equal(NMRCBase.DateAndTime.utc(run.starttime), run.replaceReportVariables("$REP_START_DATE$", False))
        ' This object carries id 999, which has no reporttitle parameter, so the title falls back
        ' to "NoTitle". That shows the title is looked up by the object's current id at call time.
        Assert.Equal("NoTitle", New ReportRun(run.id) With {.id = 999}.replaceReportVariables("$REP_TITLE$", False))
    End Sub

    <Fact>
    Public Sub BuildFilenameOutTakesTheParameterThenTheSettingThenNameStartEndId()
        Dim run = InsertRun(StoreReport())
        Dim id = run.id

        run.buildFilenameOut()
        ' With neither a parameter nor a setting, the name is the report name, then start and end
        ' as compact UTC timestamps, then the run id, all joined by underscores.
        Assert.Matches("^CPU_Load_2026-11-\d\dT\d{6}Z_2026-12-\d\dT\d{6}Z_" & id & "$", run.filenameout)

        ' The RS_FILENAME setting overrides the default. Its variables are replaced and cleaned,
        ' so "file $REP_ID$" becomes "file_<id>".
        NMRCBase.Setting.Save("RS_FILENAME", "file $REP_ID$")
        run.buildFilenameOut()
        Assert.Equal("file_" & id, run.filenameout)

        ' A reportfilename run parameter takes precedence over the setting.
        ReportRunPar.insert("reportfilename", "$REP_NAME$", id)
        run.buildFilenameOut()
        Assert.Equal("CPU_Load", run.filenameout)
    End Sub

    <Fact>
    Public Sub Add2FilepathTakesTheParameterThenTheSetting()
        Dim run = InsertRun(StoreReport())
        ' With neither the reportadd2filepath parameter nor the RS_ADD_2_EXP_FOLDER setting, the
        ' extra path is empty rather than a default.
        Assert.Equal("", run.add2filepath())

        NMRCBase.Setting.Save("RS_ADD_2_EXP_FOLDER", "by id $REP_ID$")
        Assert.Equal("by_id_" & run.id, run.add2filepath())

        ReportRunPar.insert("reportadd2filepath", "$REP_NAME$", run.id)
        Assert.Equal("CPU_Load", run.add2filepath())
    End Sub

    <Fact>
    Public Sub UserLoginNamesTheCreatorOrNobody()
        Dim run As New ReportRun With {.createdByUserRef = Store(O_ERMUSER, P_NAME, "admin")}
        Assert.Equal("admin", run.userLogin)
        ' No user record exists at the next id, so the login comes back empty instead of failing.
        run.createdByUserRef += 1
        Assert.Equal("", run.userLogin)
    End Sub

    <Fact>
    Public Sub GetNameAndDescriptionComeFromTheRunsReport()
        Dim run = InsertRun(StoreReport())
        Assert.Equal("CPU Load", ReportRun.getName(run.id))
        Assert.Equal("CPU load of the servers", ReportRun.getDescription(run.id))
    End Sub

    <Fact>
    Public Sub GetTimeZoneNamesTheZoneOfTheRunsOffset()
        Dim athens = Store(O_ERMTDESCRIPTION, P_DESCRIPTION, "(UTC+02:00) Athens")
        Dim paris = Store(O_ERMTDESCRIPTION, P_DESCRIPTION, "(UTC+01:00) Paris")
        ' Only SYS_TIMEZONE entries may match. The SYS_LANGUAGE entry with the same option value
        ' 120 points at Paris, and a wrong answer would expose it if the group were ignored.
        Store(O_ERMSELECT, ERM_P_SELECTGROUP, "SYS_TIMEZONE", ERM_P_OPTIONVALUE, "60", ERM_P_TDESCRIPTIONREF, paris)
        Store(O_ERMSELECT, ERM_P_SELECTGROUP, "SYS_TIMEZONE", ERM_P_OPTIONVALUE, "120", ERM_P_TDESCRIPTIONREF, athens)
        Store(O_ERMSELECT, ERM_P_SELECTGROUP, "SYS_LANGUAGE", ERM_P_OPTIONVALUE, "120", ERM_P_TDESCRIPTIONREF, paris)
        ' A second daylight-savings record with offset 60 exists, so the lookup has to follow the
        ' record named by timezoneid rather than take any record.
        Store(O_ERMDAYLIGHTSAVINGS, ERM_P_MINOFFSET, 60)
        Dim zone = Store(O_ERMDAYLIGHTSAVINGS, ERM_P_MINOFFSET, 120)
        ' Run 5 names the record with offset 120, which leads to the SYS_TIMEZONE option 120 and
        ' so to Athens. Run 6 holds a non-numeric id and gets "ERROR".
        ReportRunPar.insert("timezoneid", CStr(zone), 5)
        ReportRunPar.insert("timezoneid", "Europe", 6)

        Assert.Equal("(UTC+02:00) Athens", ReportRun.getTimeZone(5))
        Assert.Equal("ERROR", ReportRun.getTimeZone(6))
    End Sub
End Class
