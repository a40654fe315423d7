' The start: does the part of the programs that call NMRCReport in the system (the reporting
' console writes the records, the scheduler service calls Schedule.doit) and prints what came of it.
Imports System.IO
Imports CINEMA
Imports NMRCReport

''' <summary>
''' Every record is stored before the scheduler call, and everything printed after that call is read
''' back from the database, the install folder or the report server.
''' </summary>
Module Program
    ' Property ids, as the library's files declare them.
    Const P_ID = 1, P_DELETED = 4, P_NAME = 16, P_VERSION = 1296, P_VALUE = 1312, P_STATUS = 1541
    Const P_INTERVAL = 1559, P_START = 1562, P_END = 1563
    Const ERM_P_USERREF = 9484, ERM_P_PARNAME = 9574, ERM_P_PARVALUE = 9575, ERM_P_REPORTRUNREF = 9576
    Const ERM_P_ROXNAME = 9632, ERM_P_ROXPATH = 9633, ERM_P_REPORTREF = 9635, ERM_P_REPORT = 9636
    Const ERM_P_ROIPATH = 9638, ERM_P_UUID = 9999, ERM_P_DISPLAYNAME = 10082, ERM_P_SCHEDULED = 10372
    Const ERM_P_CLASSID = 10175, ERM_P_STATEID = 10244
    Const ERM_P_SCHEDULETYPE = 10382, ERM_P_PATH = 10476, ERM_P_SUBSCRIBERREF = 10633
    Const ERM_P_RENDERFORMATREF = 10634, ERM_P_SCHEDULEDATE = 10643, ERM_P_FORMAT = 10648, ERM_P_SUFFIX = 10649
    ' Object types that CINEMA doesn't name.
    Const O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT = 9835, O_ERMRENDERFORMAT = 9841, O_ERMSUBSCRIBER = 9842

    ''' <summary>
    ''' This is one server object for the whole module: Store writes through it, and the search for
    ''' the copied run reads through it.
    ''' </summary>
    Private ReadOnly srv As tgnmdblib.Server = New NMRCBase.NMDBSrv().srv

    ''' <summary>Stores one record of the given properties (id, value, id, value, ...) and returns its id.</summary>
    Function Store(ByVal objecttype As Integer, ByVal ParamArray properties() As Object) As Integer
        Dim record As New tgnmdblib.Object With {.ObjectType = objecttype}
        ' The properties alternate between id and value, so the loop steps by 2; an odd count
        ' reads past the end and throws.
        For i = 0 To properties.Length - 1 Step 2
            record(properties(i)) = properties(i + 1)
        Next
        srv.create(record)
        ' The id is read back after create, so create is expected to fill in P_ID.
        Return record(P_ID)
    End Function

    Sub Main()
        Dim installDir As String = NMRCBase.Registry.read("InstallDir", Path.Combine(Path.GetTempPath(), "nmrc-example-install"))
        ' Setting the chosen folder as the InstallDir variable means later reads of that name get
        ' the same folder that the file listing below walks.
        Environment.SetEnvironmentVariable("InstallDir", installDir)
        Dim server As String = Path.Combine(Path.GetTempPath(), "nmrc-example-server")
        ' The server folder is rebuilt on each start, so subscriptions left by an earlier run do
        ' not show up; its Service folder and the .rdl file name match the report's ROXPATH and
        ' ROXNAME.
        If Directory.Exists(server) Then Directory.Delete(server, True)
        Directory.CreateDirectory(Path.Combine(server, "Service"))
        ' The definition declares only reportrunref, the one parameter the subscriptions pass.
        File.WriteAllText(Path.Combine(server, "Service", "RequestsByDivision.rdl"),
            "<Report><ReportParameters><ReportParameter Name=""reportrunref""/></ReportParameters></Report>")

        ' The reporting console's records.
        Store(OT.ERMSTATE, ERM_P_STATEID, 5, ERM_P_CLASSID, 1)
        Store(OT.ERMSTATE, ERM_P_STATEID, 6, ERM_P_CLASSID, 2)
        Dim pdf = Store(O_ERMRENDERFORMAT, ERM_P_FORMAT, "PDF", ERM_P_SUFFIX, ".pdf", ERM_P_DISPLAYNAME, "Acrobat (PDF)")
        Store(OT.ERMUSERPAR, ERM_P_PARNAME, "RS_SERVER", ERM_P_PARVALUE, New Uri(server).AbsoluteUri, ERM_P_USERREF, 0)
        Store(OT.ERMUSERPAR, ERM_P_PARNAME, "RS_RENDERFORMAT_SCHEDULE", ERM_P_PARVALUE, CStr(pdf), ERM_P_USERREF, 0)
        Dim report = Store(OT.ERMREPORT, P_NAME, "Requests by division", ERM_P_ROXPATH, "Service", ERM_P_ROXNAME, "RequestsByDivision",
            ERM_P_UUID, New tgnmdblib.Uuid().generate, P_VERSION, 0, P_DELETED, 0)
        ' The run covers the previous whole month, from the first of last month up to the first of
        ' this one, and is scheduled for 06:00 on the first of this month.
        Dim monthStart As Date = New Date(Today.Year, Today.Month, 1)
        Dim run = Store(OT.ERMREPORTRUN, ERM_P_REPORTREF, report, P_STATUS, -1, ERM_P_SCHEDULED, 1, ERM_P_SCHEDULETYPE, 3,
            ERM_P_SCHEDULEDATE, monthStart.AddHours(6), P_INTERVAL, "month", P_START, monthStart.AddMonths(-1), P_END, monthStart,
            ERM_P_ROIPATH, "", P_VERSION, 0, ERM_P_USERREF, 1, ERM_P_UUID, New tgnmdblib.Uuid().generate)
        ' These are name and value pairs walked two at a time, as in Store; companyref is a single
        ' value that holds a list.
        Dim parameters() As String = {"starttime", NMRCBase.DateAndTime.DBFormat(monthStart.AddMonths(-1)), "endtime", NMRCBase.DateAndTime.DBFormat(monthStart), "companyref", "1, 2", "tasktyperef", "0"}
        For i = 0 To parameters.Length - 1 Step 2
            Store(OT.ERMREPORTRUNPAR, ERM_P_REPORT, run, P_NAME, parameters(i), P_VALUE, parameters(i + 1))
        Next
        ' This subscriber has a path, which the tests show gives a file share subscription.
        Dim share = Store(O_ERMSUBSCRIBER, P_NAME, "Archive", ERM_P_PATH, Path.Combine(Path.GetTempPath(), "nmrc-example-share"))
        Store(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, ERM_P_REPORTRUNREF, run, ERM_P_SUBSCRIBERREF, share, ERM_P_RENDERFORMATREF, pdf)

        ' The scheduler's call.
        Console.WriteLine("Schedule.doit: " & New Schedule().doit())
        Console.WriteLine("Schedulerun: " & New Schedulerun().stateName())

        Dim copies As New tgnmdblib.CndFilter
        copies(P_NAME).eq("originalreportrunref")
        copies(P_VALUE).eq(run)
        ' The scheduler's copy is found through its originalreportrunref parameter, whose value is
        ' the old run's id; that parameter's ERM_P_REPORT is the new run's id. Indexing with (0)
        ' throws if no copy was made.
        Dim newRun As New ReportRun(srv.get(New tgnmdblib.GetFilter With {.ObjectType = OT.ERMREPORTRUNPAR}, copies)(0)(ERM_P_REPORT))
        Console.WriteLine("New run: id " & newRun.id & ", state " & newRun.state & ", " & newRun.starttime.ToString("yyyy-MM-dd") & " to " & newRun.endtime.ToString("yyyy-MM-dd"))
        Console.WriteLine("Files under " & installDir & ":")
        For Each written In Directory.GetFiles(installDir, "*", SearchOption.AllDirectories)
            ' Cutting the install folder's length off each path prints it relative to that folder.
            Console.WriteLine("  " & written.Substring(installDir.Length))
        Next

        Console.WriteLine("Subscriptions on the server:")
        Dim client As New RSService.ReportingService With {.Url = NMRCBase.Setting.load("RS_SERVER") & "/ReportService.asmx"}
        For Each subscription In client.ListSubscriptions("/Service/RequestsByDivision", Nothing)
            Dim settings As RSService.ExtensionSettings = Nothing, description As String = "", eventType As String = "", matchData As String = ""
            client.GetSubscriptionProperties(subscription.SubscriptionID, settings, description, Nothing, "", eventType, matchData, Nothing)
            Console.WriteLine("  " & description & ", " & settings.Extension & ": " & String.Join(", ", settings.ParameterValues.Cast(Of RSService.ParameterValue).Select(Function(p) p.Name & "=" & p.Value)))
        Next

        Console.WriteLine("SCServiceRequestsByCompanyDivision.getSQL:")
        Console.WriteLine(SCServiceRequestsByCompanyDivision.getSQL(newRun.id))
    End Sub
End Module
