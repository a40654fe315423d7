' Represents one stored run of a report and moves it between memory and the database through
' NMRCBase.NMDBSrv and tgnmdblib get, create and set calls. load fills the private fields from the
' run record by id, replacing empty values with fixed placeholders, then calls init with the
' report reference. insert creates a record, reloads it and writes it back through update, and
' copy builds on insert to duplicate a run with its parameters and subscriptions. The server name
' captured by load is shared state reused by userLogin and the filename helpers, which expand
' $REP_...$ tokens from run parameters and settings. Errors are logged and turned into False, 0 or
' marker strings instead of being rethrown.
Imports System.Text.RegularExpressions
Imports NMRCBase


''' <summary>
''' Each database call below opens its own NMDBSrv for the given server name; no connection is kept
''' between calls.
''' </summary>
Public Class ReportRun : Inherits Report

#Region "Constants"
    ''' <summary>
    ''' Log category for the instance methods; the shared lookups further down log under their own
    ''' literal category instead.
    ''' </summary>
    Private Const LOG_CAT As String = "NMRCReport"

    'Types
    Const O_ERMREPORTRUN As Integer = 9489
    'Table
    Const O_ERMSELECT As Integer = 9547
    'Table
    Const O_ERMDAYLIGHTSAVINGS As Integer = 9824
    'Table
    Const O_ERMUSER As Integer = 9472

    'Table
    Const O_ERMTDESCRIPTION As Integer = 9509


    Const ERM_P_MINOFFSET As Integer = 10613

    Const ERM_P_SELECTGROUP As Integer = 9593
    'Property
    Const ERM_P_OPTIONVALUE As Integer = 10010
    'Property       
    Const ERM_P_TDESCRIPTIONREF As Integer = 9487
    'Property
    Const P_DESCRIPTION As Integer = 17
    'Property
    Const P_1 As Integer = 1041
    'Property
    Const P_ID As Integer = 1
    'Property

    Const P_NAME As Integer = 16
    'Property

    'Property
    Const ERM_P_UUID As Integer = 9999

    Const ERM_P_REPORTREF As Integer = 9635
    'Property

    Const P_START As Integer = 1562
    'Property
    Const P_END As Integer = 1563
    'Property 


    Const P_INTERVAL As Integer = 1559
    'Property 

    Const ERM_P_REQUESTID As Integer = 9637
    Const ERM_P_ROIPATH As Integer = 9638
    Const ERM_P_ROIVERSION As Integer = 9639

    Const P_STATUS As Integer = 1541
    'Property         

    Const ERM_P_SCHEDULED As Integer = 10372
    Const ERM_P_SCHEDULETYPE As Integer = 10382
    Const ERM_P_SCHEDULETIME As Integer = 1561
    Const ERM_P_SCHEDULEDATE As Integer = 10643
    Const P_CREATED As Integer = 1421
    'Property
    Const P_FINISHED As Integer = 1632
    'Property
    Const P_VERSION As Integer = 1296
    'Property
    Const ERM_P_USERREF As Integer = 9484
    'Property
#End Region

#Region "Members"
    ''' <summary>
    ''' Database id of the run, set by load or the id property; update, changeState and the $REP_ID$
    ''' token all address the record through it.
    ''' </summary>
    Private m_id As Long

    Private m_reportref As Long
    Private m_runuuid As System.Guid
    Private m_starttime As Date
    Private m_endtime As Date
    Private m_created As Date
    Private m_finished As Date
    ''' <summary>
    ''' Compared with 1 in replaceReportVariables; copy forces it to 0 before inserting the
    ''' duplicate.
    ''' </summary>
    Private m_scheduled As Long = 0
    Private m_scheduleType As Long = 0
    Private m_scheduleTime As Long = 0
    ''' <summary>
    ''' Nothing here is Date.MinValue, and insert and update skip the schedule-date field while it
    ''' holds that; load replaces a null stored date with 2032-01-01.
    ''' </summary>
    Private m_scheduleDate As Date = Nothing
    Private m_state As Long
    Private m_interval As String

    ''' <summary>
    ''' Holds the ROI path read by load or the name built by buildFilenameOut; update stores
    ''' whatever it holds at that moment.
    ''' </summary>
    Private m_filenameout As String


    Private m_version As Long
    ''' <summary>
    ''' User 1 is used for runs that were never loaded; userLogin looks up this user.
    ''' </summary>
    Private m_createdByUserRef As Long = 1

    ''' <summary>
    ''' Server name remembered by load; userLogin and the filename helpers connect with it, so
    ''' before any load they use the empty name.
    ''' </summary>
    Private m_nmdbsrvname As String = ""
#End Region

#Region "States"
    ''' <summary>
    ''' Insert always stores STATE_PREPARE_DATA, whatever m_state holds.
    ''' The reload inside insert then reads that value back into m_state.
    ''' </summary>
    Public Const STATE_ERROR As Long = -1
    Public Const STATE_READY As Long = 0
    Public Const STATE_PREPARE_DATA As Long = 1
    Public Const STATE_RENDER_REPORT As Long = 2

#End Region

#Region "Properties"
    Public Property id() As Long
        Get
            Return m_id
        End Get
        Set(ByVal Value As Long)
            m_id = Value
        End Set
    End Property

    Public Property runuuid() As System.Guid
        Get
            Return m_runuuid
        End Get
        Set(ByVal Value As System.Guid)
            m_runuuid = Value
        End Set
    End Property

    Public Property reportref() As Long
        Get
            Return m_reportref
        End Get
        Set(ByVal Value As Long)
            m_reportref = Value
        End Set
    End Property

    ''' <summary>
    ''' update persists this value, but changeState writes straight to the record and leaves it
    ''' unchanged in memory.
    ''' </summary>
    Public Property state() As Long
        Get
            Return m_state
        End Get
        Set(ByVal Value As Long)
            m_state = Value
        End Set
    End Property


    Public Property starttime() As Date
        Get
            Return m_starttime
        End Get
        Set(ByVal Value As Date)
            m_starttime = Value
        End Set
    End Property


    Public Property endtime() As Date
        Get
            Return m_endtime
        End Get
        Set(ByVal Value As Date)
            m_endtime = Value
        End Set
    End Property

    Public Property created() As Date
        Get
            Return m_created
        End Get
        Set(ByVal Value As Date)
            m_created = Value
        End Set
    End Property


    Public Property finished() As Date
        Get
            Return m_finished
        End Get
        Set(ByVal Value As Date)
            m_finished = Value
        End Set
    End Property

    Public Property interval() As String
        Get
            Return m_interval
        End Get
        Set(ByVal Value As String)
            m_interval = Value
        End Set
    End Property


    Public Property version() As Long
        Get
            Return m_version
        End Get
        Set(ByVal Value As Long)
            m_version = Value
        End Set
    End Property

    Public Property scheduled() As Long
        Get
            Return m_scheduled
        End Get
        Set(ByVal Value As Long)
            m_scheduled = Value
        End Set
    End Property

    Public Property scheduleType() As Long
        Get
            Return m_scheduleType
        End Get
        Set(ByVal Value As Long)
            m_scheduleType = Value
        End Set
    End Property

    Public Property scheduleTime() As Long
        Get
            Return m_scheduleTime
        End Get
        Set(ByVal Value As Long)
            m_scheduleTime = Value
        End Set
    End Property

    Public Property scheduleDate() As Date
        Get
            Return m_scheduleDate
        End Get
        Set(ByVal Value As Date)
            m_scheduleDate = Value
        End Set
    End Property

    Public Property createdByUserRef() As Long
        Get
            Return m_createdByUserRef
        End Get
        Set(ByVal Value As Long)
            m_createdByUserRef = Value
        End Set
    End Property

    ''' <summary>
    ''' Each read opens a connection and queries the user table by m_createdByUserRef, returning the
    ''' first match's name or an empty string when none exists; CInt throws for references outside
    ''' the Integer range.
    ''' </summary>
    Public ReadOnly Property userLogin() As String
        Get
            Dim l_getFilterUser As New tgnmdblib.GetFilterClass
            l_getFilterUser.ObjectType = O_ERMUSER
            Dim l_cndFilterUser As tgnmdblib.CndFilter

            l_cndFilterUser = New tgnmdblib.CndFilterClass

            l_cndFilterUser(P_ID).eq(CInt(m_createdByUserRef))

            Dim l_NMDBSrv As Object
            l_NMDBSrv = New NMRCBase.NMDBSrv(m_nmdbsrvname)

            Dim vectorUser As tgnmdblib.Vector

            vectorUser = l_NMDBSrv.srv.get(l_getFilterUser, l_cndFilterUser)
            If vectorUser.size > 0 Then
                Return vectorUser(0)(P_NAME)
            Else
                Return ""
            End If
        End Get
    End Property


#Region "Filename out"
    ''' <summary>
    ''' Replaces each $REP_...$ token with run data. With cleanResult False the expanded text is
    ''' returned as is; with True, spaces become underscores and every character outside letters,
    ''' digits, underscore and hyphen is removed. Example: "Daily Report $REP_ID$" for run 42
    ''' expands to "Daily Report 42" and cleans to "Daily_Report_42".
    ''' </summary>
    Public Function replaceReportVariables(ByVal namesection As String, ByVal cleanResult As Boolean) As String
        Dim l_filenameOut As String
        Dim l_layoutnr As Object
        Dim l_replReportTitle As Object

        l_filenameOut = namesection

        l_filenameOut = Replace(l_filenameOut, "$REP_NAME$", name)
        l_filenameOut = Replace(l_filenameOut, "$REP_UUID$", m_runuuid.ToString)
        l_filenameOut = Replace(l_filenameOut, "$REP_START_DATE$", utc(m_starttime))
        l_filenameOut = Replace(l_filenameOut, "$REP_END_DATE$", utc(m_endtime))
        l_filenameOut = Replace(l_filenameOut, "$REP_GEN_DATE$", utc(m_created))

        ' The layout number and title come from the run's stored parameters, looked up by the run
        ' id, so both depend on a loaded run.
        l_layoutnr = ReportRunPar.load("reportlayoutprofileref", id, m_nmdbsrvname, "")
        l_filenameOut = Replace(l_filenameOut, "$REP_LAYOUTNR$", l_layoutnr)

        l_filenameOut = Replace(l_filenameOut, "$REP_ID$", m_id)

        If m_scheduled = 1 Then
            l_filenameOut = Replace(l_filenameOut, "$REP_SCHEDULED$", "Scheduled")
        Else
            l_filenameOut = Replace(l_filenameOut, "$REP_SCHEDULED$", "NOTScheduled")
        End If

        l_replReportTitle = ReportRunPar.load("reporttitle", id, m_nmdbsrvname, "")
        ' An empty title becomes NoTitle; the title then has spaces turned into underscores and is
        ' cut to 32 characters, so "Monthly energy report" yields "Monthly_energy_report".
        If l_replReportTitle = "" Then l_replReportTitle = "NoTitle"

        l_filenameOut = Replace(l_filenameOut, "$REP_TITLE$", Left(l_replReportTitle.Replace(" ", "_"), 32))

        ' Reading userLogin runs one more database query on every call.
        l_filenameOut = Replace(l_filenameOut, "$REP_GEN_USER$", Me.userLogin)

        ' Tokens not matched above survive here untouched; in cleaned mode only their dollar signs
        ' are stripped.
        If cleanResult = False Then
            Return l_filenameOut
        End If

        ' Only used for filenameout,saveas
        ' Mark spaces as _
        l_filenameOut = Replace(l_filenameOut, " ", "_")

        ' Remove stange strings
        ' Keeps only digits, ASCII letters, underscore and hyphen. Dots, slashes and
        ' backslashes are dropped as well, so a cleaned result can't carry an extension or
        ' nested folders.
        l_filenameOut = Regex.Replace(l_filenameOut, "[^0-9A-Za-z_\-]", "")

        l_filenameOut = Regex.Replace(l_filenameOut, "\\", "/")

        Return l_filenameOut
    End Function

    ''' <summary>
    ''' Picks the pattern in order: run parameter reportfilename, then setting RS_FILENAME, then
    ''' name_start_end_id with spaces replaced. The result is expanded and cleaned, cached in
    ''' m_filenameout and returned; cleaning drops dots, so the name carries no extension.
    ''' </summary>
    Public Function buildFilenameOut() As String
        Dim l_filenameOut As Object

        l_filenameOut = ReportRunPar.load("reportfilename", id, m_nmdbsrvname, "")
        'return standard filename
        If l_filenameOut = "" Then
            l_filenameOut = Setting.load("RS_FILENAME", 0, m_nmdbsrvname)
        End If
        If l_filenameOut = "" Then
            l_filenameOut = Replace(name & "_" & utc(m_starttime) & "_" & utc(m_endtime) & "_" & m_id, " ", "_")
        End If
        m_filenameout = replaceReportVariables(l_filenameOut, True)
        Return m_filenameout
    End Function

    Public Property filenameout() As String
        Get
            Return m_filenameout
        End Get
        Set(ByVal Value As String)
            m_filenameout = Value
        End Set
    End Property

    ''' <summary>
    ''' Extra folder part for exports, taken from run parameter reportadd2filepath, else setting
    ''' RS_ADD_2_EXP_FOLDER. When both are empty it returns an empty string without expansion,
    ''' otherwise the cleaned expansion, which holds no slashes.
    ''' </summary>
    Public Function add2filepath() As String
        Dim l_add2filepath As Object

        l_add2filepath = ReportRunPar.load("reportadd2filepath", id, m_nmdbsrvname, "")
        'from setting
        If l_add2filepath = "" Then
            l_add2filepath = Setting.load("RS_ADD_2_EXP_FOLDER", 0, m_nmdbsrvname)
        End If
        If l_add2filepath = "" Then
            Return ""
        Else
            Return replaceReportVariables(l_add2filepath, True)
        End If
    End Function

#End Region
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Loads at once; load's result is discarded, so a missing or failing run leaves an instance
    ''' with default field values.
    ''' </summary>
    Public Sub New(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "")
        MyBase.New()
        Call load(reportrunref, nmdbsrvname)
    End Sub

    ''' <summary>
    ''' Reads the run record with the given id into the members and returns True when a row was
    ''' found, False when none matched or anything threw. Null dates fall back to 1900-01-01, the
    ''' schedule date to 2032-01-01, and report reference and schedule time to 0; other fields are
    ''' converted directly, and a failed conversion ends in the Catch.
    ''' </summary>
    Public Function load(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As Boolean

        Dim l_NMDBSrv As Object
        Dim l_getFilter As tgnmdblib.GetFilter
        Dim l_cndFilter As tgnmdblib.CndFilter

        Dim vector As tgnmdblib.Vector
        Dim l_value As Object

        Try

            ' Stored first so later helpers use the same server even if the read below fails.
            m_nmdbsrvname = nmdbsrvname

            l_getFilter = New tgnmdblib.GetFilterClass

            l_getFilter.ObjectType = O_ERMREPORTRUN

            l_cndFilter = New tgnmdblib.CndFilterClass

            l_cndFilter(P_ID).eq(CInt(reportrunref))

            l_NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            vector = l_NMDBSrv.srv.get(l_getFilter, l_cndFilter)

            If vector.size > 0 Then

                m_id = vector(0)(P_ID)

                ' The stored UUID is read as a string and parsed into a System.Guid; text the Guid
                ' constructor can't parse throws and makes load return False.
                m_runuuid = New System.Guid(CStr(vector(0)(ERM_P_UUID).as_string())) 'changes the buidle uuid to string uuid

                l_value = vector(0)(ERM_P_REPORTREF)
                If IsDBNull(l_value) Then
                    m_reportref = Nothing
                Else
                    m_reportref = vector(0)(ERM_P_REPORTREF)
                End If

                l_value = vector(0)(P_START)
                If IsDBNull(l_value) Then
                    m_starttime = "1900-01-01 00:00"
                Else
                    m_starttime = l_value
                End If

                l_value = vector(0)(P_END)
                If IsDBNull(l_value) Then
                    m_endtime = "1900-01-01 00:00"
                Else
                    m_endtime = l_value
                End If

                l_value = vector(0)(P_CREATED)
                If IsDBNull(l_value) Then
                    m_created = "1900-01-01 00:00"
                Else
                    m_created = l_value
                End If

                l_value = vector(0)(P_FINISHED)
                If IsDBNull(l_value) Then
                    m_finished = "1900-01-01 00:00"
                Else
                    m_finished = l_value
                End If

                m_interval = vector(0)(P_INTERVAL)

                m_filenameout = vector(0)(ERM_P_ROIPATH)

                m_state = vector(0)(P_STATUS)
                m_scheduled = vector(0)(ERM_P_SCHEDULED)
                m_scheduleType = vector(0)(ERM_P_SCHEDULETYPE)
                l_value = vector(0)(ERM_P_SCHEDULETIME)
                If IsDBNull(l_value) Then
                    m_scheduleTime = Nothing
                Else
                    m_scheduleTime = l_value
                End If

                l_value = vector(0)(ERM_P_SCHEDULEDATE)
                If IsDBNull(l_value) Then
                    m_scheduleDate = "2032-01-01 00:00"
                Else
                    m_scheduleDate = l_value
                End If

                m_version = vector(0)(P_VERSION)

                m_createdByUserRef = vector(0)(ERM_P_USERREF)


                'read reportspecific paramenters
                init(m_reportref, nmdbsrvname)
                ' init runs only after every run field is set and receives the report reference,
                ' not the run id.
                load = True
            Else
                Dim logger As New NMRCBase.LogFile
                ' A missing row is logged and reported through the return value, not thrown.
                logger.errorLog("Error while reading Reportrun id: """ & reportrunref & """ ", LOG_CAT, "NMRCReport.ErmReportRun.init", 0)
                load = False

            End If

        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, LOG_CAT, "reportrun.load", 0)
            load = False
        End Try

    End Function

    ''' <summary>
    ''' Creates a new run record from the current members and returns its id, or 0 when anything
    ''' throws. Status is always written as STATE_PREPARE_DATA, ROI path and request id as empty,
    ''' created and finished as now, and a fresh UUID is generated. After create the instance
    ''' reloads the new record, so it then represents the new run, and update writes it back once.
    ''' </summary>
    Public Function insert(Optional ByVal nmdbsrvname As String = "") As Long
        Dim l_NMDBSrv As Object
        Dim tempGuid As tgnmdblib.Uuid

        Dim l_id As Object

        Dim l_reportRun As tgnmdblib.Object

        '------------------------------------------------------------------
        '   insert a reportrun, then reload and update it
        '------------------------------------------------------------------

        Debug.Assert(m_reportref <> 0)

        Try
            l_reportRun = New tgnmdblib.Object
            l_reportRun.ObjectType = O_ERMREPORTRUN
            l_reportRun(ERM_P_REPORTREF) = CInt(m_reportref)
            l_reportRun(P_START) = m_starttime
            l_reportRun(P_END) = m_endtime
            l_reportRun(P_STATUS) = CInt(STATE_PREPARE_DATA)
            l_reportRun(P_INTERVAL) = m_interval
            l_reportRun(ERM_P_ROIPATH) = ""
            l_reportRun(ERM_P_SCHEDULED) = CInt(m_scheduled)
            l_reportRun(ERM_P_SCHEDULETYPE) = CInt(m_scheduleType)
            l_reportRun(ERM_P_SCHEDULETIME) = CInt(m_scheduleTime)

            ' Skipped while the date still holds Nothing, leaving the field unset on the new
            ' record.
            If m_scheduleDate <> Nothing Then
                l_reportRun(ERM_P_SCHEDULEDATE) = m_scheduleDate
            End If

            l_reportRun(P_CREATED) = Now
            l_reportRun(P_FINISHED) = Now
            l_reportRun(ERM_P_ROIVERSION) = 1
            l_reportRun(ERM_P_REQUESTID) = ""
            l_reportRun(P_VERSION) = CInt(m_version)
            l_reportRun(ERM_P_USERREF) = CInt(m_createdByUserRef)


            tempGuid = New tgnmdblib.Uuid
            l_reportRun(ERM_P_UUID) = tempGuid.generate

            l_NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            l_NMDBSrv.srv.create(l_reportRun)

            ' The new id is read from the object after create.
            l_id = l_reportRun(P_ID)

            ' Reloading replaces m_id, m_runuuid and the timestamps with the stored values and
            ' sets m_nmdbsrvname to this server.
            Call load(l_id, nmdbsrvname)

            '   after insert we execute update to save filenames etc
            Call update(nmdbsrvname)


            ' l_id is an Object here and is converted to Long for the return value.
            Return l_id

        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, LOG_CAT, "reportrun.insert", 0)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Writes the changeable run fields onto the record whose id equals m_id and returns True, or
    ''' False after logging any exception. Created time, UUID and report reference are not written;
    ''' finished is always set to now, and the ROI path takes the current filenameout, so
    ''' buildFilenameOut must run first for a generated name to be stored.
    ''' </summary>
    Public Function update(Optional ByVal nmdbsrvname As String = "") As Boolean

        Try
            Dim l_NMDBSrv As Object
            Dim l_cndFilter As tgnmdblib.CndFilter
            Dim l_reportRun As tgnmdblib.Object

            l_reportRun = New tgnmdblib.Object
            l_cndFilter = New tgnmdblib.CndFilterClass

            l_reportRun.ObjectType = O_ERMREPORTRUN

            l_reportRun(P_STATUS) = CInt(m_state)
            l_reportRun(P_START) = m_starttime
            l_reportRun(P_END) = m_endtime
            l_reportRun(ERM_P_SCHEDULED) = CInt(m_scheduled)

            l_reportRun(ERM_P_SCHEDULETYPE) = CInt(m_scheduleType)
            l_reportRun(ERM_P_SCHEDULETIME) = CInt(m_scheduleTime)
            If m_scheduleDate <> Nothing Then
                l_reportRun(ERM_P_SCHEDULEDATE) = m_scheduleDate
            End If

            l_reportRun(ERM_P_ROIPATH) = filenameout
            l_reportRun(P_FINISHED) = Now
            l_reportRun(P_VERSION) = CInt(m_version)

            l_cndFilter(P_ID).eq(CInt(m_id))

            l_NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)
            l_NMDBSrv.srv.set(l_reportRun, l_cndFilter)

            Return True

        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, LOG_CAT, "reportrun.update", 0)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Duplicates the current run: clears scheduled, inserts a new record, copies run parameters
    ''' and subscriptions from the old id to the new one and records the old id as parameter
    ''' originalreportrunref. Returns the new id only when every step succeeds, otherwise 0. Because
    ''' insert reloads, this instance describes the copy afterwards.
    ''' </summary>
    Public Function copy(Optional ByVal nmdbsrvname As String = "") As Long
        Dim l_subscription As New Subscription(nmdbsrvname)

        Dim newReportrunref As Long
        Dim returnValue As Long = 0
        Dim oldReportrunref As Long

        oldReportrunref = m_id

        m_scheduled = 0

        newReportrunref = insert(nmdbsrvname)

        ' Any non-zero id counts as success; VB's And evaluates both copy calls even when the
        ' first returns False.
        If newReportrunref Then
            If ReportRunPar.copy(oldReportrunref, newReportrunref, nmdbsrvname) And l_subscription.copy(oldReportrunref, newReportrunref) Then
                'save original reportrunref
                ReportRunPar.insert("originalreportrunref", oldReportrunref, newReportrunref, nmdbsrvname)
                returnValue = newReportrunref
            End If
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Sets only the status of the record with this run's id, through a set call that identifies
    ''' the record by the id on the object instead of a condition filter. Returns True on success,
    ''' False after logging; m_state is not touched, so a later update writes the in-memory state
    ''' back.
    ''' </summary>
    Public Function changeState(ByVal state As Long, Optional ByVal nmdbsrvname As String = "") As Boolean
        Try

            Dim l_NMDBSrv As Object
            Dim l_reportRun As New tgnmdblib.Object

            l_reportRun.ObjectType = O_ERMREPORTRUN

            l_reportRun(P_ID) = CInt(m_id)
            l_reportRun(P_STATUS) = CInt(state)

            l_NMDBSrv = New NMRCBase.NMDBSrv(nmdbsrvname)

            l_NMDBSrv.srv.set(l_reportRun)

            changeState = True

        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, LOG_CAT, "reportrun.changeState", 0)
            changeState = False
        End Try

    End Function

#Region "Static Functions"

    ''' <summary>
    ''' Loads a throwaway instance and returns its name; a missing run and an exception both yield
    ''' the same marker text.
    ''' </summary>
    Public Shared Function getName(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Try
            Dim ReportRun As New ReportRun
            If Not ReportRun.load(reportrunref, nmdbsrvname) Then Return "An error occurred!"
            Return ReportRun.name
        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, "tNMCReport", "getname ( " + reportrunref.ToString + ")", 0)
            Return "An error occurred!"
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as getName, returning the description instead.
    ''' </summary>
    Public Shared Function getDescription(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Try
            Dim ReportRun As New ReportRun
            If Not ReportRun.load(reportrunref, nmdbsrvname) Then Return "An error occurred!"

            Return ReportRun.description

        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, "tNMCReport", "getDescription ( " + reportrunref.ToString + ")", 0)
            Return "An error occurred!"
        End Try
    End Function

    ''' <summary>
    ''' Resolves the time-zone description for a run in two queries. The run parameter timezoneid
    ''' selects daylight-savings rows sorted on the minute offset, keeping the last row's offset;
    ''' that offset is then matched against SYS_TIMEZONE select options joined to their description
    ''' rows, and the last description read is returned. No match leaves the result Nothing, and an
    ''' empty or non-numeric timezoneid fails CInt and returns ERROR.
    ''' </summary>
    Public Shared Function getTimeZone(ByVal reportrunref As Long, Optional ByVal nmdbsrvname As String = "") As String
        Try
            Dim l_description As Object
            Dim l_getFilter As New tgnmdblib.GetFilterClass
            Dim l_cndFilter As tgnmdblib.CndFilter = New tgnmdblib.CndFilterClass
            Dim l_getFilter2 As New tgnmdblib.GetFilterClass
            Dim l_cndFilter2 As tgnmdblib.CndFilter = New tgnmdblib.CndFilterClass
            Dim l_cndFilter3 As tgnmdblib.CndFilter = New tgnmdblib.CndFilterClass
            Dim l_NMDBSrv As Object = New NMRCBase.NMDBSrv(nmdbsrvname)

            Dim l_timeZoneId As Object

            Dim offset As Object
            Dim vector As Object
            Dim vectorItem As Object
            Dim vectorItem2 As Object

            l_timeZoneId = ReportRunPar.load("timezoneid", reportrunref, nmdbsrvname, "")

            l_getFilter.ObjectType = O_ERMDAYLIGHTSAVINGS
            l_getFilter.add_to_sortlist(ERM_P_MINOFFSET, 1)
            l_cndFilter(1).eq(CInt(l_timeZoneId))

            vector = l_NMDBSrv.srv.get(l_getFilter, l_cndFilter)

            ' Only the final iteration's value survives, so with several rows the last one in sort
            ' order wins.
            For Each vectorItem In vector
                offset = vectorItem(ERM_P_MINOFFSET)
            Next vectorItem

            l_getFilter2.ObjectType = O_ERMSELECT
            l_cndFilter2(ERM_P_SELECTGROUP).eq("SYS_TIMEZONE")
            ' An offset that was never set converts to an empty string here.
            l_cndFilter2(ERM_P_OPTIONVALUE).match(CStr(offset))

            l_getFilter2.join(P_1, ERM_P_TDESCRIPTIONREF, O_ERMTDESCRIPTION, P_ID, l_cndFilter3, 0)

            vector = l_NMDBSrv.srv.get(l_getFilter2, l_cndFilter2)

            For Each vectorItem In vector
                ' Each option carries its joined description rows under P_1; again the last one
                ' read is kept.
                For Each vectorItem2 In vectorItem(P_1)
                    l_description = vectorItem2(P_DESCRIPTION)
                Next vectorItem2
            Next vectorItem


            getTimeZone = l_description

            Exit Function

        Catch ex As Exception
            Dim LogFile As New NMRCBase.LogFile
            LogFile.errorLog(ex.ToString, "tNMCReport", "getTimeZone (" + reportrunref.ToString + ")", 0)
            getTimeZone = "ERROR"
            Exit Function
        End Try
    End Function

#End Region

End Class
