Imports System.IO
Imports Xunit

' One database per process: the tests must not run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts with an empty database, its own folders for the report server, the install
''' directory and the log, and a report server holding /Service/Report.
''' </summary>
Public MustInherit Class DataTest
    Public Const P_ID = 1, P_DELETED = 4, P_NAME = 16, P_DESCRIPTION = 17, P_VERSION = 1296, P_VALUE = 1312
    Public Const P_STATUS = 1541, P_EMAIL = 1609
    Public Const ERM_P_USERREF = 9484, ERM_P_REPORTPARREF = 9573, ERM_P_PARNAME = 9574, ERM_P_PARVALUE = 9575
    Public Const ERM_P_REPORTRUNREF = 9576, ERM_P_ROXNAME = 9632, ERM_P_ROXPATH = 9633, ERM_P_REPORT = 9636
    Public Const ERM_P_UUID = 9999, ERM_P_SCHEDULEDATE = 10643, ERM_P_PATH = 10476, ERM_P_PARENTUUID = 10644
    Public Const ERM_P_REPORTTOPICREF = 10645, ERM_P_SUBSCRIBERREF = 10633, ERM_P_RENDERFORMATREF = 10634
    Public Const ERM_P_FORMAT = 10648, ERM_P_SUFFIX = 10649
    Public Const O_ERMUSER = 9472, O_ERMREPORT = 9488, O_ERMREPORTRUN = 9489, O_ERMREPORTRUNPAR = 9490
    Public Const O_ERMUSERPAR = 9605, O_ERMREPORTPAR = 9689, O_ERMRENDERREPORTRUN = 9834
    Public Const O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT = 9835, O_ERMRENDERFORMAT = 9841, O_ERMSUBSCRIBER = 9842
    Public Const O_ERMSCHEDULERUN = 9843

    Private Shared ReadOnly AllTypes As Integer() = {8224, 9472, 9476, 9485, 9488, 9489, 9490, 9491, 9509, 9521, 9547,
        9573, 9574, 9605, 9641, 9647, 9689, 9824, 9834, 9835, 9841, 9842, 9843, 9844, 9845, 9846}

    Protected ReadOnly Srv As tgnmdblib.Server = New NMRCBase.NMDBSrv().srv
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "nmrc-tests", Guid.NewGuid().ToString())
    Protected ReadOnly ServerFolder As String = Path.Combine(Folder, "server")
    Protected ReadOnly InstallDir As String = Path.Combine(Folder, "install")
    Protected ReadOnly LogPath As String = Path.Combine(Folder, "nmrc.log")

    Protected Sub New()
        For Each objecttype In AllTypes
            Srv.del(objecttype, New tgnmdblib.CndFilter)
        Next
        Directory.CreateDirectory(Path.Combine(ServerFolder, "Service"))
        Directory.CreateDirectory(InstallDir)
        WriteDefinition("Service/Report")
        Environment.SetEnvironmentVariable("InstallDir", InstallDir)
        Environment.SetEnvironmentVariable("LogFile", LogPath)
        NMRCBase.Setting.Save("RS_SERVER", New Uri(ServerFolder).AbsoluteUri)
    End Sub

    ''' <summary>A report definition with one parameter and, for the HTML formats, one embedded image.</summary>
    Protected Sub WriteDefinition(ByVal report As String)
        File.WriteAllText(Path.Combine(ServerFolder, report & ".rdl"),
            "<Report><ReportParameters><ReportParameter Name=""reportrunref""/></ReportParameters>" &
            "<EmbeddedImages><EmbeddedImage Name=""logo""><MIMEType>image/png</MIMEType><ImageData>AQID</ImageData></EmbeddedImage></EmbeddedImages></Report>")
    End Sub

    Protected Function Log() As String
        Return If(File.Exists(LogPath), File.ReadAllText(LogPath), "")
    End Function

    ''' <summary>Stores one record of the given properties (id, value, id, value, ...) and returns its id.</summary>
    Protected Function Store(ByVal objecttype As Integer, ByVal ParamArray properties() As Object) As Integer
        Dim record As New tgnmdblib.Object With {.ObjectType = objecttype}
        For i = 0 To properties.Length - 1 Step 2
            record(properties(i)) = properties(i + 1)
        Next
        Srv.create(record)
        Return record(P_ID)
    End Function

    ''' <summary>The stored records of one type whose property prop equals value.</summary>
    Protected Function Records(ByVal objecttype As Integer, ByVal prop As Integer, ByVal value As Object) As List(Of tgnmdblib.Object)
        Dim cnd As New tgnmdblib.CndFilter
        cnd(prop).eq(value)
        Return Srv.get(New tgnmdblib.GetFilter With {.ObjectType = objecttype}, cnd).Cast(Of tgnmdblib.Object).ToList()
    End Function

    Protected Function StoreReport(Optional ByVal parentuuid As String = Nothing, Optional ByVal file As String = "Report") As Integer
        Return Store(O_ERMREPORT, P_NAME, "CPU Load", P_DESCRIPTION, "CPU load of the servers", ERM_P_ROXNAME, file, ERM_P_ROXPATH, "Service",
            ERM_P_UUID, New tgnmdblib.Uuid().generate, ERM_P_PARENTUUID, New tgnmdblib.Uuid(If(parentuuid, Guid.Empty.ToString())),
            P_VERSION, 0, P_DELETED, 0, ERM_P_REPORTTOPICREF, 2)
    End Function

    Protected Function StoreFormat(ByVal format As String, ByVal suffix As String) As Integer
        Return Store(O_ERMRENDERFORMAT, ERM_P_FORMAT, format, ERM_P_SUFFIX, suffix)
    End Function

    ''' <summary>Inserts a run of the report the way the reporting console does, and returns it loaded.</summary>
    Protected Function InsertRun(ByVal reportref As Integer, Optional ByVal interval As String = "month") As NMRCReport.ReportRun
        Dim run As New NMRCReport.ReportRun With {.reportref = reportref, .interval = interval,
            .starttime = #11/1/2026 6:30:00 AM#, .endtime = #12/1/2026 7:00:00 AM#}
        run.insert()
        Return run
    End Function
End Class
