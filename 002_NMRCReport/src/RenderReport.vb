' Renders report runs through a Reporting Services web service and writes the results to disk. The
' constructor points both web service clients at the URL and credentials read from settings for
' the server name found in the registry. On every call, the RS_VERSION setting decides which
' client does the work: "2008" selects the execution client, and any other value selects the older
' one. doit picks the render formats for a run and calls writeRenderFile once per format; that
' method renders, names and saves the file and its image streams and records the output name on
' the run. Errors are logged and also appended as HTML list items to Logging.
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports tgnmdblib
Imports NMRCBase
Imports System.Net
Imports System.IO
Imports System.Runtime.InteropServices
Imports NMRCReport.RSService

Public Class RenderReport
    Private Const LOG_CAT As String = "NMRCReport"
    ''' <summary>
    ''' Appended to the registry value InstallDir in doit, so it starts and ends with a backslash.
    ''' </summary>
    Private Const REPORT_BASEPATH As String = "\theGuard!\WebApps\reporting\"
    ''' <summary>
    ''' A web service client Timeout of -1 means no time limit, so a long render blocks the caller
    ''' until the server answers.
    ''' </summary>
    Private Const _timeout As Long = -1

    Private m_rs As New RSService.ReportingService
    Private m_rs2008 As New RS2008Service.ReportExecutionService
    Private m_logfile As New NMRCBase.LogFile
    ''' <summary>
    ''' Key for every Setting and ReportRunPar lookup; read from the registry in the constructor,
    ''' and replaced by the host name in doit when it is empty.
    ''' </summary>
    Private m_nmdbsrvname As String

    ''' <summary>
    ''' Collects HTML list items describing errors from doit and writeRenderFile, for a caller to
    ''' show.
    ''' </summary>
    Property Logging As String

    ''' <summary>
    ''' Both clients get the same URL, credentials and timeout, so later calls only need to pick a
    ''' client.
    ''' </summary>
    Public Sub New()
        Try
            m_nmdbsrvname = getNMDBSRVName()
            m_logfile.infoLog("Use webservice URL: " & urlService(m_nmdbsrvname), LOG_CAT, "NMRCReport.RenderReport.New")
            m_rs.Url = urlService(m_nmdbsrvname)
            m_rs2008.Url = urlService(m_nmdbsrvname)

            Dim networkCredentialRS As System.Net.NetworkCredential = getRSCredential(m_nmdbsrvname)

            ' An empty RS_USER setting means the process's own Windows credentials are sent
            ' instead of a stored account.
            If networkCredentialRS.UserName = "" Then
                m_logfile.infoLog("Use System.Net.Credentials", LOG_CAT, "NMRCReport.RenderReport.New")
                m_rs.Credentials = System.Net.CredentialCache.DefaultCredentials
                m_rs2008.Credentials = System.Net.CredentialCache.DefaultCredentials
            Else
                m_logfile.infoLog("Use Credentials: " & networkCredentialRS.Domain & "\" & networkCredentialRS.UserName, LOG_CAT, "NMRCReport.RenderReport.New")
                m_rs.Credentials = networkCredentialRS
                m_rs2008.Credentials = networkCredentialRS
            End If

            m_rs.Timeout = _timeout
            m_rs2008.Timeout = _timeout
            m_logfile.infoLog("Use Timeout value: " & _timeout, LOG_CAT, "NMRCReport.RenderReport.New")
        Catch ex As Exception
            m_logfile.errorLog(ex.Message, LOG_CAT, "NMRCReport.RenderReport.New")
        End Try
    End Sub

    ''' <summary>
    ''' Returns an HTML fragment of list items tracing a connection test; errors become a red item
    ''' instead of being thrown.
    ''' </summary>
    Function checkReportServer(reportRun As ReportRun) As String

        Dim strback As String
        strback &= "<li>use ReportServer URL " & Setting.load("RS_SERVER", 0, m_nmdbsrvname) & "</li>"
        strback &= "<li>try to open Report " & reportRun.filename.ToString & "</li>"

        Try
            ' For "2008", the report itself is loaded; otherwise a recursive ListChildren on the
            ' root serves as the reachability check, and the same success items are added.
            If Setting.load("RS_VERSION", 0, m_nmdbsrvname) = "2008" Then
                m_rs2008.LoadReport("/" & reportRun.filepath & "/" & reportRun.filename, Nothing)
                strback &= "<li>Report loaded successfully</li>"
                strback &= "<li>Execute Report with reportrunref " & reportRun.id & "</li>"
            Else
                m_rs.ListChildren("/", True)
                strback &= "<li>Report loaded successfully</li>"
                strback &= "<li>Execute Report with reportrunref " & reportRun.id & "</li>"
            End If

        Catch ex As Exception
            strback &= "<font color=""red""><li>Error:" & ex.Message & "</li></font>"
        End Try

        Return strback

    End Function

    ''' <summary>
    ''' Empty nmdbsrvname is passed on to Setting.load unchanged; any RS_VERSION other than "2008"
    ''' gives the ReportService.asmx endpoint.
    ''' </summary>
    Private Function urlService(Optional nmdbsrvname As String = "") As String

        If Setting.load("RS_VERSION", 0, nmdbsrvname) = "2008" Then
            Return Setting.load("RS_SERVER", 0, nmdbsrvname) & "/ReportExecution2005.asmx"
        Else
            Return Setting.load("RS_SERVER", 0, nmdbsrvname) & "/ReportService.asmx"
        End If

    End Function

    ' Returns the DB_SVR_NAME stored in Registry Database
    Function getNMDBSRVName() As String
        ' Declared as Object, so read and PATH_TGRC are bound at run time.
        Dim oRegistry As Object = New NMRCBase.Registry
        Return oRegistry.read("nmdbsrvname", "", oRegistry.PATH_TGRC)
    End Function

    ''' <summary>
    ''' The password setting is passed through Encryption.decipher before use; an empty RS_USER
    ''' makes the constructor ignore this credential.
    ''' </summary>
    Private Function getRSCredential(Optional nmdbsrvname As String = "") As System.Net.NetworkCredential

        Dim networkCredentialRS As New System.Net.NetworkCredential

        networkCredentialRS.UserName = Setting.load("RS_USER", 0, nmdbsrvname)
        networkCredentialRS.Password = Encryption.decipher(Setting.load("RS_PASSWORD", 0, nmdbsrvname))
        networkCredentialRS.Domain = Setting.load("RS_DOMAIN", 0, nmdbsrvname)

        Return networkCredentialRS

    End Function

    ''' <summary>
    ''' Returns True only if every numeric format rendered and its RenderReportRun record saved.
    ''' renderformattype 0 selects the online format setting, and any other value the schedule
    ''' setting.
    ''' </summary>
    Function doit(reportrunref As Long, Optional renderformattype As Long = 0) As Boolean
        Dim renderformat As New RenderFormat
        Dim reportrun As New ReportRun(reportrunref)
        Dim renderedreportrun As New RenderReportRun
        Dim successsavingreportrun As Boolean = True
        Try

            m_logfile.debugLog("Function doit() started with reportrunref " & reportrunref.ToString, , LOG_CAT, "NMRCReport.RenderReport.DoIt")

            'ParameterValue
            Dim pvParameters(1) As RSService.ParameterValue
            pvParameters(0) = New RSService.ParameterValue
            pvParameters(0).Name = "reportrunref"
            pvParameters(0).Value = reportrunref.ToString
            pvParameters(1) = New RSService.ParameterValue
            pvParameters(1).Name = "nmdbsrvname"
            ' The fallback is stored in the field, so later calls on this object also use the host
            ' name.
            If m_nmdbsrvname = "" Then
                m_nmdbsrvname = System.Net.Dns.GetHostName
            End If
            pvParameters(1).Value = m_nmdbsrvname

            ' The same two parameters are built again because each proxy has its own
            ' ParameterValue type.
            Dim pvParameters_RS2008(1) As RS2008Service.ParameterValue
            pvParameters_RS2008(0) = New RS2008Service.ParameterValue
            pvParameters_RS2008(0).Name = "reportrunref"
            pvParameters_RS2008(0).Value = reportrunref.ToString
            pvParameters_RS2008(1) = New RS2008Service.ParameterValue
            pvParameters_RS2008(1).Name = "nmdbsrvname"
            pvParameters_RS2008(1).Value = m_nmdbsrvname

            ' A run-specific format list overrides the system one; run lists are space-separated,
            ' system settings comma-separated. For example, "1 3" and "1,3" both give {"1","3"}.
            Dim renderformatsstring As String = ReportRunPar.load("RS_RENDERFORMATS", reportrunref, m_nmdbsrvname)
            Dim renderformats As Array
            If renderformattype = 0 Then
                If renderformatsstring = "" Then
                    m_logfile.debugLog("Use system renderformats " & Setting.load("RS_RENDERFORMAT_ONLINE", 0, m_nmdbsrvname).ToString, , LOG_CAT, "NMRCReport.RenderReport.DoIt")
                    renderformats = Split(Setting.load("RS_RENDERFORMAT_ONLINE", 0, m_nmdbsrvname), ",")
                Else
                    m_logfile.debugLog("Use custom renderformats " & renderformatsstring, , LOG_CAT, "NMRCReport.RenderReport.DoIt")
                    renderformats = Split(renderformatsstring, " ")
                End If
            Else
                If renderformatsstring = "" Then
                    m_logfile.debugLog("Use system renderformats for scheduled report " & Setting.load("RS_RENDERFORMAT_SCHEDULE", 0, m_nmdbsrvname).ToString, , LOG_CAT, "NMRCReport.RenderReport.DoIt")
                    renderformats = Split(Setting.load("RS_RENDERFORMAT_SCHEDULE", 0, m_nmdbsrvname), ",")
                Else
                    m_logfile.debugLog("Use custom renderformats for scheduled report " & renderformatsstring, , LOG_CAT, "NMRCReport.RenderReport.DoIt")
                    renderformats = Split(renderformatsstring, " ")
                End If
            End If

            'Save rendered files to InstallDir\WebApps\reporting\documents
            ' e.g. C:\theGuard!\WebApps\reporting\documents\PDF\theGuard\Report1.pdf
            Dim ReportDir
            ' The registry path is written back as RS_EXPORT_FOLDER, so that setting is the
            ' fallback when the registry read throws; with no stored value, c:\ is used.
            Try
                ReportDir = Registry.read("InstallDir") & REPORT_BASEPATH
                Setting.Save("RS_EXPORT_FOLDER", ReportDir, 0, m_nmdbsrvname)
            Catch ex As Exception
                ReportDir = Setting.load("RS_EXPORT_FOLDER", 0, m_nmdbsrvname)
                If ReportDir = "" Then
                    ReportDir = "c:\"
                End If
            End Try

            ' Non-numeric entries are skipped; splitting an empty setting gives one empty entry,
            ' so nothing renders and the flag stays True.
            For i As Long = 0 To UBound(renderformats)
                ' We have to check for figures cause we wan't to show the warnings if all rendering processes have
                If IsNumeric(renderformats(i)) Then
                    renderformat.load(renderformats(i))
                    If writeRenderFile(renderformat, reportrun, pvParameters, pvParameters_RS2008, ReportDir, m_nmdbsrvname) Then
                        ' A format that failed before keeps the flag False.
                        successsavingreportrun = renderedreportrun.save(renderformat.Format, reportrunref, m_nmdbsrvname) And successsavingreportrun
                    Else
                        ' A failed render marks the whole run unsuccessful, but the remaining
                        ' formats are still tried.
                        successsavingreportrun = False
                    End If
                End If
            Next
            'Set state to New(0) 
            If successsavingreportrun Then reportrun.changeState(reportrun.STATE_READY, m_nmdbsrvname)

            m_logfile.debugLog("Function doit() finished with reportrunref " & reportrunref.ToString, , LOG_CAT, "NMRCReport.RenderReport.DoIt")

            Return successsavingreportrun

        Catch ex As Exception
            m_logfile.errorLog("Error while rendering report: " & ex.Message, LOG_CAT, "NMRCReport.RenderReport.generate")
            Logging &= "<font color=""red""><li>Error: " & ex.Message & "</li></font> "
            Return False

        End Try


    End Function

    ' This function calculates the File name for the Dynamic Performance Reports
    Public Shared Function getDynamicPerformanceFilename(reportrun As ReportRun, nmdbsrvname As String)

        ' This function is for new
        ' theGuard! Demo Report automatic selecion
        ' checkDynamicPerformance Function
        Dim reportrunref As Long = reportrun.id
        Dim oregistry As New NMRCBase.Registry
        Dim logfile As New NMRCBase.LogFile
        Dim [variant] As String = ""
        Dim dispList0 As String
        Dim dispCharts0 As String
        Dim dispSmallChart0 As String
        Dim graphtype0 As String
        Dim dispAllinOne0 As String
        Dim mergeProps0 As String
        Dim mergeProcessor0 As String

        ' Check Report for ID List Variant Variant
        If ReportRunPar.load("IDLIST1", reportrunref, nmdbsrvname) <> "" Or ReportRunPar.load("IDLIST2", reportrunref, nmdbsrvname) <> "" Or ReportRunPar.load("IDLIST3", reportrunref, nmdbsrvname) <> "" Or ReportRunPar.load("IDLIST4", reportrunref, nmdbsrvname) <> "" _
            Or oregistry.read("UseOldDynamicPerformanceReport") = "1" Then
            ' Any non-empty IDLIST1 to IDLIST4 parameter, or the registry value
            ' UseOldDynamicPerformanceReport equal to "1", keeps the run's own filename. Or does
            ' not short-circuit, so all four parameters and the registry are read every time.
            Return reportrun.filename
        End If

        dispSmallChart0 = ReportRunPar.load("dispSmallChart0", reportrunref, nmdbsrvname)
        graphtype0 = ReportRunPar.load("graphtype0", reportrunref, nmdbsrvname)
        dispAllinOne0 = ReportRunPar.load("dispAllinOne0", reportrunref, nmdbsrvname)
        mergeProps0 = ReportRunPar.load("mergeProps0", reportrunref, nmdbsrvname)
        dispList0 = ReportRunPar.load("dispList0", reportrunref, nmdbsrvname)
        dispCharts0 = ReportRunPar.load("dispCharts0", reportrunref, nmdbsrvname)
        mergeProcessor0 = ReportRunPar.load("mergeProcessor0", reportrunref, nmdbsrvname)
        ' The checks run in order and a later match overwrites an earlier one, so the last true
        ' condition wins. Example: graphtype0 "2", dispSmallChart0 "0", dispAllinOne0 "0",
        ' mergeProps0 "0", mergeProcessor0 "1", dispCharts0 "1" fails Variant1 (needs
        ' mergeProcessor0 "0") and ends as Variant10.
        If graphtype0 = "2" And dispSmallChart0 = "0" And dispAllinOne0 = "0" And _
            mergeProps0 = "0" And mergeProcessor0 = "0" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant1"
        End If
        ' Unlike Variant1, mergeProcessor0 is not checked here.
        If graphtype0 = "2" And dispSmallChart0 = "1" And dispAllinOne0 = "0" And _
        mergeProps0 = "0" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant2"
        End If
        If graphtype0 = "1" And dispSmallChart0 = "0" And dispAllinOne0 = "0" And _
        mergeProps0 = "0" And mergeProcessor0 = "0" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant3"
        End If
        If graphtype0 = "1" And dispSmallChart0 = "1" And dispAllinOne0 = "0" And _
        mergeProps0 = "0" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant4"
        End If
        If dispAllinOne0 = "1" And mergeProps0 = "0" And dispSmallChart0 = "0" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant5"
        End If
        If dispAllinOne0 = "1" And mergeProps0 = "0" And dispSmallChart0 = "1" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant6"
        End If
        If dispAllinOne0 = "0" And mergeProps0 = "1" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant7"
        End If
        ' With dispAllinOne0 "1", mergeProps0 "1" and dispCharts0 "1", the result is Variant8
        ' whatever the graph and chart flags are.
        If dispAllinOne0 = "1" And mergeProps0 = "1" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant8"
        End If
        ' dispCharts0 "0" excludes every earlier case, so a list-only run ends as Variant9 when
        ' dispList0 is "1".
        If dispList0 = "1" And dispCharts0 = "0" Then
            [variant] = "Performance Report Variant9"
        End If
        If graphtype0 = "2" And dispSmallChart0 = "0" And dispAllinOne0 = "0" And _
           mergeProps0 = "0" And mergeProcessor0 = "1" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant10"
        End If
        If graphtype0 = "1" And dispSmallChart0 = "0" And dispAllinOne0 = "0" And _
       mergeProps0 = "0" And mergeProcessor0 = "1" And dispCharts0 = "1" Then
            [variant] = "Performance Report Variant11"
        End If
        ' No match, including any value other than "0" or "1", falls back to the run's stored
        ' filename.
        If [variant] = "" Then
            logfile.infoLog("no variant found, return default: " & reportrun.filename, LOG_CAT, "RenderReport")
            Return reportrun.filename
        Else
            logfile.infoLog("Variant found: " & [variant], LOG_CAT, "RenderReport")
            Return [variant]
        End If

    End Function

    ' here we read the rendered File from ReportService and write the file to disk 
    Function writeRenderFile(renderformat As RenderFormat, reportrun As ReportRun, ByVal pvParameters() As RSService.ParameterValue, ByVal pvParameters_RS2008() As RS2008Service.ParameterValue, strOutputBaseDir As String, nmdbsrvname As String) As Boolean
        ' Renders one format for one run, saves the document and any image streams under
        ' strOutputBaseDir\documents\<format>\<add2filepath>\, and updates the run record. Returns
        ' False, after logging, on any error.
        Dim renderReportResult As Byte()
        Dim tmp_pvParameters() As RSService.ParameterValue
        Dim deviceInfo As String = Nothing
        Dim extension As String
        Dim FullFileName As String
        Dim mimeType As String
        Dim warnings As RSService.Warning()
        Dim tmp_warnings2008() As RS2008Service.Warning
        Dim streamIDs() As String
        Dim bw As BinaryWriter
        Dim fs As FileStream

        Try
            ' This stream root is passed only to the older client's Render; the 2008 branch uses
            ' its own device info.
            If renderformat.Format = "HTMLOWC" Or renderformat.Format = "HTML4.0" Or renderformat.Format = "HTML3.2" Then
                deviceInfo = ("<DeviceInfo><StreamRoot>./images/</StreamRoot></DeviceInfo>")
            End If

            ' This if will be only true if the Report identifier is the identifier of the Dynamic Performance Report
            ' This will switch the filename to the Report Variant filename
            If LCase(reportrun.reportuuid.ToString) = LCase("7D9AEAB4-5DF6-4931-B721-B31BDC2DA1AA") Then
                ' The run's filename is overwritten here, and every later step, including the path
                ' used for image streams, uses the variant name.
                m_logfile.debugLog("Detect Dynamic Performance RDL File", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
                reportrun.filename = getDynamicPerformanceFilename(reportrun, nmdbsrvname)

                m_logfile.debugLog("Use Report Variant " & reportrun.filename, , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")

            End If


            ' Render-Prozess für RS 2005 und RS 2008 aufteilen
            ' weil die ReportServer ReportingService und ReportExecutionService auf
            ' einem Server http://<servername>/ReportSever/ReportService.asmx zu erreichen sind
            If Setting.load("RS_VERSION", 0, nmdbsrvname) = "2008" Then
                m_logfile.debugLog("Call ReportingServices render function", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
                ' A fresh header per call makes LoadReport start a new execution, whose ID the
                ' client then sends with SetExecutionParameters, Render and RenderStream.
                Dim header2008 As New RS2008Service.ExecutionHeader
                m_rs2008.ExecutionHeaderValue = header2008
                m_rs2008.LoadReport("/" & reportrun.filepath & "/" & reportrun.filename, Nothing)
                ' "en-us" is the language the server uses to interpret the parameter values.
                m_rs2008.SetExecutionParameters(pvParameters_RS2008, "en-us")
                Dim devinfo As String
                devinfo = ("<DeviceInfo><Toolbar>False</Toolbar></DeviceInfo>")

                Dim OutputString2008 As String = ""

                renderReportResult = m_rs2008.Render(renderformat.Format, devinfo, OutputString2008, extension, mimeType, tmp_warnings2008, streamIDs)
            Else
                m_logfile.debugLog("Call ReportingServices render function", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
                ' The older service takes report path, parameters and device info in a single
                ' call; the unused history, credential and session arguments are Nothing.
                renderReportResult = m_rs.Render("/" & reportrun.filepath & "/" & reportrun.filename, renderformat.Format, Nothing, deviceInfo, pvParameters, Nothing, Nothing, extension, mimeType, tmp_pvParameters, warnings, streamIDs)
            End If
            ' create new directory if necessary 
            m_logfile.debugLog("create new directory if necessary", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
            ' This directory is created before buildFilenameOut, and the path is built again
            ' afterwards from the run's current add2filepath.
            Dim outputdir = strOutputBaseDir & "\documents\" & renderformat.Format & "\" & reportrun.add2filepath & "\"
            System.IO.Directory.CreateDirectory(outputdir)

            ' Add new filename to reportrun
            m_logfile.debugLog("set full filename", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
            reportrun.buildFilenameOut()


            outputdir = strOutputBaseDir & "\documents\" & renderformat.Format & "\" & reportrun.add2filepath & "\"
            FullFileName = outputdir & reportrun.filenameout & renderformat.Suffix

            ' If File exists we add the reportrunid to the filename 
            If System.IO.File.Exists(FullFileName) Then
                Dim reportrunid As String = Convert.ToString(reportrun.id)
                ' On a name clash, "_" plus the run id is appended, and the base is cut so the
                ' name stays at 240 characters. Example: a 238-character name with id 12345 gives
                ' 244, so it is cut to 234 characters plus "_12345". A name already ending in
                ' "_12345" is left as is.
                If (reportrun.filenameout.Length + reportrunid.Length + 1) > 240 Then
                    reportrun.filenameout = Left(reportrun.filenameout, 240 - reportrunid.Length - 1) & "_" & reportrunid
                Else
                    If Right(reportrun.filenameout, reportrunid.Length + 1) <> "_" & reportrunid Then
                        reportrun.filenameout = reportrun.filenameout & "_" & reportrunid
                    End If
                End If
                outputdir = strOutputBaseDir & "\documents\" & renderformat.Format & "\" & reportrun.add2filepath & "\"
                FullFileName = outputdir & reportrun.filenameout & renderformat.Suffix
            End If

            ' The final output name is stored before the file is written, so the record holds the
            ' new name even if the write then fails.
            reportrun.update(nmdbsrvname)

            ' The extra sub-path is saved as a run parameter only when it is non-empty.
            If reportrun.add2filepath() <> "" Then
                ReportRunPar.insert("reportfilepathadded", reportrun.add2filepath, reportrun.id, nmdbsrvname)
            End If

            ' FileMode.Create replaces a file that still exists under the chosen name.
            fs = New FileStream(FullFileName, FileMode.Create)
            bw = New BinaryWriter(fs)
            m_logfile.debugLog("write file", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
            bw.Write(renderReportResult, 0, renderReportResult.Length)
            bw.Close()
            fs.Close()

            'Get and write additional images 
            For Each streamID As String In streamIDs
                m_logfile.debugLog("write additional images", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
                ' Images are fetched through the client that rendered the document, the execution
                ' client for version 2008, and saved under their stream ID in the images subfolder.
                If Setting.load("RS_VERSION", 0, nmdbsrvname) = "2008" Then
                    ' Each stream is fetched through the same client that rendered the document,
                    ' so it belongs to the same execution.
                    renderReportResult = m_rs2008.RenderStream(renderformat.Format, streamID, Nothing, extension, mimeType)
                Else
                    renderReportResult = m_rs.RenderStream("/" & reportrun.filepath & "/" & reportrun.filename, renderformat.Format, streamID, Nothing, Nothing, pvParameters, extension, mimeType)
                End If
                ' The images subfolder matches the ./images/ stream root given to HTML renders, so
                ' saved documents find their images by relative path.
                Dim strOutputDirImages = strOutputBaseDir & "\documents\" & renderformat.Format & "\" & reportrun.add2filepath & "\images\"
                System.IO.Directory.CreateDirectory(strOutputDirImages)
                Using fstr As FileStream = System.IO.File.Create(strOutputDirImages & streamID)
                    fstr.Write(renderReportResult, 0, renderReportResult.Length)
                End Using
            Next
            m_logfile.debugLog("Function writeRenderFile finished", , LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
            Return True

        Catch ex As Exception
            ' FullFileName is still Nothing if rendering itself failed, so the message then shows
            ' an empty name.
            m_logfile.errorLog("Error while generating Report (" & FullFileName & ") " & ex.Message, LOG_CAT, "NMRCReport.RenderReport.writeRenderFile")
            Logging &= "<font color=""red""><li>Error: " & ex.Message & "</li></font> "
            Return False
        Finally
            ' Closing an already closed FileStream has no effect; this only matters when an
            ' exception occurred between opening the stream and the closes above.
            If fs IsNot Nothing Then fs.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns name and path of every report item on the server. The given Url stays set on the
    ''' client and affects later calls on it.
    ''' </summary>
    Function getReports(ByVal strUrlReports As String) As ReportServiceItem()
        Dim aryCatalogItem() As RSService.CatalogItem
        ' The Url is the one given, or else the one the settings of this server name give.
        If strUrlReports <> "" Then
            m_rs.Url = strUrlReports
        Else
            m_rs.Url = urlService(m_nmdbsrvname)
        End If
        ' The recursive listing from the root includes folders and other items, which are filtered
        ' out below.
        aryCatalogItem = m_rs.ListChildren("/", True)
        Dim i As Integer = 0
        Dim ReportServiceItems As ReportServiceItem()
        For Each CatalogItem As RSService.CatalogItem In aryCatalogItem
            If CatalogItem.Type = RSService.ItemTypeEnum.Report Then
                ' The array grows by one per report found, so it is Nothing when the server holds
                ' no reports.
                ReDim Preserve ReportServiceItems(i)
                ReportServiceItems(i) = New ReportServiceItem(CatalogItem.Name, CatalogItem.Path)
                i += 1
            End If
        Next

        Return ReportServiceItems

    End Function

    ''' <summary>
    ''' Always uses the older service client; the Nothing arguments skip history, parameter values
    ''' and credentials, and False asks for stored parameter definitions without refreshing them.
    ''' </summary>
    Function getReportParameters(ByVal strFullReportPath As String) As RSService.ReportParameter()
        Return m_rs.GetReportParameters(strFullReportPath, Nothing, False, Nothing, Nothing)
    End Function

End Class
