Imports NMRCReport
Imports Xunit

Public Class ReportRunTests
    Inherits DataTest

    <Fact>
    Public Sub InsertThenLoadGivesTheRunAndItsReport()
        Dim reportref = StoreReport()
        ' InsertRun's defaults give state PREPARE_DATA, a monthly interval and a start at 1 Nov
        ' 2026 06:30. load adds the name, description, file, path and topic of the linked report.
        Dim id = InsertRun(reportref).id

        Dim run As New ReportRun
        Assert.True(run.load(id))
        Assert.Equal(reportref, run.reportref)
        Assert.Equal(ReportRun.STATE_PREPARE_DATA, run.state)
        Assert.Equal("month", run.interval)
        Assert.Equal(#11/1/2026 6:30:00 AM#, run.starttime)
        Assert.Equal("CPU Load", run.name)
        Assert.Equal("CPU load of the servers", run.description)
        Assert.Equal("Report", run.filename)
        Assert.Equal("Service", run.filepath)
        Assert.Equal(2, run.reporttopicref)

        run.state = ReportRun.STATE_READY
        run.filenameout = "cpu"
        ' update writes both the state and filenameout, as the freshly loaded copy shows.
        Assert.True(run.update())
        Dim stored As New ReportRun(id)
        Assert.Equal(ReportRun.STATE_READY, stored.state)
        Assert.Equal("cpu", stored.filenameout)
    End Sub

    <Fact>
    Public Sub LoadOfAMissingRunGivesFalse()
        ' No run has id 4711, so load reports False rather than throwing.
        Assert.False(New ReportRun().load(4711))
    End Sub

    <Fact>
    Public Sub AReportIsFoundByItsUuidAndAVersion1ReportLiesUnderTheRootPath()
        ' RS_ROOTPATH is prefixed to the path of a version-1 report.
        NMRCBase.Setting.Save("RS_ROOTPATH", "Root")
        Dim uuid = "6A1E4C1B-93B4-4E39-9B1C-7C36F1A0D1AA"
        Store(O_ERMREPORT, P_NAME, "Old", ERM_P_ROXNAME, "Legacy", ERM_P_PATH, "Old", ERM_P_ROXPATH, "ignored",
            ERM_P_UUID, New tgnmdblib.Uuid(uuid), P_VERSION, 1, P_DELETED, 0)

        ' The lookup is given a lower-case uuid and still finds the record stored in upper case.
        ' The filepath is "Root/Old" from ERM_P_PATH, and ERM_P_ROXPATH is not used.
        Dim report As New Report(uuid.ToLower())
        Assert.Equal("Old", report.name)
        Assert.Equal(New Guid(uuid), report.reportuuid)
        Assert.Equal("Root/Old", report.filepath)
        Assert.Null(report.description)
        ' An unknown uuid leaves name Nothing rather than raising.
        Assert.Null(New Report("00000000-0000-0000-0000-000000000001").name)
    End Sub

    <Fact>
    Public Sub CopyMakesAnUnscheduledRunWithTheParametersAndSubscribers()
        Dim source = InsertRun(StoreReport())
        source.scheduled = 1
        source.update()
        ReportRunPar.insert("reporttitle", "Weekly", source.id)
        Store(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, ERM_P_REPORTRUNREF, source.id, ERM_P_SUBSCRIBERREF, 7, ERM_P_RENDERFORMATREF, 3)

        Dim run As New ReportRun(source.id)
        ' copy returns the new run's id and makes it unscheduled while the source keeps
        ' scheduled=1. It copies the parameters, adds originalreportrunref pointing back to the
        ' source and copies the subscriber-format records.
        Dim copy = run.copy()

        Assert.NotEqual(0, copy)
        Assert.NotEqual(source.id, copy)
        Assert.Equal(0, New ReportRun(copy).scheduled)
        Assert.Equal(1, New ReportRun(source.id).scheduled)
        Assert.Equal("Weekly", ReportRunPar.load("reporttitle", copy))
        Assert.Equal(source.id, ReportRunPar.loadLong("originalreportrunref", copy))
        Dim subscriber = Assert.Single(Records(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, ERM_P_REPORTRUNREF, copy))
        Assert.Equal(7, subscriber(ERM_P_SUBSCRIBERREF))
    End Sub

    <Fact>
    Public Sub ChangeStateWritesOnlyTheStatus()
        Dim run = InsertRun(StoreReport())
        run.filenameout = "unsaved"

        ' changeState stores only the status. The unsaved filenameout stays empty in the database,
        ' and the in-memory state is left at STATE_PREPARE_DATA.
        Assert.True(run.changeState(ReportRun.STATE_RENDER_REPORT))

        Dim stored As New ReportRun(run.id)
        Assert.Equal(ReportRun.STATE_RENDER_REPORT, stored.state)
        Assert.Equal("", stored.filenameout)
        Assert.Equal(ReportRun.STATE_PREPARE_DATA, run.state)
    End Sub
End Class
