Imports NMRCReport
Imports Xunit

Public Class ScheduleTests
    Inherits DataTest

    ''' <summary>A Wednesday, one to seven days ago, at 06:00.</summary>
    Private ReadOnly Due As Date = Today.AddDays(-((Weekday(Today) - Weekday(#12/9/2026#) + 6) Mod 7) - 1).AddHours(6)

    ''' <summary>A scheduled run, due at Due and advanced monthly, as the reporting console leaves it.</summary>
    Private Function DueRun(ByVal reportref As Integer, ByVal interval As String, Optional ByVal scheduleType As Integer = 3) As Integer
        ' The start and end dates are stale values. Only their times of day, 06:30 and 07:00, show
        ' up in the periods of the copies.
        Dim run As New ReportRun With {.reportref = reportref, .interval = interval, .scheduled = 1, .scheduleType = scheduleType,
            .scheduleDate = Due, .starttime = #1/1/2026 6:30:00 AM#, .endtime = #1/2/2026 7:00:00 AM#}
        run.insert()
        ' The original is put in STATE_ERROR. The later test shows it stays there, because
        ' Schedule renders a copy and not the original.
        run.changeState(ReportRun.STATE_ERROR)
        ' Empty start and end parameters make the copy's period come from the schedule rather than
        ' from stored values.
        ReportRunPar.insert("starttime", "", run.id)
        ReportRunPar.insert("endtime", "", run.id)
        Return run.id
    End Function

    Private Function CopyOf(ByVal original As Integer) As ReportRun
        ' Finds the originalreportrunref parameter whose value is the original id and loads the
        ' run that owns it, the id being stored under ERM_P_REPORT. Single throws unless exactly
        ' one copy exists.
        Return New ReportRun(Records(O_ERMREPORTRUNPAR, P_VALUE, CStr(original)).Single(Function(p) p(P_NAME) = "originalreportrunref")(ERM_P_REPORT))
    End Function

    <Fact>
    Public Sub DoitRunsACopyOfEachDueRunForItsPeriodAndAdvancesTheSchedule()
        ' Scheduled copies are rendered in the formats listed in RS_RENDERFORMAT_SCHEDULE.
        NMRCBase.Setting.Save("RS_RENDERFORMAT_SCHEDULE", CStr(StoreFormat("PDF", ".pdf")))
        Dim reportref = StoreReport()
        Dim month = DueRun(reportref, "month"), week = DueRun(reportref, "week"), day = DueRun(reportref, "day")
        Dim monthStart = New Date(Due.Year, Due.Month, 1)

        Assert.True(New Schedule().doit())

        Dim copy = CopyOf(month)
        ' A monthly copy covers the month before Due's month. If Due is 9 Dec, it runs from 1 Nov
        ' 06:30 (390 minutes) to 1 Dec 07:00 (420 minutes).
        Assert.Equal(monthStart.AddMonths(-1).AddMinutes(390), copy.starttime)
        Assert.Equal(monthStart.AddMinutes(420), copy.endtime)
        Assert.Equal(NMRCBase.DateAndTime.DBFormat(copy.starttime), ReportRunPar.load("starttime", copy.id))
        Assert.Equal(ReportRun.STATE_READY, copy.state)
        Assert.Equal(0, copy.scheduled)
        Assert.True(IO.File.Exists(IO.Directory.GetFiles(InstallDir, copy.filenameout & ".pdf", IO.SearchOption.AllDirectories).Single()))
        ' A weekly copy runs from 9 days before Due at 06:30 to 2 days before at 07:00. A daily
        ' copy runs from the day before Due at 06:30 to Due at 07:00.
        Assert.Equal(Due.Date.AddDays(-9).AddMinutes(390), CopyOf(week).starttime)
        Assert.Equal(Due.Date.AddDays(-2).AddMinutes(420), CopyOf(week).endtime)
        Assert.Equal(Due.Date.AddDays(-1).AddMinutes(390), CopyOf(day).starttime)
        Assert.Equal(Due.Date.AddMinutes(420), CopyOf(day).endtime)

        Dim original As New ReportRun(month)
        ' The schedule date moves on by one interval, so the immediate second doit finds nothing
        ' due and returns False.
        Assert.Equal(Due.AddMonths(1), original.scheduleDate)
        Assert.Equal(ReportRun.STATE_ERROR, original.state)
        Assert.Equal(Schedulerun.READY, New Schedulerun().state)
        Assert.False(New Schedule().doit())
    End Sub

    <Fact>
    Public Sub ARunWhoseScheduleDateCannotAdvanceFailsWithoutRendering()
        NMRCBase.Setting.Save("RS_RENDERFORMAT_SCHEDULE", CStr(StoreFormat("PDF", ".pdf")))
        ' Schedule type 9 is one whose date cannot be advanced.
        Dim stuck = DueRun(StoreReport(), "month", 9)

        Assert.False(New Schedule().doit())

        ' The date stays at Due, the overall state becomes ERROROCCURRED and no PDF is rendered.
        Assert.Equal(Due, New ReportRun(stuck).scheduleDate)
        Assert.Equal(Schedulerun.ERROROCCURRED, New Schedulerun().state)
        Assert.Empty(IO.Directory.GetFiles(InstallDir, "*.pdf", IO.SearchOption.AllDirectories))
    End Sub

    <Fact>
    Public Sub DoitWithNothingDueWritesNoState()
        Dim run = InsertRun(StoreReport())
        ' An unscheduled run is never due. doit returns False, no READY record is written, and a
        ' fresh Schedulerun reads ERROROCCURRED.
        Assert.False(New Schedule().doit())
        Assert.Empty(Records(O_ERMSCHEDULERUN, P_STATUS, Schedulerun.READY))
        Assert.Equal(Schedulerun.ERROROCCURRED, New Schedulerun().state)
    End Sub

    <Fact>
    Public Sub StateNameNamesEachState()
        Dim state As New Schedulerun
        Assert.Equal("An error occurred during report generation!", state.stateName(Schedulerun.ERROROCCURRED))
        Assert.Equal("Ok", state.stateName(Schedulerun.READY))
        Assert.Equal("Report generation in progress!", state.stateName(Schedulerun.INPROGRESS))
        ' An undefined state code gets the fallback text instead of an exception.
        Assert.Equal("An error occurred! State not defined!", state.stateName(7))
    End Sub
End Class
