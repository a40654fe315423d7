' Holds one report record from the NMDB store. The constants name the report object type and its
' property ids, and private fields back plain read/write properties for the id, the UUIDs, name,
' description, template file name and path, topic reference and deleted state. A report is built
' either empty or from a store reference or a UUID string; in the latter two cases the constructor
' hands loading to init or initByUUID with the optional server name. The properties do no
' validation and no store access, so setting them changes only this instance.
Imports NMRCBase
Partial Public Class Report

    Private Const LOG_CAT = "NMRCReport"

    'name="O_ERMREPORT">
    Private Const O_ERMREPORT = 9488

    'Prop Reference of P_ID
    Private Const P_ID = 1

    'Prop Reference of P_NAME
    Private Const P_NAME = 16

    'Prop Reference of P_DESCRIPTION
    Private Const P_DESCRIPTION = 17

    'Prop Reference of ERM_P_ROXNAME
    Private Const ERM_P_ROXNAME = 9632

    'Prop Reference of ERM_P_ROXPATH
    Private Const ERM_P_ROXPATH = 9633

    'Prop Reference of ERM_P_PATH
    Private Const ERM_P_PATH = 10476

    'Prop Reference of ERM_P_RTCPRODUCT
    Private Const ERM_P_RTCPRODUCT = 9634

    'Prop Reference of ERM_P_MANDANT
    Private Const ERM_P_MANDANT = 9477

    'Prop Reference of ERM_P_UUID
    Private Const ERM_P_UUID = 9999

    ' Parent Report UUID
    Private Const ERM_P_PARENTUUID = 10644

    'Prop Reference of P_VERSION
    Private Const P_VERSION = 1296

    ' Prop Reference of ERM_P_REPORTTOPICREF
    Private Const ERM_P_REPORTTOPICREF = 10645

    ' Report state  ERM_S_REPORTSTATENONE + ERM_S_REPORTSTATEDELETED
    Private Const ERM_P_STATE = 9990
    Private Const P_DELETED = 4

    ' Variables
    Private m_id As Long
    ''' <summary>
    ''' Both UUIDs are Guid value types, so they are never Nothing, only left at the default when
    ''' unset.
    ''' </summary>
    Private m_parentreportuuid As System.Guid
    Private m_reportuuid As System.Guid
    Private m_name As String
    Private m_description As String

    ' {}.tmpl (.orf,.prpt)
    Private m_filename As String

    ' TPL path
    Private m_filepath As String
    Private m_reporttopicref As Long
    ''' <summary>
    ''' Kept as a Long rather than a Boolean, so it holds a number instead of a true/false flag.
    ''' </summary>
    Private m_deleted As Long


    ' Properies 

    Public Property id() As Long
        Get
            Return Me.m_id
        End Get
        Set(ByVal value As Long)
            Me.m_id = value
        End Set
    End Property

    Public Property reportuuid() As System.Guid
        Get
            Return Me.m_reportuuid
        End Get
        Set(ByVal value As System.Guid)
            Me.m_reportuuid = value
        End Set
    End Property

    Public Property parentreportuuid() As System.Guid
        Get
            Return Me.m_parentreportuuid
        End Get
        Set(ByVal value As System.Guid)
            Me.m_parentreportuuid = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return Me.m_name
        End Get
        Set(ByVal value As String)
            Me.m_name = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return Me.m_description
        End Get
        Set(ByVal Value As String)
            Me.m_description = Value
        End Set
    End Property

    Public Property filename() As String
        Get
            Return Me.m_filename
        End Get
        Set(ByVal value As String)
            Me.m_filename = value
        End Set
    End Property

    Public Property filepath() As String
        Get
            Return Me.m_filepath
        End Get
        Set(ByVal value As String)
            Me.m_filepath = value
        End Set
    End Property

    Public Property reporttopicref() As Long
        Get
            Return Me.m_reporttopicref
        End Get
        Set(ByVal value As Long)
            Me.m_reporttopicref = value
        End Set
    End Property

    Public Property deleted() As Long
        Get
            Return Me.m_deleted
        End Get
        Set(ByVal value As Long)
            Me.m_deleted = value
        End Set
    End Property


    ' Constructor()
    Sub New()
        ' Leaves every field at its default: 0 for the Long fields, Nothing for the strings and a
        ' default Guid for both UUIDs.
        MyBase.New()
    End Sub

    ' Constructor(reportref)
    Public Sub New(ByVal reportref As Long, Optional ByVal nmdbsrvname As String = "")
        ' All field values come from init for the given reference and server name.
        init(reportref, nmdbsrvname)
    End Sub

    Public Sub New(ByVal reportuuid As String, Optional ByVal nmdbsrvname As String = "")
        ' Takes the UUID as a string, not a System.Guid, and passes it unparsed to initByUUID.
        initByUUID(reportuuid, nmdbsrvname)
    End Sub

End Class
