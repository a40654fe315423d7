' Holds the format, suffix and display name of one render-format database record, looked up by id.
' The id constructor runs load, which copies the first matching record's fields; otherwise all
' three stay empty strings.
Imports NMRCBase

Public Class RenderFormat
    Private Const LOG_CAT As String = "RENDERFORMAT"
    Private Const O_ERMRENDERFORMAT As Integer = 9841
    Private Const P_ID As Integer = 1
    Private Const ERM_P_FORMAT As Integer = 10648
    Private Const ERM_P_SUFFIX As Integer = 10649
    Private Const ERM_P_DISPLAYNAME As Integer = 10082

    Private m_str_DisplayName As String = ""
    Private m_str_Format As String = ""
    Private m_str_Suffix As String = ""

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The load result is discarded, so a missing record still yields an object with empty values.
    ''' </summary>
    Public Sub New(ByVal renderformatref As Long)
        load(renderformatref)
    End Sub

    Public Function load(ByVal renderformatref As Long) As Boolean
        Try
            Dim c_db As New NMDBSrv("")
            Dim c_filter As New tgnmdblib.GetFilter
            Dim c_cnd As New tgnmdblib.CndFilter
            ' CInt throws on ids outside Integer range; the catch below turns that into False.
            c_cnd(P_ID).eq(CInt(renderformatref))
            c_filter.ObjectType = O_ERMRENDERFORMAT

            Dim c_formats As tgnmdblib.Vector = c_db.srv.Get(c_filter, c_cnd)
            ' Only the first match is used; no match returns False without touching the fields.
            If c_formats.size() > 0 Then
                m_str_Format = c_formats(0)(ERM_P_FORMAT)
                m_str_Suffix = c_formats(0)(ERM_P_SUFFIX)
                m_str_DisplayName = c_formats(0)(ERM_P_DISPLAYNAME)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim log As New LogFile
            log.errorLog(ex.ToString, LOG_CAT, "renderformat.load", 0)
            Return False
        End Try
    End Function

    Public ReadOnly Property Displayname() As String
        Get
            Return m_str_DisplayName
        End Get
    End Property

    Public ReadOnly Property Format() As String
        Get
            Return m_str_Format
        End Get
    End Property

    Public ReadOnly Property Suffix() As String
        Get
            Return m_str_Suffix
        End Get
    End Property
End Class
