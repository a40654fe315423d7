' Keeps the scheduler's state as a series of records. Each setState call creates a new record
' holding the status and the current time, and getState reads back the record with the highest id.
' The constructor loads that latest record into m_state and m_lastrun. stateName turns a state
' value into a message.
Imports tgnmdblib
Imports NMRCBase

Public Class Schedulerun

    Private Const O_ERMSCHEDULERUN As Integer = 9843
    Private Const P_ID As Integer = 1
    Private Const ERM_P_LASTRUN As Integer = 10203
    Private Const P_STATUS As Integer = 1541
    Private Const SORT_DESC As Integer = 2

    Private m_srv As Object = New NMDBSrv("")

    Public Const ERROROCCURRED As Long = -1
    Public Const READY As Long = 0
    Public Const INPROGRESS As Long = 1

    ''' <summary>
    ''' These hold the values read by getState, and the properties below expose them.
    ''' </summary>
    Private m_lastrun As Date = New DateTime()
    Private m_state As Long = 0

    ''' <summary>
    ''' The property is typed Object, so a value assigned to it is converted to Long when it is
    ''' stored.
    ''' </summary>
    Public Property state() As Object
        Get
            Return m_state
        End Get
        Set(ByVal Value As Object)
            m_state = Value
        End Set
    End Property

    Public Property lastrun() As Object
        Get
            Return m_lastrun
        End Get
        Set(ByVal Value As Object)
            m_lastrun = Value
        End Set
    End Property

    Public Sub New()
        Call getState()
    End Sub

    '------------------------------------------------------------
    'read the last state from the db by an get 
    'sorted by cdatetime.  
    'The state an the date could will be stored
    'at the member attributes m_state and m_lastrun
    '------------------------------------------------------------
    Public Function getState() As Boolean
        ' Resetting first means that when no record exists, or the query throws, the state reads
        ' as ERROROCCURRED and lastrun is Nothing.
        Try

            m_lastrun = Nothing
            m_state = ERROROCCURRED


            Dim srv As New NMDBSrv()
            Dim fGetFirst As GetFilter = New GetFilterClass()
            fGetFirst.set("objecttype", O_ERMSCHEDULERUN)
            fGetFirst.set("maxnumberofobjects", 1)
            ' Sorting by id in descending order and taking only one object gives the record
            ' created most recently.
            fGetFirst.add_to_sortlist(P_ID, SORT_DESC)


            Dim fCndFirst As CndFilter = New CndFilterClass()

            Dim lLastRun As Vector = srv.srv().get(fGetFirst, fCndFirst)
            If lLastRun.size() > 0 Then
                m_lastrun = lLastRun(0)(ERM_P_LASTRUN)
                m_state = lLastRun(0)(P_STATUS)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Dim lLog As LogFile = New LogFile()
            Call lLog.errorLog("Error:" & ex.ToString(), "tNMCReport", "Schedulrun.getState")
            Return False
        End Try
    End Function

    '-------------------------------------------------------------------
    '-->STATE-1<--
    '
    Public Function setState(ByVal state As Long) As Boolean
        ' An existing record is never changed: every call adds a new one, stamped with the time of
        ' the call. The result is True once create returns, and False after a logged exception.
        Try
            Dim srv As New NMDBSrv("")
            Dim Obj As tgnmdblib.[Object] = New ObjectClass()
            Obj.ObjectType = O_ERMSCHEDULERUN
            Obj(P_STATUS) = CInt(state)
            Obj(ERM_P_LASTRUN) = Now()
            Call srv.srv().create(Obj)
            Return True

        Catch ex As Exception
            Dim lLog As LogFile = New LogFile()
            Call lLog.errorLog("Error:" & ex.ToString(), "tNMCReport", "schedulrun.setState", 0)
            Return False
        End Try
    End Function


    Public Function stateName() As String
        Return stateName(m_state)
    End Function

    ''' <summary>
    ''' Any value other than the three state constants, including one read from the store, gives the
    ''' generic message.
    ''' </summary>
    Public Function stateName(ByVal state As Long) As String
        Select Case state
            Case ERROROCCURRED
                Return "An error occurred during report generation!"
            Case READY
                Return "Ok"
            Case INPROGRESS
                Return "Report generation in progress!"
            Case Else
                Return "An error occurred! State not defined!"
        End Select
    End Function


End Class
