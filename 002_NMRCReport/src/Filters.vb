Imports Microsoft.VisualBasic
Imports System
Imports NMRCBase

''' <summary>
''' Stores the Filter information for a report. The filtervalues are stored as xml fragement
''' comma separated list of ref's for reports like, project,category,company,state.... 
''' or a fix value like documentstate = ACTIVE or OPEN
''' </summary>
Public Class Filters
    Private m_filtername As String = "" ' [filtername] varchar(100) NULL,

    ''' <summary>
    ''' Long matches the decimal(18, 0) column, and the value starts at 0 rather than Nothing.
    ''' </summary>
    Private m_filtertype As Long = 0 ' [filtertype] decimal(18, 0) NULL,

    ''' <summary>
    ''' Holds either a comma separated ref list or a fixed value, so it is kept as an unparsed
    ''' string.
    ''' </summary>
    Private m_filtervalue As String = "" ' [filtervalue] varchar(max) NULL,


    Public Property filtername() As String
        Get
            Return m_filtername
        End Get
        Set(ByVal value As String)
            m_filtername = value
        End Set
    End Property


    Public Property filtertype() As Long
        Get
            Return m_filtertype
        End Get
        Set(ByVal value As Long)
            m_filtertype = value
        End Set
    End Property


    Public Property filtervalue() As String
        Get
            Return m_filtervalue
        End Get
        Set(ByVal value As String)
            m_filtervalue = value
        End Set
    End Property
End Class
