Imports NMRCBase.Setting
Imports NMRCBase
''' <summary>
''' Holds a report server base URL and builds its SOAP endpoint from it, picking the endpoint file
''' by the RS_VERSION setting read for nmdbsrvname. The parameterless constructor takes the URL from
''' RS_SERVER and nmdbsrvname from the registry. isURLvalid checks the endpoint by listing reports
''' through RenderReport.
''' </summary>
Public Class ReportService
  Const LOG_CAT As String = "NMRCReport"
  Private my_url As String
  Private my_url_service As String
  Private my_logfile As LogFile
  Private nmdbsrvname As String

  Public Property url()
    Get
      Return my_url
    End Get
    Set(ByVal value)
      my_url = value
    End Set
  End Property
  Public Property url_service()
    Get
      ' "2008" selects the ReportService2005.asmx endpoint; any other value selects
      ' ReportService.asmx.
      If NMRCBase.Setting.load("RS_VERSION", , nmdbsrvname) = "2008" Then
        ' For a base URL X this gives X/ReportService2005.asmx.
        Return my_url & "/ReportService2005.asmx"
      Else
        Return my_url & "/ReportService.asmx"
      End If
    End Get
    Set(ByVal value)
      my_url_service = value
    End Set
  End Property

  Public Sub new()
    my_url = NMRCBase.Setting.load("RS_SERVER")
    Dim myreg As Object = New NMRCBase.Registry
    nmdbsrvname = myreg.read("nmdbsrvname", "", myreg.PATH_TGRC)
  End Sub


  ''' <summary>
  ''' nmdbsrvname stays Nothing with this constructor.
  ''' </summary>
  Public Sub new(ByVal url)
    my_url = url
  End Sub

  Public Function isURLvalid() As Boolean
    ' Any exception during construction or listing returns False, so unreachable servers and
    ' malformed URLs look alike.
    Try
      Dim myrender As New NMRCReport.RenderReport
      ' The service endpoint of this instance's url.
      myrender.getReports(url_service)
      Return True
    Catch ex As Exception
      Return False

    End Try

  End Function


End Class
