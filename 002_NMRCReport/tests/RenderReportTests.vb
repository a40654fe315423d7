Imports System.IO
Imports NMRCReport
Imports Xunit

Public Class RenderReportTests
    Inherits DataTest

    ''' <summary>
    ''' Property ids of the render flags read from the run's render record below.
    ''' </summary>
    Private Const ERM_P_RENDHTML40 = 10626, ERM_P_RENDHTMLOWC = 10627, ERM_P_RENDPDF = 10630

    ''' <summary>The documents written under InstallDir, relative to its reporting folder.</summary>
    Private Function Documents() As String()
        ' Cuts each path after its first "reporting" and sorts the results, so the tests can
        ' compare exact relative paths such as "/documents/PDF/cpu.pdf".
        Return Directory.GetFiles(InstallDir, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(f.IndexOf("reporting") + "reporting".Length)).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub DoitWritesOneDocumentPerRunFormat()
        Dim pdf = StoreFormat("PDF", ".pdf"), html = StoreFormat("HTML4.0", ".htm")
        Dim run = InsertRun(StoreReport())
        ' RS_RENDERFORMATS holds format record ids separated by spaces.
        ReportRunPar.insert("RS_RENDERFORMATS", pdf & " " & html, run.id)
        ReportRunPar.insert("reportfilename", "cpu", run.id)

        Dim renderer As New RenderReport
        Assert.True(renderer.doit(run.id))

        ' Each format is written to documents/<format name>/<reportfilename><extension>. The HTML
        ' format also writes its images folder.
        Assert.Equal({"/documents/HTML4.0/cpu.htm", "/documents/HTML4.0/images/logo", "/documents/PDF/cpu.pdf"}, Documents())
        Dim pdfFile = Directory.GetFiles(InstallDir, "cpu.pdf", SearchOption.AllDirectories)(0)
        ' The first two lines name the server path, built from the report's filepath and filename,
        ' and the format.
        Assert.Equal({"Report: /Service/Report", "Format: PDF"}, File.ReadAllLines(pdfFile).Take(2))
        Assert.Contains("reportrunref=" & run.id, File.ReadAllText(pdfFile))
        Assert.Equal({1, 2, 3}, File.ReadAllBytes(Directory.GetFiles(InstallDir, "logo", SearchOption.AllDirectories)(0)))
        Dim stored As New ReportRun(run.id)
        Assert.Equal("cpu", stored.filenameout)
        Assert.Equal(ReportRun.STATE_READY, stored.state)
        ' Exactly one render record is written for the run. After rendering PDF and HTML4.0 its
        ' PDF flag and both HTML flags read 1.
        Dim flags = Assert.Single(Records(O_ERMRENDERREPORTRUN, ERM_P_REPORTRUNREF, run.id))
        Assert.Equal(1, flags(ERM_P_RENDPDF))
        Assert.Equal(1, flags(ERM_P_RENDHTML40))
        Assert.Equal(1, flags(ERM_P_RENDHTMLOWC))

        ' A second render must not overwrite cpu.pdf. The new document takes the run id as a
        ' suffix, giving cpu_<id>.pdf.
        Assert.True(renderer.doit(run.id))
        Assert.Contains("/documents/PDF/cpu_" & run.id & ".pdf", Documents())
    End Sub

    <Fact>
    Public Sub WithoutRunFormatsTheOnlineSettingDecides()
        ' When the run has no RS_RENDERFORMATS, the RS_RENDERFORMAT_ONLINE setting is used, and
        ' here its ids are separated by commas.
        NMRCBase.Setting.Save("RS_RENDERFORMAT_ONLINE", StoreFormat("CSV", ".csv") & "," & StoreFormat("XML", ".xml"))
        Dim run = InsertRun(StoreReport())
        ReportRunPar.insert("reportfilename", "cpu", run.id)

        Assert.True(New RenderReport().doit(run.id))

        Assert.Equal({"/documents/CSV/cpu.csv", "/documents/XML/cpu.xml"}, Documents())
    End Sub

    <Fact>
    Public Sub AFailedFormatFailsTheRunThoughALaterOneSucceeds()
        Dim run = InsertRun(StoreReport())
        ReportRunPar.insert("RS_RENDERFORMATS", StoreFormat("WORD", ".doc") & " " & StoreFormat("PDF", ".pdf"), run.id)
        ReportRunPar.insert("reportfilename", "cpu", run.id)

        Dim renderer As New RenderReport
        ' WORD cannot be rendered, so doit returns False and logs the reason. PDF, which comes
        ' later, is still written, and the run stays in STATE_PREPARE_DATA instead of becoming
        ' ready.
        Assert.False(renderer.doit(run.id))

        Assert.Contains("'WORD' is not supported", renderer.Logging)
        Assert.Equal({"/documents/PDF/cpu.pdf"}, Documents())
        Assert.Equal(ReportRun.STATE_PREPARE_DATA, New ReportRun(run.id).state)
    End Sub

    <Fact>
    Public Sub Version2008RendersThroughTheExecutionClient()
        ' RS_VERSION 2008 switches to the other rendering path. With no reportfilename parameter
        ' the test only checks that a single PDF and the logo exist.
        NMRCBase.Setting.Save("RS_VERSION", "2008")
        Dim run = InsertRun(StoreReport())
        ReportRunPar.insert("RS_RENDERFORMATS", StoreFormat("PDF", ".pdf") & " " & StoreFormat("HTML4.0", ".htm"), run.id)

        Assert.True(New RenderReport().doit(run.id))

        Dim document = Directory.GetFiles(InstallDir, "*.pdf", SearchOption.AllDirectories).Single()
        Assert.Contains("reportrunref=" & run.id, File.ReadAllText(document))
        Assert.Equal({1, 2, 3}, File.ReadAllBytes(Directory.GetFiles(InstallDir, "logo", SearchOption.AllDirectories).Single()))
    End Sub

    <Fact>
    Public Sub AReportWithoutDefinitionFailsWithAnErrorItem()
        ' The report points at a definition the server does not have. Logging then gets a red HTML
        ' error item naming the path, and no document is written.
        Dim run = InsertRun(StoreReport(file:="Missing"))
        ReportRunPar.insert("RS_RENDERFORMATS", CStr(StoreFormat("PDF", ".pdf")), run.id)

        Dim renderer As New RenderReport
        Assert.False(renderer.doit(run.id))

        Assert.Contains("<font color=""red""><li>Error: ", renderer.Logging)
        Assert.Contains("/Service/Missing", renderer.Logging)
        Assert.Empty(Documents())
    End Sub

    <Fact>
    Public Sub GetDynamicPerformanceFilenamePicksAVariantFromTheParameters()
        Dim run = InsertRun(StoreReport())
        ' These five display parameters together select "Performance Report Variant4".
        For Each pair In {"graphtype0=1", "dispSmallChart0=1", "dispAllinOne0=0", "mergeProps0=0", "dispCharts0=1"}
            ReportRunPar.insert(pair.Split("="c)(0), pair.Split("="c)(1), run.id)
        Next
        Assert.Equal("Performance Report Variant4", RenderReport.getDynamicPerformanceFilename(run, ""))

        ' insert updates the existing parameter. With dispCharts0 at 0 no variant applies, and the
        ' run's own filename "Report" is returned.
        ReportRunPar.insert("dispCharts0", "0", run.id)
        Assert.Equal("Report", RenderReport.getDynamicPerformanceFilename(run, ""))

        ReportRunPar.insert("dispCharts0", "1", run.id)
        ' An IDLIST2 parameter also makes the choice fall back to "Report", even with charts
        ' switched back on.
        ReportRunPar.insert("IDLIST2", "4,5", run.id)
        Assert.Equal("Report", RenderReport.getDynamicPerformanceFilename(run, ""))
    End Sub

    <Fact>
    Public Sub GetReportsListsTheServersReportsAndTheirParameters()
        Directory.CreateDirectory(Path.Combine(ServerFolder, "Sales", "Monthly"))
        WriteDefinition("Sales/Monthly/Revenue")
        Dim renderer As New RenderReport

        ' The empty folder argument lists the reports recursively, giving both the nested new
        ' definition and the default "/Service/Report" with their full paths.
        Dim reports = renderer.getReports("")

        Assert.Equal({"/Sales/Monthly/Revenue", "/Service/Report"}, reports.Select(Function(r) r.Path).OrderBy(Function(p) p))
        Assert.Contains(reports, Function(r) r.Name = "Revenue")
        Assert.Equal("reportrunref", Assert.Single(renderer.getReportParameters("/Sales/Monthly/Revenue")).Name)
    End Sub

    <Fact>
    Public Sub CheckReportServerReportsSuccessOrAMissingReport()
        Dim run = InsertRun(StoreReport(file:="Missing"))
        ' Under the default version the check reports success even though the "Missing" definition
        ' does not exist. Only the 2008 version below reports the error.
        Assert.Contains("<li>Report loaded successfully</li>", New RenderReport().checkReportServer(run))

        NMRCBase.Setting.Save("RS_VERSION", "2008")
        Dim result = New RenderReport().checkReportServer(run)
        Assert.DoesNotContain("successfully", result)
        Assert.Contains("<font color=""red""><li>Error:", result)
        Assert.Contains("/Service/Missing", result)
    End Sub

    <Fact>
    Public Sub IsURLvalidTellsWhetherTheServerCanBeReached()
        ' A file URI of a folder that does not exist. When constructed without an argument,
        ' ReportService uses the RS_SERVER setting, as the third assertion shows.
        Dim nowhere = New Uri(Path.Combine(Folder, "nowhere")).AbsoluteUri
        Assert.True(New ReportService().isURLvalid())
        Assert.False(New ReportService(nowhere).isURLvalid())
        NMRCBase.Setting.Save("RS_SERVER", nowhere)
        Assert.False(New ReportService().isURLvalid())
        Assert.True(New ReportService(New Uri(ServerFolder).AbsoluteUri).isURLvalid())
    End Sub
End Class
