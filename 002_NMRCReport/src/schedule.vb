' Runs one scheduling pass over scheduled report runs. It finds the runs that are due and not
' running, copies each one, gives the copy its reporting window and moves the original's schedule
' date forward. Only after every due run has been copied and advanced does it prepare data and
' render each copy, and then it creates subscription deliveries for the copies that succeeded.
' Schedulerun records the pass as new state records: in progress at the start, then ready or error
' at the end. Each step reports success as a Boolean, and doit folds these into one result.
Imports NMRCBase
Imports tgnmdblib

Public Class Schedule
    Private Const LOG_CAT As String = "NMRCReport"
    Private Const O_ERMREPORTRUN As Integer = 9489
    Private Const P_ID As Integer = 1
    Private Const P_STATUS As Integer = 1541
    Private Const ERM_P_SCHEDULED As Integer = 10372
    Private Const ERM_P_SCHEDULEDATE As Integer = 10643

    ''' <summary>
    ''' Shared by doit and maintainScheduleDate, which both query report runs through it.
    ''' </summary>
    Private m_srv As Object = New NMDBSrv("")


    ''' <summary>
    ''' Gives False when nothing is due, and then writes no state record. Gives True only when each
    ''' due run was copied, windowed, advanced, prepared and rendered, and each subscription
    ''' creation succeeded.
    ''' </summary>
    Public Function doit() As Boolean
        Try

            Dim Result As Object = True


            ' Creating Schedulerun reads the latest state record. Subscriptions are refreshed
            ' before hasSubscriber is checked further down.
            Dim lRequest As Schedulerun = New Schedulerun()
            Dim subscr As Subscription = New Subscription("")
            Call subscr.refreshSubscriptions4L()

            ' select the reportrun objects due
            Dim gfilter As GetFilter = New GetFilterClass()
            gfilter.ObjectType = O_ERMREPORTRUN
            Dim cfilter As CndFilter = New CndFilterClass()

            ' reportrun must be schedled 
            cfilter(ERM_P_SCHEDULED).eq(1)

            ' reportrun must not be running 
            cfilter(P_STATUS).eq(-1)

            'reportrun starttime is due
            cfilter(ERM_P_SCHEDULEDATE).ls(Now())

            ' A run is due when all three conditions hold: its scheduled flag is 1, its status is
            ' -1, and its schedule date is earlier than now.
            Dim lDueReportruns As Vector = m_srv.srv().get(gfilter, cfilter)

            ' do we have due reportruns???

            If lDueReportruns.size() > 0 Then
                ' set schedulerun to inprogress
                lRequest.setState(Schedulerun.INPROGRESS)

                ' Both arrays are sized to the number of due runs. Boolean elements start as
                ' False, so a run whose copy or window failed keeps a False flag.
                Dim lReportrunrefs(lDueReportruns.size() - 1) As Long
                Dim lCalcTimeSuccess(lDueReportruns.size() - 1) As Boolean


                Dim value As Object
                Dim i As Long = 0
                For Each value In lDueReportruns
                    ' The copy gets the window and is rendered, while the original keeps its
                    ' settings and only its date moves on. Because of AndAlso, calcTimes runs only
                    ' for a positive copy reference, and the date advances only after the window
                    ' was written. A failed copy therefore leaves the original due for the next
                    ' pass.
                    lReportrunrefs(i) = createNewRequest(value(P_ID))
                    If lReportrunrefs(i) > 0 AndAlso Me.calcTimes(lReportrunrefs(i)) Then
                        lCalcTimeSuccess(i) = Me.maintainScheduleDate(value(P_ID))
                    End If
                    i = i + 1
                Next

                ' Rendering starts only after every due run has been copied and advanced. A failed
                ' data preparation or render clears that run's flag.
                For i = 0 To UBound(lReportrunrefs)
                    If lCalcTimeSuccess(i) Then
                        lCalcTimeSuccess(i) = prepareData(lReportrunrefs(i)) AndAlso renderReport(lReportrunrefs(i))
                    End If
                Next

                For i = 0 To UBound(lReportrunrefs)
                    If lCalcTimeSuccess(i) AndAlso subscr.hasSubscriber(lReportrunrefs(i)) Then
                        ' A failed subscription creation makes the whole pass fail, but it does
                        ' not clear that run's flag.
                        If Not subscr.create(lReportrunrefs(i)) Then Result = False
                    End If
                Next
                ' Any run that failed at an earlier step turns the overall result into False.
                For i = 0 To UBound(lReportrunrefs)
                    If Not lCalcTimeSuccess(i) Then Result = False
                Next

                ' change state of schedulerun object
                If Result Then
                    lRequest.setState(Schedulerun.READY)
                Else
                    lRequest.setState(Schedulerun.ERROROCCURRED)
                End If

            Else
                Result = False
            End If
            Return Result

        Catch ex As Exception
            Dim lLog As LogFile = New LogFile()
            ' The in-progress record from above stays as the latest state when an exception is
            ' thrown after it was written.
            Call lLog.errorLog(ex.ToString(), LOG_CAT, "schedule.doit", 0)
            Return False
        End Try
    End Function

    '-----------------------------------------------------------
    ' maintain the scheduleDate
    ' 
    '-----------------------------------------------------------
    Public Function maintainScheduleDate(ByVal reportrunref As Long) As Boolean
        ' Re-reads this one run under the same due conditions. If it is still due, the date
        ' advances by one step and the method calls itself; it stops once the date is no longer
        ' earlier than now. Example: a daily run three days overdue is advanced three times after
        ' four queries, and the fourth query returns True. The recursion is as deep as the number
        ' of steps missed.
        Try
            Dim gfilter As GetFilter = New GetFilterClass()
            gfilter.ObjectType = O_ERMREPORTRUN
            Dim cfilter As CndFilter = New CndFilterClass()
            ' CInt throws OverflowException for ids beyond the Int32 range. That exception is
            ' logged, and the method returns False.
            cfilter(P_ID).eq(CInt(reportrunref))
            cfilter(ERM_P_SCHEDULED).eq(1)

            ' reportrun must not be running 
            cfilter(P_STATUS).eq(-1)

            'reportrun starttime is due
            cfilter(ERM_P_SCHEDULEDATE).ls(Now())

            Dim lDueReportruns As Vector = m_srv.srv().get(gfilter, cfilter)

            Dim value As Object
            If lDueReportruns.size() > 0 Then
                For Each value In lDueReportruns
                    ' A date that can't advance would keep the run due for ever.
                    If Not updateScheduledReportrun(value(P_ID)) Then Return False
                Next
                Return maintainScheduleDate(reportrunref)
            Else
                Return True
            End If
        Catch ex As Exception
            Dim lLog As LogFile = New LogFile()
            Call lLog.errorLog(ex.ToString(), LOG_CAT, "schedule.maintainScheduleDate", 0)
            Return False
        End Try
    End Function
    '-----------------------------------------------------------
    '   calculate report default time
    '-----------------------------------------------------------
    Private Function calcTimes(ByVal reportrunref As Long) As Boolean
        ' Loads the copy made by createNewRequest. The window is written onto the copy, not onto
        ' the original run.
        Dim lReportRun As ReportRun = New ReportRun(reportrunref, "")
        Dim heute As DateTime = Now()
        ' get interval
        Dim interval As Long
        Dim l_date As DateTime
        Dim l_starttime As DateTime
        Dim l_endtime As DateTime

        Dim startHour As Integer = Hour(lReportRun.starttime)
        Dim startMinute As Integer = Minute(lReportRun.starttime)
        Dim endHour As Integer = Hour(lReportRun.endtime)
        Dim endMinute As Integer = Minute(lReportRun.endtime)

        Dim lSnapshotFlag As Object = False

        ' Start is midnight one year before the schedule date. End is one year after that, which
        ' is midnight of the schedule date.
        If lReportRun.interval = "year" Then
            l_date = DateAdd(DateInterval.Day, (-Day(lReportRun.scheduleDate) + 1), lReportRun.scheduleDate)
            l_date = DateAdd(DateInterval.Month, -Month(lReportRun.scheduleDate) + 1, lReportRun.scheduleDate)
            l_date = DateAdd(DateInterval.Year, -1, lReportRun.scheduleDate)
            l_starttime = NMRCBase.DateAndTime.toMidnight(l_date)
            l_endtime = NMRCBase.DateAndTime.toMidnight(DateAdd(DateInterval.Year, 1, l_starttime))
        ElseIf lReportRun.interval = "halfyear" Then
            l_date = DateAdd(DateInterval.Day, (-Day(lReportRun.scheduleDate) + 1), lReportRun.scheduleDate)
            l_date = DateAdd(DateInterval.Month, -6, lReportRun.scheduleDate)
            l_starttime = NMRCBase.DateAndTime.toMidnight(l_date)
            l_endtime = NMRCBase.DateAndTime.toMidnight(DateAdd(DateInterval.Month, 6, l_starttime))
        ElseIf lReportRun.interval = "quarter" Then
            Select Case Month(lReportRun.scheduleDate)
                Case 1
                    interval = 0
                Case 2
                    interval = 1
                Case 3
                    interval = 2
                Case 4
                    interval = 0
                Case 5
                    interval = 1
                Case 6
                    interval = 2
                Case 7
                    interval = 0
                Case 8
                    interval = 1
                Case 9
                    interval = 2
                Case 10
                    interval = 0
                Case 11
                    interval = 1
                Case 12
                    interval = 2
            End Select

            l_date = DateAdd(DateInterval.Day, (-Day(lReportRun.scheduleDate) + 1), lReportRun.scheduleDate)
            l_date = DateAdd(DateInterval.Month, -interval, lReportRun.scheduleDate)
            l_starttime = NMRCBase.DateAndTime.toMidnight(DateAdd("q", -1, heute))
            l_endtime = NMRCBase.DateAndTime.toMidnight(DateAdd("q", 1, l_starttime))
        ElseIf lReportRun.interval = "month" Then
            ' Subtracting Day - 1 days goes to the first of the month: a date on the 17th minus 16
            ' days gives the 1st. One month earlier gives the first of the previous month, so the
            ' window is that whole calendar month.
            l_date = DateAdd(DateInterval.Day, (-Day(lReportRun.scheduleDate) + 1), lReportRun.scheduleDate)
            l_date = DateAdd("m", -1, l_date)
            l_starttime = NMRCBase.DateAndTime.toMidnight(l_date)
            l_endtime = NMRCBase.DateAndTime.toMidnight(DateAdd("m", 1, l_starttime))
        ElseIf lReportRun.interval = "week" Then
            ' With Sunday as the first day, Monday is 2, so interval is the number of days since
            ' Monday, and Sunday gives 6. Example: Thursday is 5, which gives 3 and lands on
            ' Monday. The window then runs from the previous Monday to this Monday.
            If Weekday(lReportRun.scheduleDate, FirstDayOfWeek.Sunday) >= 2 Then
                interval = Weekday(lReportRun.scheduleDate, FirstDayOfWeek.Sunday) - 2
            Else
                interval = 6
            End If
            l_date = DateAdd(DateInterval.Day, -interval, lReportRun.scheduleDate)
            l_starttime = NMRCBase.DateAndTime.toMidnight(DateAdd(DateInterval.Day, -7, l_date))
            l_endtime = NMRCBase.DateAndTime.toMidnight(l_date)
        ElseIf lReportRun.interval = "day" Then
            ' In DateAdd, "y" counts days, so this goes back one day. The window is the day before
            ' the schedule date.
            l_date = DateAdd("y", -1, lReportRun.scheduleDate)
            l_starttime = NMRCBase.DateAndTime.toMidnight(l_date)
            l_endtime = NMRCBase.DateAndTime.toMidnight(lReportRun.scheduleDate)
        ElseIf lReportRun.interval = "xday" Then
            ' Example: if the stored start and end times are 7 days apart, the window covers the 7
            ' days that end at midnight of the schedule date.
            interval = DateDiff("d", lReportRun.starttime, lReportRun.endtime)
            l_date = DateAdd("y", -interval, lReportRun.scheduleDate)
            l_starttime = NMRCBase.DateAndTime.toMidnight(l_date)
            l_endtime = NMRCBase.DateAndTime.toMidnight(lReportRun.scheduleDate)
        ElseIf lReportRun.interval = "snapshot" Then
            ' A snapshot uses the current moment for both ends and skips the time-of-day step
            ' below.
            l_starttime = heute
            l_endtime = heute
            lSnapshotFlag = True
        End If


        If Not lSnapshotFlag Then

            ' The stored time of day is added as minutes. Example: a start time of 06:30 adds
            ' 60*6+30 = 390 minutes to the start midnight.
            l_starttime = DateAdd(DateInterval.Minute, 60 * startHour + startMinute, l_starttime)
            l_endtime = DateAdd(DateInterval.Minute, 60 * endHour + endMinute, l_endtime)

        End If


        lReportRun.starttime = l_starttime
        lReportRun.endtime = l_endtime

        ' Topic 1 stores its parameters in report-date format; all other topics use the database
        ' format.
        If lReportRun.reporttopicref = 1 Then
            ReportRunPar.update("starttime", NMRCBase.DateAndTime.NMreportDate(l_starttime), reportrunref, "")
            ReportRunPar.update("endtime", NMRCBase.DateAndTime.NMreportDate(l_endtime), reportrunref, "")
        Else
            ReportRunPar.update("starttime", NMRCBase.DateAndTime.DBFormat(l_starttime), reportrunref, "")
            ReportRunPar.update("endtime", NMRCBase.DateAndTime.DBFormat(l_endtime), reportrunref, "")
        End If


        ' The result comes only from this update; the results of the parameter updates above are
        ' not checked.
        Return lReportRun.update("")

    End Function

    ''' <summary>
    ''' Steps: 1 day, 2 week, 3 month, 4 three months, 5 one hundred years, 6 year, 7 six months.
    ''' Other types leave the date unchanged and give False; otherwise the update's result.
    ''' </summary>
    Private Function updateScheduledReportrun(ByVal reportrunref As Long) As Boolean
        ' The run is loaded fresh on each call, so each recursive step in maintainScheduleDate
        ' builds on the date stored by the step before.
        Dim lReportrun As ReportRun = New ReportRun(reportrunref, "")
        If lReportrun.scheduleType = 1 Then
            lReportrun.scheduleDate = DateAdd(DateInterval.Day, 1, lReportrun.scheduleDate)
            Return lReportrun.update("")
        End If
        If lReportrun.scheduleType = 2 Then
            lReportrun.scheduleDate = DateAdd(DateInterval.Day, 7, lReportrun.scheduleDate)
            Return lReportrun.update("")
        End If
        If lReportrun.scheduleType = 3 Then
            lReportrun.scheduleDate = DateAdd(DateInterval.Month, 1, lReportrun.scheduleDate)
            Return lReportrun.update("")
        End If
        If lReportrun.scheduleType = 4 Then
            lReportrun.scheduleDate = DateAdd(DateInterval.Month, 3, lReportrun.scheduleDate)
            Return lReportrun.update("")
        End If
        If lReportrun.scheduleType = 5 Then
            lReportrun.scheduleDate = DateAdd(DateInterval.Year, 100, lReportrun.scheduleDate)
            Return lReportrun.update("")
        End If
        If lReportrun.scheduleType = 6 Then
            lReportrun.scheduleDate = DateAdd(DateInterval.Year, 1, lReportrun.scheduleDate)
            Return lReportrun.update("")
        End If
        If lReportrun.scheduleType = 7 Then
            lReportrun.scheduleDate = DateAdd(DateInterval.Month, 6, lReportrun.scheduleDate)
            Return lReportrun.update("")
        End If
        Return False
    End Function


    Private Function createNewRequest(ByVal reportrunref As Long) As Long
        Dim lReportRun As ReportRun = New ReportRun(reportrunref, "")
        ' Returns the reference of the new copy. doit treats only positive values as success.
        Return lReportRun.copy("")
    End Function

    Private Function prepareData(ByVal reportrunref As Long) As Boolean
        Dim lReportrun As ReportRun = New ReportRun(reportrunref, "")
        Dim lPrepareData As PrepareData = New PrepareData(reportrunref)
        ' The run is stored once before PrepareData runs. This update's result is ignored, and
        ' only the preparation result is returned.
        Call lReportrun.update("")
        Return lPrepareData.doit()
    End Function
    Private Function renderReport(ByVal reportrunref As Long) As Boolean
        Dim renderer As New RenderReport()
        Return renderer.doit(reportrunref, 1)
    End Function

End Class
