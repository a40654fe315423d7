' Stand-in for the ReportExecution2005.asmx web service client (NMRCReport.RS2008Service) and its
' types, a generated web reference in the original. Its calls go to the report server stand-in.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace NMRCReport.RS2008Service

    Public Class ParameterValue
        Public Property Name As String
        Public Property Value As String
    End Class

    Public Class Warning
    End Class

    Public Class ExecutionHeader
        Public Property ExecutionID As String
    End Class

    Public Class ExecutionInfo
        Public Property ExecutionID As String
    End Class

    <WebServiceBinding(Name:="ReportExecutionServiceSoap")>
    Public Class ReportExecutionService
        Inherits SoapHttpClientProtocol

        ''' <summary>The report path and parameters of each execution started here, by id.</summary>
        Private ReadOnly m_executions As New Dictionary(Of String, KeyValuePair(Of String, ParameterValue()))

        Public Property ExecutionHeaderValue As ExecutionHeader

        ''' <summary>
        ''' HistoryID is ignored; the real service loads that history snapshot.
        ''' </summary>
        Public Function LoadReport(ByVal Report As String, ByVal HistoryID As String) As ExecutionInfo
            ReportServerStandIn.ParameterNames(Url, Report)
            If ExecutionHeaderValue Is Nothing Then ExecutionHeaderValue = New ExecutionHeader
            ExecutionHeaderValue.ExecutionID = Guid.NewGuid().ToString()
            m_executions(ExecutionHeaderValue.ExecutionID) = New KeyValuePair(Of String, ParameterValue())(Report, Nothing)
            Return New ExecutionInfo With {.ExecutionID = ExecutionHeaderValue.ExecutionID}
        End Function

        Private Function Execution() As KeyValuePair(Of String, ParameterValue())
            If ExecutionHeaderValue Is Nothing OrElse ExecutionHeaderValue.ExecutionID Is Nothing OrElse Not m_executions.ContainsKey(ExecutionHeaderValue.ExecutionID) Then
                Throw New Exception("No report has been loaded for this execution.")
            End If
            Return m_executions(ExecutionHeaderValue.ExecutionID)
        End Function

        ''' <summary>
        ''' ParameterLanguage is ignored here, while the real service uses it to read the values.
        ''' </summary>
        Public Function SetExecutionParameters(ByVal Parameters As ParameterValue(), ByVal ParameterLanguage As String) As ExecutionInfo
            m_executions(ExecutionHeaderValue.ExecutionID) = New KeyValuePair(Of String, ParameterValue())(Execution().Key, Parameters)
            Return New ExecutionInfo With {.ExecutionID = ExecutionHeaderValue.ExecutionID}
        End Function

        ''' <summary>
        ''' DeviceInfo is ignored and Encoding left unset here; the real service applies the device
        ''' settings and returns the encoding.
        ''' </summary>
        Public Function Render(ByVal Format As String, ByVal DeviceInfo As String, ByRef Extension As String, ByRef MimeType As String, ByRef Encoding As String, ByRef Warnings As Warning(), ByRef StreamIds As String()) As Byte()
            Warnings = New Warning() {}
            Return ReportServerStandIn.Render(Url, Execution().Key, Format, Execution().Value, Extension, MimeType, StreamIds)
        End Function

        Public Function RenderStream(ByVal Format As String, ByVal StreamID As String, ByVal DeviceInfo As String, ByRef Encoding As String, ByRef MimeType As String) As Byte()
            Return ReportServerStandIn.RenderStream(Url, Execution().Key, StreamID, MimeType)
        End Function
    End Class

End Namespace
