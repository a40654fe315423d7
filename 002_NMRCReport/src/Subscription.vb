' Manages report-server subscriptions for report runs: it reads the subscribers and render formats
' linked to a run from the object database through m_srv, turns them into email or file-share
' delivery settings, and creates a timed subscription on the report server through one of two
' web-service clients. The RS_VERSION setting picks the client: "2008" selects m_rs2008, and any
' other value selects m_rs. The constructor points both clients at the same service URL with the
' process's default credentials. create is the main entry and calls hasSubscriber, the parameter
' and extension-setting builders, and deleteOutdatedSubscriptions in that order. copy duplicates a
' run's subscriber rows onto another run, and refreshSubscriptions4L walks all undeleted reports
' and moves forward the start time of subscriptions that never ran and whose start has passed.
Imports System.Text
Imports NMRCBase
Imports tgnmdblib
Public Class Subscription

    Private Const LOG_CAT As String = "NMRCReport.Subscription"

    ''' <summary>
    ''' Object-type ids for the database layer, used as GetFilter.ObjectType, as the join target and
    ''' for created objects.
    ''' </summary>
    Private Const O_ERMREPORT As Integer = 9488
    Private Const O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT As Integer = 9835
    Private Const O_ERMSUBSCRIBER As Integer = 9842

    ''' <summary>
    ''' Property ids on the run/subscriber/render-format link rows: the run they belong to, the
    ''' subscriber they point at and the chosen render format.
    ''' </summary>
    Private Const ERM_P_REPORTRUNREF As Integer = 9576
    Private Const ERM_P_SUBSCRIBERREF As Integer = 10633
    Private Const ERM_P_RENDERFORMATREF As Integer = 10634

    ''' <summary>
    ''' Subscriber properties: a non-null email makes the subscriber an email recipient, and a
    ''' non-null path makes it a file-share target.
    ''' </summary>
    Private Const P_EMAIL As Integer = 1609
    Private Const ERM_P_PATH As Integer = 10476

    ''' <summary>
    ''' Report properties used by refreshSubscriptions4L to build the server path of a report.
    ''' </summary>
    Private Const ERM_P_ROXNAME As Integer = 9632
    Private Const ERM_P_ROXPATH As Integer = 9633

    Private Const P_ID As Integer = 1
    ''' <summary>
    ''' P_1 is passed to GetFilter.join as the key under which the joined subscriber rows of each
    ''' link row are returned (read back as rset(P_1)).
    ''' </summary>
    Private Const P_1 As Integer = 1041
    Private Const P_DELETED As Integer = 4
    Private Const P_VERSION As Integer = 1296

    ''' <summary>
    ''' Two web-service clients exist side by side, and every public method picks one of them by the
    ''' RS_VERSION setting.
    ''' </summary>
    Private m_rs As RSService.ReportingService = New RSService.ReportingService
    Private m_rs2008 As RS2008.ReportingService2005 = New RS2008.ReportingService2005
    Private m_service As New ReportService
    ''' <summary>
    ''' Replaced in the constructor by a connection to the requested server, so this initial
    ''' instance is only used until New finishes.
    ''' </summary>
    Private m_srv As New NMDBSrv("")
    ''' <summary>
    ''' Server name kept for Setting.load, ReportRun and the NMDBSrv connection opened in
    ''' refreshSubscriptions4L.
    ''' </summary>
    Private nmdbsrvname As String



    ''' <summary>
    ''' An empty server name is passed through unchanged to NMDBSrv and to every Setting.load call.
    ''' </summary>
    Public Sub New(Optional ByVal nmdbsrv As String = "")

        nmdbsrvname = nmdbsrv
        m_srv = New NMDBSrv(nmdbsrvname)
        ' Both clients share one URL, so the RS_VERSION setting alone decides which web-service
        ' protocol is spoken to it.
        m_rs.Url = m_service.url_service
        m_rs2008.Url = m_service.url_service


        'Login to webservice
        m_rs.Credentials = System.Net.CredentialCache.DefaultCredentials
        m_rs2008.Credentials = System.Net.CredentialCache.DefaultCredentials

    End Sub

    ''' <summary>
    ''' Looks up the link rows of the run and returns the Format of the render format referenced by
    ''' the first row, so when a run has several rows with different formats only the first is used.
    ''' If no rows exist or any step throws, the error is logged and "" is returned. The optional
    ''' server-name parameter does not affect the query, which always uses m_srv.
    ''' </summary>
    Private Function getRenderFormat(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Try


            Dim g As New GetFilter
            Dim c As New CndFilter

            ' The database filter takes an Integer, so a run reference above Integer.MaxValue
            ' makes CInt throw, and that exception is logged and turned into "".
            c.Item(ERM_P_REPORTRUNREF).eq(CInt(reportrunref))

            g.ObjectType = O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT
            Dim tv As Vector = m_srv.srv.get(g, c)
            If tv.size > 0 Then
                Dim r As New RenderFormat(tv.Item(0)(ERM_P_RENDERFORMATREF))
                getRenderFormat = r.Format
            Else
                getRenderFormat = ""
            End If
        Catch e As Exception
            Dim l As New LogFile
            l.errorLog(e.toString, LOG_CAT, "subscription.getRenderFormat", 0)
            getRenderFormat = ""
        End Try
    End Function

    ''' <summary>
    ''' Joins each link row of the run to its subscriber (link column ERM_P_SUBSCRIBERREF against
    ''' subscriber P_ID), keeps only subscribers with an email, and joins all their addresses with
    ''' ";". An empty string means no email subscriber, which getExtensionSettings and hasSubscriber
    ''' read as "not an email subscription".
    ''' </summary>
    Private Function getEMailSubscriber(ByVal reportrunref) As String
        Try


            Dim g As New GetFilter
            Dim c As New CndFilter
            Dim c2 As New CndFilter

            g.ObjectType = O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT
            c.Item(P_EMAIL).is_not_null()
            ' The condition c filters the joined subscriber rows, and c2 below filters the link
            ' rows themselves.
            g.join(P_1, ERM_P_SUBSCRIBERREF, O_ERMSUBSCRIBER, P_ID, c, -1)
            c2.Item(ERM_P_REPORTRUNREF).eq(CInt(reportrunref))

            Dim tv As Vector = m_srv.srv.get(g, c2)

            If tv.size > 0 Then
                Dim addresses As Object = ""
                Dim rset
                Dim rsetrec
                ' Outer loop over link rows, inner loop over the subscriber rows joined to each,
                ' so a subscriber linked twice appears twice in the list.
                For Each rset In tv
                    For Each rsetrec In rset(P_1)
                        addresses = addresses & ";" & rsetrec(P_EMAIL)
                    Next rsetrec
                Next rset

                ' Every address was added with a leading ";", so dropping the first character
                ' removes only the first separator: for subscribers A and B the string ";A;B"
                ' becomes "A;B".
                addresses = Right(addresses, Len(addresses) - 1)


                getEMailSubscriber = addresses
            Else
                getEMailSubscriber = ""
            End If
        Catch e As Exception
            Dim l As New LogFile
            l.errorLog(e.toString, LOG_CAT, "subscription.getEMailSubscriber", 0)
            getEMailSubscriber = ""
        End Try
    End Function

    ''' <summary>
    ''' Same join as getEMailSubscriber but filtered on a non-null path, and it returns the path of
    ''' the first joined subscriber only; any further file-share subscribers of the run are ignored.
    ''' </summary>
    Private Function getFileShareSubscriber(ByVal reportrunref) As String
        Try
            Dim g As New GetFilter
            Dim c As New CndFilter
            Dim c2 As New CndFilter

            g.ObjectType = O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT
            c.Item(ERM_P_PATH).is_not_null()
            g.join(P_1, ERM_P_SUBSCRIBERREF, O_ERMSUBSCRIBER, P_ID, c, -1)
            c2.Item(ERM_P_REPORTRUNREF).eq(CInt(reportrunref))

            Dim tv As Vector = m_srv.srv.get(g, c2)

            If tv.size > 0 Then
                Dim rset
                Dim rsetrec
                For Each rset In tv
                    For Each rsetrec In rset(P_1)
                        ' Returning from inside both loops ends the search at the first match.
                        Return rsetrec(ERM_P_PATH)
                    Next rsetrec
                Next rset

            Else
                getFileShareSubscriber = ""
            End If
        Catch e As Exception
            Dim l As New LogFile
            l.errorLog(e.toString, LOG_CAT, "subscription.getEMailSubscriber", 0)
            getFileShareSubscriber = ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the report parameters for the subscription: reportrunref is always sent as a string,
    ''' and nmdbsrvname is added as a second parameter only when a server name is given. For run 42
    ''' with no server name the result is one parameter, reportrunref = "42".
    ''' </summary>
    Private Function GetParameters(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As RSService.ParameterValue()
        If nmdbsrvname = "" Then
            Dim arrParameter(0) As RSService.ParameterValue
            arrParameter(0) = New RSService.ParameterValue
            arrParameter(0).Name = "reportrunref"
            arrParameter(0).Value = CStr(reportrunref)
            GetParameters = arrParameter
        Else
            Dim arrParameter(1) As RSService.ParameterValue
            arrParameter(0) = New RSService.ParameterValue
            arrParameter(0).Name = "reportrunref"
            arrParameter(0).Value = CStr(reportrunref)
            arrParameter(1) = New RSService.ParameterValue
            arrParameter(1).Name = "nmdbsrvname"
            arrParameter(1).Value = nmdbsrvname
            GetParameters = arrParameter
        End If
    End Function

    ''' <summary>
    ''' Same as GetParameters, built with the parameter type of the 2008 client.
    ''' </summary>
    Private Function GetParametersRS2008(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As RS2008.ParameterValue()
        If nmdbsrvname = "" Then
            Dim arrParameter(0) As RS2008.ParameterValue
            arrParameter(0) = New RS2008.ParameterValue
            arrParameter(0).Name = "reportrunref"
            arrParameter(0).Value = CStr(reportrunref)
            GetParametersRS2008 = arrParameter
        Else
            Dim arrParameter(1) As RS2008.ParameterValue
            arrParameter(0) = New RS2008.ParameterValue
            arrParameter(0).Name = "reportrunref"
            arrParameter(0).Value = CStr(reportrunref)
            arrParameter(1) = New RS2008.ParameterValue
            arrParameter(1).Name = "nmdbsrvname"
            arrParameter(1).Value = nmdbsrvname
            GetParametersRS2008 = arrParameter
        End If
    End Function

    ''' <summary>
    ''' Chooses the delivery extension: if the run has any email subscriber it builds email
    ''' settings, otherwise file-share settings, so a run with both kinds is delivered by email
    ''' only. Settings are read from the database with the field nmdbsrvname, and the parameter
    ''' array is sized to exactly the slots filled below (eight for email, seven for file share).
    ''' </summary>
    Public Function getExtensionSettings(ByVal reportrunref As Long) As RSService.ExtensionSettings

        Dim settings As New RSService.ExtensionSettings


        ' This query runs again when TO is filled, so the email list is read from the database
        ' twice per call.
        If getEMailSubscriber(reportrunref) <> "" Then
            settings.Extension = "Report Server Email"
            '2. ExtensionSettingEMail Build
            Dim arrParameter(7) As RSService.ParameterValueOrFieldReference
            ' The array is attached before it is filled, and each ParameterValues(i) assignment
            ' below writes into that same array.
            settings.ParameterValues = arrParameter

            'TO
            Dim ptoaddress As New RSService.ParameterValue
            ptoaddress.Name = "TO"
            ptoaddress.Value = getEMailSubscriber(reportrunref)
            settings.ParameterValues(0) = ptoaddress


            ' REPLYTO
            Dim preplytoaddress As New RSService.ParameterValue
            preplytoaddress.Name = "ReplyTo"
            ' The reply address comes from the settings table as is, with no check that it is
            ' present.
            preplytoaddress.Value = Setting.load("RS_SUBSCRIPTION_EMAIL_REPLYADDRESS", 0, nmdbsrvname)
            settings.ParameterValues(1) = preplytoaddress


            'IncludeReport
            Dim pincludereport As New RSService.ParameterValue
            pincludereport.Name = "IncludeReport"
            pincludereport.Value = "True"
            settings.ParameterValues(2) = pincludereport


            ' Renderformat
            Dim pincluderenderformat As New RSService.ParameterValue
            pincluderenderformat.Name = "RenderFormat"
            pincluderenderformat.Value = getRenderFormat(reportrunref)
            settings.ParameterValues(3) = pincluderenderformat

            'Priority
            Dim ppriority As New RSService.ParameterValue
            ppriority.Name = "Priority"
            ppriority.Value = "NORMAL"
            settings.ParameterValues(4) = ppriority

            ' Subject
            Dim psubject As New RSService.ParameterValue
            psubject.Name = "Subject"
            Dim r As New ReportRun(reportrunref, nmdbsrvname)
            ' The subject template from the settings is expanded by
            ' ReportRun.replaceReportVariables for this run.
            psubject.Value = r.replaceReportVariables(Setting.load("RS_SUBSCRIPTION_EMAIL_SUBJECT", 0, nmdbsrvname), False)
            settings.ParameterValues(5) = psubject

            ' Comment
            Dim pcomment As New RSService.ParameterValue
            pcomment.Name = "Comment"
            pcomment.Value = ""
            settings.ParameterValues(6) = pcomment

            ' Include Link

            Dim presplink As New RSService.ParameterValue
            presplink.Name = "IncludeLink"
            ' Only the exact value "0" turns the link off; any other value, including an empty
            ' setting, sends "True".
            If Setting.load("RS_SUBSCRIPTION_EMAIL_WEBLINK", 0, nmdbsrvname) = "0" Then
                presplink.Value = "False"
            Else
                presplink.Value = "True"
            End If
            settings.ParameterValues(7) = presplink
        Else
            ' The file-share branch is also taken when the run has neither kind of subscriber, and
            ' then PATH is "".
            settings.Extension = "Report Server FileShare"
            Dim arrParameter(6) As RSService.ParameterValueOrFieldReference
            settings.ParameterValues = arrParameter

            Dim r As New ReportRun(reportrunref, nmdbsrvname)

            Dim pfilename As New RSService.ParameterValue
            pfilename.Name = "FILENAME"
            ' The output file name comes from the ReportRun loaded for this run.
            pfilename.Value = r.filenameout
            settings.ParameterValues(0) = pfilename

            Dim pfileextn As New RSService.ParameterValue
            pfileextn.Name = "FILEEXTN"
            pfileextn.Value = "True"
            settings.ParameterValues(1) = pfileextn

            Dim ppath As New RSService.ParameterValue
            ppath.Name = "PATH"
            ' Only the first file-share subscriber's path is used.
            ppath.Value = getFileShareSubscriber(reportrunref)
            settings.ParameterValues(2) = ppath

            Dim pRenderFORMAT As New RSService.ParameterValue
            pRenderFORMAT.Name = "RENDER_FORMAT"
            pRenderFORMAT.Value = getRenderFormat(reportrunref)
            settings.ParameterValues(3) = pRenderFORMAT

            Dim pWRITEMODE As New RSService.ParameterValue
            pWRITEMODE.Name = "WRITEMODE"
            pWRITEMODE.Value = "Overwrite"
            settings.ParameterValues(4) = pWRITEMODE

            Dim pUsername As New RSService.ParameterValue
            pUsername.Name = "USERNAME"
            pUsername.Value = Setting.load("RS_SUBSCRIPTION_FILESHARE_USER", 0, nmdbsrvname)
            settings.ParameterValues(5) = pUsername

            Dim pPassword As New RSService.ParameterValue
            pPassword.Name = "PASSWORD"
            ' The stored password is kept enciphered in the settings and is passed through
            ' Encryption.decipher before it goes to the server.
            pPassword.Value = Setting.load("RS_SUBSCRIPTION_FILESHARE_PASSWORD", 0, nmdbsrvname)
            pPassword.Value = Encryption.decipher(pPassword.Value)
            settings.ParameterValues(6) = pPassword
        End If


        Return settings

    End Function

    ''' <summary>
    ''' Mirror of getExtensionSettings for the 2008 client. Both methods must be kept in step, since
    ''' create calls one or the other depending on RS_VERSION.
    ''' </summary>
    Private Function getExtensionSettingsRS2008(ByVal reportrunref As Long) As RS2008.ExtensionSettings

        Dim settings As New RS2008.ExtensionSettings


        If getEMailSubscriber(reportrunref) <> "" Then
            settings.Extension = "Report Server Email"
            '2. ExtensionSettingEMail Build
            Dim arrParameter(7) As RS2008.ParameterValueOrFieldReference
            settings.ParameterValues = arrParameter

            'TO
            Dim ptoaddress As New RS2008.ParameterValue
            ptoaddress.Name = "TO"
            ptoaddress.Value = getEMailSubscriber(reportrunref)
            settings.ParameterValues(0) = ptoaddress


            ' REPLYTO
            Dim preplytoaddress As New RS2008.ParameterValue
            preplytoaddress.Name = "ReplyTo"
            preplytoaddress.Value = Setting.load("RS_SUBSCRIPTION_EMAIL_REPLYADDRESS", 0, nmdbsrvname)
            settings.ParameterValues(1) = preplytoaddress


            'IncludeReport
            Dim pincludereport As New RS2008.ParameterValue
            pincludereport.Name = "IncludeReport"
            pincludereport.Value = "True"
            settings.ParameterValues(2) = pincludereport


            ' Renderformat
            Dim pincluderenderformat As New RS2008.ParameterValue
            pincluderenderformat.Name = "RenderFormat"
            pincluderenderformat.Value = getRenderFormat(reportrunref)
            settings.ParameterValues(3) = pincluderenderformat

            'Priority
            Dim ppriority As New RS2008.ParameterValue
            ppriority.Name = "Priority"
            ppriority.Value = "NORMAL"
            settings.ParameterValues(4) = ppriority

            ' Subject
            Dim psubject As New RS2008.ParameterValue
            psubject.Name = "Subject"
            Dim r As New ReportRun(reportrunref, nmdbsrvname)
            psubject.Value = r.replaceReportVariables(Setting.load("RS_SUBSCRIPTION_EMAIL_SUBJECT", 0, nmdbsrvname), False)
            settings.ParameterValues(5) = psubject

            ' Comment
            Dim pcomment As New RS2008.ParameterValue
            pcomment.Name = "Comment"
            pcomment.Value = ""
            settings.ParameterValues(6) = pcomment

            ' Include Link

            Dim presplink As New RS2008.ParameterValue
            presplink.Name = "IncludeLink"
            If Setting.load("RS_SUBSCRIPTION_EMAIL_WEBLINK", 0, nmdbsrvname) = "0" Then
                presplink.Value = "False"
            Else
                presplink.Value = "True"
            End If
            settings.ParameterValues(7) = presplink
        Else
            settings.Extension = "Report Server FileShare"
            Dim arrParameter(6) As RS2008.ParameterValueOrFieldReference
            settings.ParameterValues = arrParameter

            Dim r As New ReportRun(reportrunref, nmdbsrvname)

            Dim pfilename As New RS2008.ParameterValue
            pfilename.Name = "FILENAME"
            pfilename.Value = r.filenameout
            settings.ParameterValues(0) = pfilename

            Dim pfileextn As New RS2008.ParameterValue
            pfileextn.Name = "FILEEXTN"
            pfileextn.Value = "True"
            settings.ParameterValues(1) = pfileextn

            Dim ppath As New RS2008.ParameterValue
            ppath.Name = "PATH"
            ppath.Value = getFileShareSubscriber(reportrunref)
            settings.ParameterValues(2) = ppath

            Dim pRenderFORMAT As New RS2008.ParameterValue
            pRenderFORMAT.Name = "RENDER_FORMAT"
            pRenderFORMAT.Value = getRenderFormat(reportrunref)
            settings.ParameterValues(3) = pRenderFORMAT

            Dim pWRITEMODE As New RS2008.ParameterValue
            pWRITEMODE.Name = "WRITEMODE"
            pWRITEMODE.Value = "Overwrite"
            settings.ParameterValues(4) = pWRITEMODE

            Dim pUsername As New RS2008.ParameterValue
            pUsername.Name = "USERNAME"
            pUsername.Value = Setting.load("RS_SUBSCRIPTION_FILESHARE_USER", 0, nmdbsrvname)
            settings.ParameterValues(5) = pUsername

            Dim pPassword As New RS2008.ParameterValue
            pPassword.Name = "PASSWORD"
            pPassword.Value = Setting.load("RS_SUBSCRIPTION_FILESHARE_PASSWORD", 0, nmdbsrvname)
            pPassword.Value = Encryption.decipher(pPassword.Value)
            settings.ParameterValues(6) = pPassword
        End If


        Return settings

    End Function


    ''' <summary>
    ''' The Or operator evaluates both sides, so both database queries always run even when an email
    ''' subscriber is found. A run counts as subscribed when either query returns a non-empty
    ''' string.
    ''' </summary>
    Public Function hasSubscriber(ByVal reportrunref As Long) As Boolean
        If getEMailSubscriber(reportrunref) <> "" Or getFileShareSubscriber(reportrunref) <> "" Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Replaces the target run's link rows with copies of the source run's rows: the target's
    ''' existing rows are deleted first, then every source row is recreated with the target run
    ''' reference and the same subscriber and render format. It returns True on success and False
    ''' after logging any exception. A failure after the delete leaves the target with no rows.
    ''' </summary>
    Public Function copy(ByVal reportrunrefsource As Long, ByVal reportrunreftarget As Long) As Boolean
        Try
            Dim f As New GetFilter
            Dim r As tgnmdblib.Object
            Dim c As New CndFilter

            c.Item(ERM_P_REPORTRUNREF).eq(CInt(reportrunreftarget))
            'delete existing subscriptions if any
            m_srv.srv.del(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, c)

            ' The same filter object is reused for the query on the source run's rows.
            c.Item(ERM_P_REPORTRUNREF).eq(CInt(reportrunrefsource))

            f.ObjectType = O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT
            Dim subscriberset As Vector = m_srv.srv.get(f, c)
            Dim inssubscriberset As New Vector

            'Set subscribers

            For Each subdata In subscriberset
                ' The vector holds each object itself, so every row needs its own.
                r = New tgnmdblib.Object
                r.ObjectType = O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT
                r.Item(ERM_P_REPORTRUNREF) = CInt(reportrunreftarget)
                r.Item(ERM_P_SUBSCRIBERREF) = subdata(ERM_P_SUBSCRIBERREF)
                r.Item(ERM_P_RENDERFORMATREF) = subdata(ERM_P_RENDERFORMATREF)

                inssubscriberset.push_back(r)
            Next
            ' The create call is skipped when the source has no rows, leaving the target empty
            ' after the delete.
            If inssubscriberset.size > 0 Then
                m_srv.srv.create(inssubscriberset)
            End If
            copy = True
        Catch e As Exception
            Dim l As New LogFile
            l.errorLog(e.toString, LOG_CAT, "subscription.copy", 0)
            copy = False
        End Try
    End Function
    ''' <summary>
    ''' Visits every report whose deleted flag is 0 and calls refreshSubscriptions for its server
    ''' path, returning the total number of subscriptions updated. An exception while querying or
    ''' building a path stops the loop and returns the count reached so far. Errors inside
    ''' refreshSubscriptions are caught there and do not stop the loop.
    ''' </summary>
    Public Function refreshSubscriptions4L() As Integer
        Dim l As New LogFile

        l.infoLog("Updating outdated subscriptions:", LOG_CAT, "Subscription", 0)

        Dim count As Integer = 0
        Try
            Dim g As New GetFilter
            g.ObjectType = O_ERMREPORT
            Dim c As New CndFilter
            c.Item(P_DELETED).eq(0)
            ' Opens its own connection to the stored server instead of using m_srv.
            Dim srv As New NMDBSrv(nmdbsrvname)
            For Each reportdata As tgnmdblib.Object In srv.srv.get(g, c)
                ' get parent path of Server Report
                Dim reportname As String = reportdata(ERM_P_ROXNAME)
                ' Reports with version 1 are addressed under the RS_ROOTPATH setting plus their
                ' path property, and all others under their report path property. For name
                ' "Sales", path "Monthly" and root "Root", version 1 gives "/Root/Monthly/Sales".
                If CInt(reportdata(P_VERSION)) = 1 Then
                    ' The root path is read with an empty server name, not with nmdbsrvname.
                    reportname = "/" & Setting.load("RS_ROOTPATH", 0, "") & "/" & reportdata(ERM_P_PATH) & "/" & reportname
                Else
                    reportname = "/" & reportdata(ERM_P_ROXPATH) & "/" & reportname
                End If
                count = count + refreshSubscriptions(reportname)
            Next
        Catch e As Exception
            l.errorLog(e.toString & "Error while updating RS subscriptions the scheduledate of which is in the past!:", LOG_CAT, "Subscription", 0)
            Return count
        End Try

        l.infoLog("Finished:Updating " & count & " outdated subscriptions:", LOG_CAT, "Subscription", 0)

        Return count
    End Function

    ''' <summary>
    ''' For every subscription on the named report, reads its properties, finds the StartDateTime in
    ''' the schedule XML and, if the subscription has never run and its start lies more than two
    ''' minutes in the past, rewrites the start to five minutes from now and saves the subscription
    ''' with its other properties unchanged. It returns how many were updated. Any exception ends
    ''' the loop for this report and is logged, and the count reached so far is returned.
    ''' </summary>
    Public Function refreshSubscriptions(ByVal reportname As String) As Integer
        ' Declared without types because they receive the outputs of GetSubscriptionProperties and
        ' are passed back unchanged to SetSubscriptionProperties.
        Dim activeState
        Dim description As String
        Dim extensionSettings
        Dim eventType
        Dim l As New LogFile
        Dim beginDateIncrease As DateTime
        Dim parameters
        Dim matching As String
        Dim schedule As String
        Dim status As String
        Dim count As Integer = 0
        matching = ""
        beginDateIncrease = Nothing

        If Setting.load("RS_VERSION", 0, nmdbsrvname) = "2008" Then
            Try
                Dim subscriptions() As RS2008.Subscription = Nothing
                subscriptions = m_rs2008.ListSubscriptions(reportname, Nothing)
                For Each subscription In subscriptions
                    m_rs2008.GetSubscriptionProperties(subscription.SubscriptionID, extensionSettings, description, activeState, status, eventType, schedule, parameters)

                    ' Only a start time written with the +01:00 offset directly before the closing
                    ' StartDateTime tag matches. Group 1 holds the timestamp without the offset,
                    ' with or without fractional seconds.
                    Dim pattern = "(\d{4}-\d{2}-\d{2}T\d{2}:\d{2}:\d{2}(\.\d*)?)\+01\:00\<\/StartDateTime"
                    Dim r = New System.Text.RegularExpressions.Regex(pattern)
                    Dim validStartDateTime As Boolean = False
                    Dim startDateTime As String
                    Dim match As String = r.Match(schedule).Groups(0).Value
                    Dim currentStart As DateTime
                    ' A successful match includes the offset and the closing tag, so it is always
                    ' longer than 19 characters, while no match gives "" with length 0. Only a
                    ' real match is parsed.
                    If match.Length > 19 Then
                        validStartDateTime = DateTime.TryParse(r.Match(schedule).Groups(1).Value, currentStart)
                    End If
                    ' The And operator evaluates all three terms. When parsing failed, currentStart is
                    ' still DateTime.MinValue, but the False flag keeps the whole test false.
                    ' Subscriptions that have already run, or whose start lies less than 2 minutes
                    ' in the past, are left unchanged.
                    If Not subscription.LastExecutedSpecified And validStartDateTime And currentStart.AddMinutes(2) < DateTime.Now Then
                        ' The new start is five minutes ahead, past the two-minute window, so a
                        ' subscription just updated is not picked again by a run made right after.
                        ' Example: a start 3 minutes ago plus 2 minutes is still before now, so it
                        ' moves to now + 5 minutes; a start 1 minute ago plus 2 minutes lies in
                        ' the future, so it stays.
                        beginDateIncrease = Now.AddMinutes(5)
                        startDateTime = NMRCBase.DateAndTime.XMLFormat(beginDateIncrease)
                        ' Regex.Replace rewrites every matching StartDateTime in the schedule,
                        ' appending a fixed ".000" fraction and the same +01:00 offset to the
                        ' formatted new time.
                        matching = System.Text.RegularExpressions.Regex.Replace(schedule, pattern, startDateTime & ".000+01:00</StartDateTime")
                        l.infoLog("Updating outdated subscription:" & schedule, LOG_CAT, "Subscription", 0)
                        m_rs2008.SetSubscriptionProperties(subscription.SubscriptionID, extensionSettings, description, CStr(eventType), matching, parameters)
                        l.infoLog("Done Updating to:" & matching, LOG_CAT, "Subscription", 0)
                        count = count + 1
                    End If
                Next
            Catch e As Exception
                l.errorLog(e.toString & "Error while updating RS 2008 subscriptions. Report-Name:" & reportname, LOG_CAT, "Subscription", 0)
            End Try
        Else
            Try
                Dim subscriptions() As RSService.Subscription = Nothing
                subscriptions = m_rs.ListSubscriptions(reportname, Nothing)
                For Each subscription In subscriptions
                    m_rs.GetSubscriptionProperties(subscription.SubscriptionID, extensionSettings, description, activeState, status, eventType, schedule, parameters)


                    Dim pattern = "(\d{4}-\d{2}-\d{2}T\d{2}:\d{2}:\d{2}(\.\d*)?)\+01\:00\<\/StartDateTime"
                    Dim r = New System.Text.RegularExpressions.Regex(pattern)
                    Dim validStartDateTime As Boolean = False
                    Dim startDateTime As String
                    Dim match As String = r.Match(schedule).Groups(0).Value
                    Dim currentStart As DateTime
                    If match.Length > 19 Then
                        validStartDateTime = DateTime.TryParse(r.Match(schedule).Groups(1).Value, currentStart)
                    End If
                    ' Same selection as the 2008 branch: never executed, start parsed, and start
                    ' more than two minutes in the past.
                    If Not subscription.LastExecutedSpecified And validStartDateTime And currentStart.AddMinutes(2) < DateTime.Now Then
                        beginDateIncrease = Now.AddMinutes(5)
                        startDateTime = NMRCBase.DateAndTime.XMLFormat(beginDateIncrease)
                        matching = System.Text.RegularExpressions.Regex.Replace(schedule, pattern, startDateTime & ".000+01:00</StartDateTime")
                        l.infoLog("Updating outdated subscription:" & schedule, LOG_CAT, "Subscription", 0)
                        m_rs.SetSubscriptionProperties(subscription.SubscriptionID, extensionSettings, description, CStr(eventType), matching, parameters)
                        count = count + 1
                        l.infoLog("Done Updating to:" & matching, LOG_CAT, "Subscription", 0)
                    End If
                Next
            Catch e As Exception
                l.errorLog(e.toString & "Error while updating RS 2005 subscriptions. Report-Name:" & reportname, LOG_CAT, "Subscription", 0)
            End Try
        End If
        Return count
    End Function

    ''' <summary>
    ''' Deletes every subscription on the named report that has a last-execution time, so
    ''' subscriptions that have never run are kept. create calls this before adding a new
    ''' subscription. Errors are logged and not raised, so a failed delete does not stop create.
    ''' </summary>
    Public Function deleteOutdatedSubscriptions(ByVal reportname As String)
        Dim l As New LogFile

        If NMRCBase.Setting.load("RS_VERSION", 0, nmdbsrvname) = "2008" Then
            Try
                Dim subscription_id As String
                Dim subscriptions() As RS2008.Subscription = Nothing
                ' Credentials are set again here although the constructor already set them.
                m_rs2008.Credentials = System.Net.CredentialCache.DefaultCredentials
                subscriptions = m_rs2008.ListSubscriptions(reportname, Nothing)
                ' ListSubscriptions may return Nothing when the report has no subscriptions, and
                ' then the loop is skipped.
                If Not subscriptions Is Nothing Then
                    For Each subscription In subscriptions

                        If subscription.LastExecutedSpecified Then
                            subscription_id = subscription.SubscriptionID
                            m_rs2008.DeleteSubscription(subscription.SubscriptionID)
                            l.infoLog("Delete outdated subscriptions: RS 2008 Subscription with ID:" & subscription_id & " deleted", LOG_CAT, "Subscription", 0)
                        End If

                    Next
                End If
            Catch e As Exception
                l.errorLog(e.toString & "Error while deleting outdated RS 2008 subscriptions!:", LOG_CAT, "Subscription", 0)
            End Try
        Else
            Try
                Dim subscription_id As String
                Dim subscriptions() As RSService.Subscription = Nothing
                m_rs.Credentials = System.Net.CredentialCache.DefaultCredentials
                subscriptions = m_rs.ListSubscriptions(reportname, Nothing)
                If Not subscriptions Is Nothing Then
                    For Each subscription In subscriptions

                        If subscription.LastExecutedSpecified Then
                            subscription_id = subscription.SubscriptionID
                            m_rs.DeleteSubscription(subscription.SubscriptionID)
                            l.infoLog("Delete outdated subscriptions: RS 2005 Subscription with ID" & subscription_id & " deleted", LOG_CAT, "Subscription", 0)
                        End If

                    Next
                End If
            Catch e As Exception
                l.errorLog(e.toString & "Error while deleting outdated RS 2005 subscriptions!:", LOG_CAT, "Subscription", 0)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Creates a timed subscription for the run on the report server if the run has an email or
    ''' file-share subscriber. It returns True also when there is no subscriber and nothing is
    ''' created. It returns False only after an exception, which is logged with its message.
    ''' </summary>
    Public Function create(ByVal reportrunref As Long) As Boolean
        Try
            If hasSubscriber(reportrunref) Then
                Dim r As New ReportRun(reportrunref, nmdbsrvname)
                'Create subscriber
                'hidden subscriptions dont need to be updated (are not displayed in "My Subscriptions"
                'hidden subscriptions are always created with a start date 90sec from now to avoid collision with the webconsole report refresh
                Dim scheduleDef As New RSService.ScheduleDefinition
                Dim scheduleDef2008 As New RS2008.ScheduleDefinition
                scheduleDef.EndDate = Nothing
                scheduleDef.EndDateSpecified = False
                scheduleDef.Item = Nothing
                ' Both definitions get the same start, 90 seconds ahead, with no end date and no
                ' recurrence item, so each subscription is meant to run once.
                scheduleDef.StartDateTime = DateAdd(DateInterval.Second, 90, Now)

                scheduleDef2008.EndDate = Nothing
                scheduleDef2008.EndDateSpecified = False
                scheduleDef2008.Item = Nothing
                scheduleDef2008.StartDateTime = DateAdd(DateInterval.Second, 90, Now)

                ' The schedule is sent to the server as XML text, produced by serializing the
                ' chosen ScheduleDefinition into this buffer.
                Dim xmlData As StringBuilder = New StringBuilder
                Dim writer As System.IO.StringWriter = New System.IO.StringWriter(xmlData)

                'check for report named dynamic performance and get right filename
                If LCase(r.reportuuid.ToString) = LCase("7D9AEAB4-5DF6-4931-B721-B31BDC2DA1AA") Then
                    r.filename = RenderReport.getDynamicPerformanceFilename(r, nmdbsrvname)
                End If
                If NMRCBase.Setting.load("RS_VERSION", 0, nmdbsrvname) = "2008" Then
                    Dim xmlS As New System.Xml.Serialization.XmlSerializer(GetType(RS2008.ScheduleDefinition))
                    xmlS.Serialize(writer, scheduleDef2008)
                    ' The writer is closed before the buffer is read, so the serialized XML is
                    ' complete when it is taken from xmlData.
                    writer.Close()

                    Dim scheduleXml As String = xmlData.ToString

                    ' The report is addressed by its folder path and file name from the ReportRun,
                    ' for example "/Folder/Report".
                    Dim report As String = "/" & r.filepath & "/" & r.filename
                    Dim description As String = "theGuard! ReportingConsole Subscription (ID:" & reportrunref.ToString & ")"
                    ' An empty server name is passed, so only the reportrunref parameter is sent.
                    Dim parameters() As RS2008.ParameterValue = GetParametersRS2008(reportrunref, "")
                    ' Old subscriptions that have already run are removed from the report before
                    ' the new one is added.
                    deleteOutdatedSubscriptions(report)
                    m_rs2008.CreateSubscription(report, getExtensionSettingsRS2008(reportrunref), description, "TimedSubscription", scheduleXml, parameters)
                Else
                    Dim xmlS As New System.Xml.Serialization.XmlSerializer(GetType(RSService.ScheduleDefinition))
                    xmlS.Serialize(writer, scheduleDef)
                    writer.Close()

                    Dim scheduleXml As String = xmlData.ToString

                    Dim report As String = "/" & r.filepath & "/" & r.filename
                    Dim description As String = "theGuard! ReportingConsole Subscription (ID:" & reportrunref.ToString & ")"
                    Dim parameters() As RSService.ParameterValue = GetParameters(reportrunref, "")
                    deleteOutdatedSubscriptions(report)
                    m_rs.CreateSubscription(report, getExtensionSettings(reportrunref), description, "TimedSubscription", scheduleXml, parameters)

                End If
            End If
            create = True
        Catch e As Exception
            Dim l As New LogFile
            l.errorLog("Error while creating subscription: " & e.Message, LOG_CAT, "NMRCReport.Subscription.create", 0)
            create = False
        End Try
    End Function

End Class
