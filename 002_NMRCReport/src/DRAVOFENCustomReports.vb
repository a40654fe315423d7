' Builds the SQL text for a family of ticket reports and gives one helper that formats second
' counts for display. Each public builder reads its run parameters through ReportRunPar.load: a
' time window, comma-separated project and category filters and, for the statistic reports, two
' day thresholds. It turns them into literals and splices them into a query over ermsccube joined
' with categories, task parameters, states or projects. The shared constructor loads the list of
' closed state ids once, and every builder that filters on state uses it. Each builder logs the
' finished SQL and returns it; no method here runs a query.
Imports System.Globalization
Imports tsReportLib
Public Class DRAVOFENCustomReports
    Const LOG_CAT As String = "NMRCReport"
    ''' <summary>
    ''' Registry reader, used only by the shared constructor to look up the database server name.
    ''' </summary>
    Shared objReg
    ''' <summary>
    ''' Server name read from the registry; it is used once, to look up the closed states, and is
    ''' kept only as shared state.
    ''' </summary>
    Shared nmdbsrvname
    ''' <summary>
    ''' Comma-separated closed state ids, pasted as-is into every "stateref in(...)" and "NOT
    ''' IN(...)" clause. It is computed once per application domain, so later changes to the state
    ''' setup are not seen until a restart.
    ''' </summary>
    Shared thisClosedStates As String

    ''' <summary>
    ''' Runs once, before the first use of any member, in this order: registry, then server name,
    ''' then closed states. If any step throws, .NET raises a TypeInitializationException and every
    ''' later call to this class fails the same way.
    ''' </summary>
    Shared Sub New()
        objReg = New NMRCBase.Registry()
        nmdbsrvname = objReg.read("nmdbsrvname", "", objReg.PATH_TGRC)
        thisClosedStates = SCUtils.getClosedRelevantStates(CStr(nmdbsrvname))
    End Sub

    ''' <summary>
    ''' Normalises a comma-separated id list so that only plain integers reach an IN clause. Each
    ''' element is trimmed, parsed as a Long with an optional sign and written back in invariant
    ''' form. For example " 12, +7,007" becomes "12,7,7". An empty string or an empty element throws
    ''' FormatException, and a value beyond the Long range throws OverflowException. A lone "0" (or
    ''' "00") comes back as "0", which the callers read as "no filter".
    ''' </summary>
    Private Shared Function numberList(ByVal value As String) As String
        Dim parts() As String = value.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            ' Trim is needed because AllowLeadingSign alone does not accept spaces around the
            ' digits.
            parts(i) = Long.Parse(parts(i).Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Checks that a threshold parses as a decimal under invariant culture: a dot decimal point,
    ''' optional sign and surrounding spaces, no thousands separators and no exponent. "2,5" or an
    ''' empty value throws FormatException. It returns the trimmed original text, not a reformatted
    ''' number, so " 2.5 " becomes "2.5" and the report label shows the number as the user entered
    ''' it.
    ''' </summary>
    Private Shared Function numberValue(ByVal value As String) As String
        Dim d As Decimal
        Dim styles As NumberStyles = NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint
        If Not Decimal.TryParse(value, styles, CultureInfo.InvariantCulture, d) Then
            Throw New FormatException("Invalid numeric report parameter: " & value)
        End If
        Return value.Trim()
    End Function


    ''' <summary>
    ''' Due-date adherence report: closed tickets whose end time falls in [starttime, endtime), with
    ''' due date, delivery date and the delivery delay in days, split by sign. Each delay is also
    ''' multiplied by 86400 to give seconds, the unit secToTime takes.
    ''' </summary>
    Public Shared Function getSQLTermintreue(reportrunref As Long) As String
        'Termintreue
        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        ' CDate parses the stored value with the current culture and throws if it is not a date,
        ' so an unreadable start or end parameter aborts the build.
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        ' Rebuilds the value as year-month-day hour:minute. Seconds are dropped, and month, day,
        ' hour and minute are not zero-padded, so the string relies on the database server to
        ' parse the unpadded form.
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        ' Both filters go through numberList, so a missing or empty parameter throws rather than
        ' meaning "all".
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' Alias 85 joins the delay parameter only when it is non-negative, and alias 86 only when
        ' it is negative. Alias 87 joins it unconditionally, so for a task with one delay value
        ' exactly one of the plus and minus columns is filled and DeliveryDelay always holds the
        ' value. For example, a delay of -3 gives plus NULL, minus -3 and -259200 seconds. Every
        ' fragment ends with a space so that the appended AND clauses stay separate tokens.
        sqlstr = "select c.starttime, c.projectref, c.solutioncategoryref, c.taskref, cat.name as category, ErmSCTaskpar83.parvalue as 'DueDate', " &
                  "ErmSCTaskpar84.parvalue as 'DeliveryDate', " &
                  "convert(bigint,ErmSCTaskpar85.parvalue) as 'DeliveryDelayplus', " &
                  "convert(bigint,ErmSCTaskpar86.parvalue) as 'DeliveryDelayminus', " &
                  "convert(bigint,ErmSCTaskpar87.parvalue) as 'DeliveryDelay', " &
                  "c.number, convert(bigint,ErmSCTaskpar85.parvalue)*86400 as 'DeliveryDelaySecondsplus', " &
                  "convert(bigint,ErmSCTaskpar86.parvalue)*86400 as 'DeliveryDelaySecondsminus', " &
                  "convert(bigint,ErmSCTaskpar87.parvalue)*86400 as 'DeliveryDelaySeconds' " &
                  "from ermsccube c " &
                  "INNER JOIN ermsccategory as cat on cat.id=c.solutioncategoryref " &
                   "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar83 on c.taskref=ErmSCTaskpar83.ref AND ErmSCTaskpar83.parname='DueDate' " &
                   "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar84 on c.taskref=ErmSCTaskpar84.ref AND ErmSCTaskpar84.parname='DeliveryDate' " &
              "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar85 on c.taskref=ErmSCTaskpar85.ref AND ErmSCTaskpar85.parname='DRAVOFEN_DeliveryDelay' AND convert(bigint,ErmSCTaskpar85.parvalue) >= 0 " &
                    "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar86 on c.taskref=ErmSCTaskpar86.ref AND ErmSCTaskpar86.parname='DRAVOFEN_DeliveryDelay' and convert(bigint,ErmSCTaskpar86.parvalue) < 0 " &
               "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar87 on c.taskref=ErmSCTaskpar87.ref AND ErmSCTaskpar87.parname='DRAVOFEN_DeliveryDelay' " &
                "where c.endtime >= '" & starttime & "' " &
                "and c.endtime < '" & endtime & "' " &
                "and c.stateref in(" & thisClosedStates & ") "

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            ' The value "0" is the sentinel for "all projects" or "all categories"; any other
            ' normalised list restricts the query with IN.
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        ' Orders by the DeliveryDelay alias, so within a category the tickets run from the most
        ' negative delay to the largest.
        sqlstr = sqlstr + " order by cat.name, DeliveryDelay"
        ' Logs the full SQL at debug level, tagged with the run reference, so the exact text can
        ' be checked when a report looks wrong.
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getTermintreue(" & reportrunref & ")")

        Return sqlstr
    End Function

    ''' <summary>
    ''' Net runtime report: one row per closed ticket ending in the window, with the unqualified
    ''' runtimeworkinghour column instead of the runtime used by the gross report below.
    ''' </summary>
    Public Shared Function getSQLNettoTicketlaufzeit(reportrunref As Long) As String
        'Netto Ticketlaufzeit
        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' The same window and closed-state rule as the other end-time reports; the filters and
        ' "order by" are appended after the trailing space.
        sqlstr = "select c.subject, c.reopened, c.starttime, c.projectref, c.taskref, cat.name as category, runtimeworkinghour, c.number " &
                "from ermsccube c " &
                "INNER JOIN ermsccategory as cat on cat.id=c.solutioncategoryref " &
                "where c.endtime >= '" & starttime & "' " &
                "and c.endtime < '" & endtime & "' and c.stateref in(" & thisClosedStates & ") "

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        sqlstr = sqlstr + " order by cat.name"
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLNettoTicketlaufzeit(" & reportrunref & ")")

        Return sqlstr
    End Function

    ''' <summary>
    ''' First-solution rate per category: the counts of tickets whose first-solution parameter is
    ''' 'Ja', is 'Nein' and is either of them.
    ''' </summary>
    Public Shared Function getSQLErstloesungsquoten(reportrunref As Long) As String
        'Erstlösungsquote
        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' COUNT skips NULLs, and the LEFT JOINs leave NULL when a ticket's parameter does not
        ' match. Aliases 83 and 84 therefore count 'Ja' and 'Nein'. Alias 85 joins only when one
        ' of those two matched, so with one parameter row per task, Gesamt equals Ja plus Nein.
        ' For example, 3 Ja, 2 Nein and 1 unset ticket give 3, 2, 5. Tickets without a value still
        ' keep their category row, so a category can show 0, 0, 0.
        sqlstr = "Select cat.name as category, " &
                "count(ErmSCTaskpar83.parvalue) as 'Ja', " &
                "count(ErmSCTaskpar84.parvalue) as 'Nein', " &
                "count(ErmSCTaskpar85.parvalue) as 'Gesamt' " &
               "from ermsccube c " &
               "INNER JOIN ermsccategory as cat on cat.id=c.solutioncategoryref " &
               "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar83 on c.taskref=ErmSCTaskpar83.ref AND ErmSCTaskpar83.parname='DRAVOFEN_FirstSolution' and ErmSCTaskpar83.parvalue = 'Ja' " &
               "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar84 on c.taskref=ErmSCTaskpar84.ref AND ErmSCTaskpar84.parname='DRAVOFEN_FirstSolution' and ErmSCTaskpar84.parvalue = 'Nein' " &
               "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar85 on c.taskref=ErmSCTaskpar85.ref AND ErmSCTaskpar85.parname='DRAVOFEN_FirstSolution' and (ErmSCTaskpar84.parvalue = 'Nein' or ErmSCTaskpar83.parvalue = 'Ja') " &
               "where c.endtime >= '" & starttime & "' " &
                "and c.endtime < '" & endtime & "' and c.stateref in(" & thisClosedStates & ") "

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        sqlstr = sqlstr + " group by cat.name order by cat.name"
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLErstloesungsquoten(" & reportrunref & ")")

        Return sqlstr
    End Function

    ''' <summary>
    ''' Complaint rate per category, built like the first-solution report but on the complaint
    ''' parameter.
    ''' </summary>
    Public Shared Function getSQLReklamationsquoten(reportrunref As Long) As String
        'Reklamationsquote
        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' Here alias 85 is an INNER JOIN, so tickets with neither 'Ja' nor 'Nein' are dropped
        ' before grouping. A category in which no ticket has a value does not appear at all, where
        ' the first-solution report would show zeros.
        sqlstr = "Select cat.name as category, " &
                "count(ErmSCTaskpar83.parvalue) as 'Ja', " &
                "count(ErmSCTaskpar84.parvalue) as 'Nein', " &
                "count(ErmSCTaskpar85.parvalue) as 'Gesamt' " &
                "from ermsccube c " &
                "INNER JOIN ermsccategory as cat on cat.id=c.solutioncategoryref " &
                "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar83 on c.taskref=ErmSCTaskpar83.ref AND ErmSCTaskpar83.parname='DRAVOFEN_Reclamation' and ErmSCTaskpar83.parvalue = 'Ja' " &
                "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar84 on c.taskref=ErmSCTaskpar84.ref AND ErmSCTaskpar84.parname='DRAVOFEN_Reclamation' and ErmSCTaskpar84.parvalue = 'Nein' " &
                "INNER JOIN ErmSCTaskpar as ErmSCTaskpar85 on c.taskref=ErmSCTaskpar85.ref AND ErmSCTaskpar85.parname='DRAVOFEN_Reclamation' and (ErmSCTaskpar84.parvalue = 'Nein' or ErmSCTaskpar83.parvalue = 'Ja') " &
                "where c.endtime >= '" & starttime & "' " &
                 "and c.endtime < '" & endtime & "' and c.stateref in(" & thisClosedStates & ") "

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        sqlstr = sqlstr + " group by cat.name order by cat.name"
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLReklamationsquoten(" & reportrunref & ")")

        Return sqlstr
    End Function

    ''' <summary>
    ''' Onsite versus remote service levels per ticket. type selects the window: 1 filters on ticket
    ''' start time with no state rule, and 2 filters on end time and keeps only closed tickets.
    ''' </summary>
    Public Shared Function getSQLSupportLevel(reportrunref As Long, type As Long) As String
        'Servicelevel First- und Second-Level

        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' c2 is joined only for tickets flagged onsite 'Ja' and c3 only for those flagged 'Nein',
        ' so each row fills either runtimesecondlevel or runtimefirstlevel from the cube. The
        ' INNER JOIN on alias 85 drops tickets that have neither flag.
        sqlstr = "Select c.taskref, cat.name as category, ErmSCTaskpar83.parvalue as 'secondlevel', ErmSCTaskpar84.parvalue as 'firstlevel', ErmSCTaskpar85.parvalue as 'Gesamt', " &
            "c.runtimeworkinghour as 'runtimeworkinghour' ,c2.runtimeworkinghour as 'runtimesecondlevel' ,c3.runtimeworkinghour as 'runtimefirstlevel' " &
            "from ermsccube c " &
                "INNER JOIN ermsccategory as cat on cat.id=c.solutioncategoryref " &
                "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar83 on c.taskref=ErmSCTaskpar83.ref AND ErmSCTaskpar83.parname='dravofen_onsite' and ErmSCTaskpar83.parvalue = 'Ja' " &
                "LEFT JOIN ermsccube c2 on c2.taskref = ErmSCTaskpar83.ref AND ErmSCTaskpar83.parname='dravofen_onsite' and ErmSCTaskpar83.parvalue = 'Ja' " &
                "LEFT JOIN ErmSCTaskpar as ErmSCTaskpar84 on c.taskref=ErmSCTaskpar84.ref AND ErmSCTaskpar84.parname='dravofen_onsite' and ErmSCTaskpar84.parvalue = 'Nein' " &
                "LEFT  JOIN ermsccube c3 on c3.taskref = ErmSCTaskpar84.ref AND ErmSCTaskpar84.parname='dravofen_onsite' and ErmSCTaskpar84.parvalue = 'Nein' " &
                "INNER JOIN ErmSCTaskpar as ErmSCTaskpar85 on c.taskref=ErmSCTaskpar85.ref AND ErmSCTaskpar85.parname='dravofen_onsite' and (ErmSCTaskpar84.parvalue = 'Nein' or ErmSCTaskpar83.parvalue = 'Ja')  "

        ' The WHERE clause is added only after the joins, because its time column depends on type.
        If type = 1 Then
            sqlstr = sqlstr & " where c.starttime >= '" & starttime & "' " & " and c.starttime < '" & endtime & "' "
        ElseIf type = 2 Then
            sqlstr = sqlstr & " where c.endtime >= '" & starttime & "' " & " and c.endtime < '" & endtime & "' and c.stateref in(" & thisClosedStates & ") "
        End If

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        ' No space is added before "order by" here; it relies on every earlier fragment ending
        ' with a space.
        sqlstr = sqlstr + "order by cat.name"
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLSupportLevel(" & reportrunref & ")")

        Return sqlstr
    End Function

    ''' <summary>
    ''' Formats a signed number of seconds as DD:HH:MM:SS, padding each part to at least two digits.
    ''' For example, 90061 gives 1 day (86400), then 1 hour from the remaining 3661, then 1 minute
    ''' and 1 second: "01:01:01:01". A negative value is formatted from its absolute value with a
    ''' leading "-", so -3600 gives "-00:01:00:00". Days of 100 or more show three or more digits.
    ''' </summary>
    Public Shared Function secToTime(ByVal lSec As Long) As String

      Dim lDay As Long
      Dim lHour As Long
      Dim lMinute As Long
      Dim lSecond As Long
      Dim bOverDay As Boolean = False
      Dim strDay As String
      Dim strHour As String
      Dim strMinute As String
      Dim strSecond As String

      ' Zero is returned directly, so the two branches below only handle non-zero values.
      If lSec = 0 Then
         Return("00:00:00:00")
      End If

      If lSec > 0 Then

         lSecond = lSec
           ' Integer division (\) peels off whole days, then hours, then minutes; each subtraction
           ' leaves the remainder for the next unit.
           lDay = lSecond \ (24 * 3600)
           lSecond = lSecond - lDay * 24 * 3600

           lHour = lSecond \ 3600
           lSecond = lSecond - lHour * 3600

           lMinute = lSecond \ 60
           lSecond = lSecond - lMinute * 60

         strDay = CStr(lDay)
         strHour = CStr(lHour)
         strMinute = CStr(lMinute)
         strSecond = CStr(lSecond)

         ' Padding adds one "0" only below 10, so every field has at least two digits.
         If lDay < 10 Then
            strDay = "0" & strDay
         End If
         If lHour < 10 Then
            strHour = "0" & strHour
         End If
         If lMinute < 10 Then
            strMinute = "0" & strMinute
         End If
         If lSecond < 10 Then
            strSecond = "0" & strSecond
         End If

         secToTime = strDay & ":" & strHour & ":" & strMinute & ":" & strSecond
         Return (secToTime)

      ElseIf lSec < 0 Then

         ' The sign is removed first so that the same arithmetic as the positive branch applies;
         ' the minus is added back when the result is built.
         lSec = lSec * -1

         lSecond = lSec
           lDay = lSecond \ (24 * 3600)
           lSecond = lSecond - lDay * 24 * 3600

           lHour = lSecond \ 3600
           lSecond = lSecond - lHour * 3600

           lMinute = lSecond \ 60
           lSecond = lSecond - lMinute * 60

         strDay = CStr(lDay)
         strHour = CStr(lHour)
         strMinute = CStr(lMinute)
         strSecond = CStr(lSecond)

         If lDay < 10 Then
            strDay = "0" & strDay
         End If
         If lHour < 10 Then
            strHour = "0" & strHour
         End If
         If lMinute < 10 Then
            strMinute = "0" & strMinute
         End If
         If lSecond < 10 Then
            strSecond = "0" & strSecond
         End If

         ' The function assigns to its own name and then returns that value, so the result is the
         ' same as returning the expression directly.
         secToTime = "-" & strDay & ":" & strHour & ":" & strMinute & ":" & strSecond

         Return (secToTime)
      End If
   End Function

    ''' <summary>
    ''' Overdue tickets: every ticket not in a closed state whose DueDate parameter lies before the
    ''' database server's current time, with no time window and no ordering.
    ''' </summary>
    Public Shared Function getSQLOverdueTickets(reportrunref As Long) As String
        'Überfällige Tickets
        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr, projectrefs, categoryrefs
        projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' Style 120 converts the stored text as yyyy-mm-dd hh:mi:ss, and deliverydelay is the
        ' number of seconds from the due date to now. The INNER JOIN drops tickets with no DueDate
        ' row. The WHERE fragment ends without a space, so the filters below each start with one.
        sqlstr = "select taskref, cat.name as category, ermscstate.defaultname, c.number, " &
            "ErmSCTaskpar83.parvalue as 'duedate', " &
            "datediff(s,convert(datetime, ErmSCTaskpar83.parvalue,120), getdate()) as 'deliverydelay' " &
            "from ermsccube c " &
            "INNER JOIN ermsccategory as cat on cat.id=c.solutioncategoryref " &
            "INNER JOIN ermscstate on c.stateref =ermscstate.id " &
             "INNER JOIN ErmSCTaskpar as ErmSCTaskpar83 on c.taskref=ErmSCTaskpar83.ref AND ErmSCTaskpar83.parname='DueDate' " &
            " where c.stateref not in (" & thisClosedStates & ")" &
                " and convert(datetime,ErmSCTaskpar83.parvalue,120) < getdate() and ErmSCTaskpar83.parvalue <> ''"

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            ' The filter values come from numberList like everywhere else, so the sentinel "0"
            ' again means no restriction.
            sqlstr = sqlstr & " AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            ' The same category column that is joined and shown, as in the other reports.
            sqlstr = sqlstr & " AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLOverdueTickets()")

        Return sqlstr
    End Function

    ''' <summary>
    ''' Ticket list for the total effort report: every ticket started in the window, in any state,
    ''' with its state name and state sort order.
    ''' </summary>
    Public Shared Function getSQLDetailedCapacity(reportrunref As Long) As String
        'Gesamtaufwand

        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' Filters on starttime rather than endtime, so open tickets are included.
        sqlstr = "select c.number, cat.name, st.defaultname, st.sortorder " &
                "from ermsccube c " &
                "inner join ermsccategory cat on cat.id = c.solutioncategoryref " &
                "inner join ermscstate st on st.id = c.stateref " &
                "where c.starttime >= '" & starttime & "' " &
                "and c.starttime < '" & endtime & "' "

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        sqlstr = sqlstr + " order by cat.name"
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLDetailedCapacity(" & reportrunref & ")")

        Return (sqlstr)
    End Function

    ''' <summary>
    ''' Gross runtime report: the same shape and closed-state window as the net report, but using
    ''' the runtime column.
    ''' </summary>
    Public Shared Function getSQLBruttoTicketlaufzeit(reportrunref As Long) As String
        'Brutto-Ticketlaufzeit
        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))

        ' runtime here is unqualified, so it resolves to whichever joined table has that column.
        sqlstr = "select c.subject, c.reopened, c.starttime, c.projectref, c.taskref, cat.name as category, runtime, c.number from ermsccube c " &
        "INNER JOIN ermsccategory as cat on cat.id=c.solutioncategoryref " &
              "where c.endtime >= '" & starttime & "' " &
              "and c.endtime < '" & endtime & "' and c.stateref in(" & thisClosedStates & ") "

        'filtering by projekt and/ or category
        If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        sqlstr = sqlstr + " order by cat.name"
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLBruttoTicketlaufzeit(" & reportrunref & ")")

        Return sqlstr
    End Function

    ''' <summary>
    ''' Groups closed tickets ending in the window into three runtime bands per project. runtime is
    ''' a column or expression chosen by the caller and pasted into the SQL as text. It is divided
    ''' by 86400 to give days and compared with threshold1 and threshold2.
    ''' </summary>
    Public Shared Function getSQLStatistic(reportrunref As Long, runtime As String) As String
        Dim nmrclog As New NMRCBase.LogFile
        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))
        ' numberValue rejects non-numeric thresholds. The checked text is used both as a SQL
        ' number literal and inside the band labels.
        Dim threshold1 = numberValue(CStr(ReportRunPar.load("threshold1", reportrunref, "", "")))
        Dim threshold2 = numberValue(CStr(ReportRunPar.load("threshold2", reportrunref, "", "")))

        ' With threshold1 = 2, threshold2 = 5 and a runtime of 259200 (3 days), neither "< 2" nor
        ' "> 5" holds, so the row gets "2 - 5" and sort '2'. Values exactly at a threshold also
        ' fall into the middle band. If the runtime expression is an integer type, SQL Server
        ' divides integer-wise, so 172799 seconds counts as 1 day. The sort column repeats the
        ' band as '1', '2' or '3' for ordering by the caller, since no ORDER BY is added.
        sqlstr = "SELECT p.name, " & _
                    "CASE WHEN " & runtime & "/ 86400 < " & threshold1 & _
                        " THEN '< " & threshold1 & "' " & _
                        "ELSE CASE WHEN " & runtime & "/ 86400 > " & threshold2 & " Then '> " & threshold2 & "' " & _
                             "ELSE '" & threshold1 & " - " & threshold2 & "' " & _
                        "END " & _
                    "END AS timerange, " & _
                    "CASE WHEN " & runtime & "/ 86400 < " & threshold1 & " THEN '1' " & _
                        "ELSE CASE WHEN " & runtime & "/ 86400 > " & threshold2 & " THEN '3' " & _
                        "ELSE '2' " & _
                        "END " & _
                    "END AS sort, taskref " & _
                "FROM Ermsccube c " & _
                "INNER JOIN Ermscproject p on p.id = c.projectref " & _
                "WHERE c.endtime >= '" & starttime & "' " & _
                    "AND c.endtime < '" & endtime & "' AND c.stateref IN(" & thisClosedStates & ") "

         ' Project and category filters are added after the state clause, using the same "0"
         ' sentinel.
         If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If

        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLStatistic(" & reportrunref & ", " & runtime & ")")

        Return sqlstr
    End Function

    ''' <summary>
    ''' Same banding as getSQLStatistic, but for tickets not in a closed state. The window is still
    ''' applied to endtime, so only non-closed tickets that have an end time in the window are
    ''' counted.
    ''' </summary>
    Public Shared Function getSQLStatisticOpenCalls(reportrunref As Long, runtime As String) As String
        Dim nmrclog As New NMRCBase.LogFile

        Dim sqlstr As String
        Dim starttime = ReportRunPar.load("starttime", reportrunref, "", "")
        starttime = Year(CDate(starttime)) & "-" & Month(CDate(starttime)) & "-" & Day(CDate(starttime)) & " " & Hour(CDate(starttime)) & ":" & Minute(CDate(starttime))
        Dim endtime = ReportRunPar.load("endtime", reportrunref, "", "")
        endtime = Year(CDate(endtime)) & "-" & Month(CDate(endtime)) & "-" & Day(CDate(endtime)) & " " & Hour(CDate(endtime)) & ":" & Minute(CDate(endtime))
        Dim projectrefs = numberList(CStr(ReportRunPar.load("projectref", reportrunref, "", "")))
        Dim categoryrefs = numberList(CStr(ReportRunPar.load("categoryref", reportrunref, "", "")))
        Dim threshold1 = numberValue(CStr(ReportRunPar.load("threshold1", reportrunref, "", "")))
        Dim threshold2 = numberValue(CStr(ReportRunPar.load("threshold2", reportrunref, "", "")))

        ' Apart from the method name in the log context, the only difference from getSQLStatistic
        ' is NOT IN on the closed states; a change to the banding has to be made in both places.
        sqlstr = "SELECT p.name, " & _
                    "CASE WHEN " & runtime & "/ 86400 < " & threshold1 & _
                        " THEN '< " & threshold1 & "' " & _
                        "ELSE CASE WHEN " & runtime & "/ 86400 > " & threshold2 & " Then '> " & threshold2 & "' " & _
                             "ELSE '" & threshold1 & " - " & threshold2 & "' " & _
                        "END " & _
                    "END AS timerange, " & _
                    "CASE WHEN " & runtime & "/ 86400 < " & threshold1 & " THEN '1' " & _
                        "ELSE CASE WHEN " & runtime & "/ 86400 > " & threshold2 & " THEN '3' " & _
                        "ELSE '2' " & _
                        "END " & _
                    "END AS sort, taskref " & _
                "FROM Ermsccube c " & _
                "INNER JOIN Ermscproject p on p.id = c.projectref " & _
                "WHERE c.endtime >= '" & starttime & "' " & _
                    "AND c.endtime < '" & endtime & "' AND c.stateref NOT IN(" & thisClosedStates & ") "

         If (projectrefs <> "0") Then
            sqlstr = sqlstr & "AND c.projectref IN (" & projectrefs & ") "
        End If
        If (categoryrefs <> "0") Then
            sqlstr = sqlstr & "AND c.solutioncategoryref IN (" & categoryrefs & ") "
        End If


        ' The log context includes the runtime expression, so each logged query can be matched to
        ' the runtime column that produced it.
        nmrclog.debugLog(sqlstr, 0, "DRAVOFENCustomReport", "DRAVOFENCustomReport.getSQLStatisticOpenCalls(" & reportrunref & ", " & runtime & ")")

        Return sqlstr
    End Function

End Class
