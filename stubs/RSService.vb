' Stand-in for the ReportService.asmx web service client (NMRCReport.RSService) and its types,
' a generated web reference in the original. Its calls go to the report server stand-in.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace NMRCReport.RSService

    Public Class ParameterValueOrFieldReference
    End Class

    Public Class ParameterValue
        Inherits ParameterValueOrFieldReference
        Public Property Name As String
        Public Property Value As String
    End Class

    Public Class ExtensionSettings
        Public Property Extension As String
        Public Property ParameterValues As ParameterValueOrFieldReference()
    End Class

    Public Class Subscription
        Public Property SubscriptionID As String
        Public Property LastExecuted As Date
        Public Property LastExecutedSpecified As Boolean
    End Class

    Public Class ScheduleDefinition
        Public Property StartDateTime As Date
        Public Property EndDate As Date
        Public Property EndDateSpecified As Boolean
        Public Property Item As Object
    End Class

    Public Enum ItemTypeEnum
        Unknown
        Folder
        Report
    End Enum

    Public Class CatalogItem
        Public Property Name As String
        Public Property Path As String
        Public Property Type As ItemTypeEnum
    End Class

    Public Class ReportParameter
        Public Property Name As String
    End Class

    Public Class Warning
    End Class

    <WebServiceBinding(Name:="ReportingServiceSoap")>
    Public Class ReportingService
        Inherits SoapHttpClientProtocol

        ''' <summary>The execution endpoint offers none of this client's calls: there they fail as on a server.</summary>
        Private Function Service() As String
            If Url IsNot Nothing AndAlso Url.EndsWith("/ReportExecution2005.asmx", StringComparison.OrdinalIgnoreCase) Then
                Throw New SoapException("The operation is not offered at " & Url & ".", SoapException.ClientFaultCode)
            End If
            Return Url
        End Function

        Public Function ListChildren(ByVal Item As String, ByVal Recursive As Boolean) As CatalogItem()
            Return ReportServerStandIn.Catalog(Service(), Item, Recursive).Select(Function(c) New CatalogItem With {.Name = c(0), .Path = c(1), .Type = If(c(2), ItemTypeEnum.Folder, ItemTypeEnum.Report)}).ToArray()
        End Function

        ''' <summary>
        ''' Only names come back, and ForRendering and Values are ignored; the real service also
        ''' returns each parameter's type, prompt, defaults and valid values.
        ''' </summary>
        Public Function GetReportParameters(ByVal Report As String, ByVal HistoryID As String, ByVal ForRendering As Boolean, ByVal Values As ParameterValue(), ByVal Credentials As Object) As ReportParameter()
            Return ReportServerStandIn.ParameterNames(Service(), Report).Select(Function(n) New ReportParameter With {.Name = n}).ToArray()
        End Function

        ''' <summary>
        ''' DeviceInfo, HistoryID and ShowHideToggle are ignored here, though the real service
        ''' applies them, and ParametersUsed just echoes the input instead of the values actually
        ''' used.
        ''' </summary>
        Public Function Render(ByVal Report As String, ByVal Format As String, ByVal HistoryID As String, ByVal DeviceInfo As String, ByVal Parameters As ParameterValue(), ByVal Credentials As Object, ByVal ShowHideToggle As String, ByRef Extension As String, ByRef MimeType As String, ByRef ParametersUsed As ParameterValue(), ByRef Warnings As Warning(), ByRef StreamIds As String()) As Byte()
            ParametersUsed = Parameters
            Warnings = New Warning() {}
            Return ReportServerStandIn.Render(Service(), Report, Format, Parameters, Extension, MimeType, StreamIds)
        End Function

        Public Function RenderStream(ByVal Report As String, ByVal Format As String, ByVal StreamID As String, ByVal HistoryID As String, ByVal DeviceInfo As String, ByVal Parameters As ParameterValue(), ByRef Encoding As String, ByRef MimeType As String) As Byte()
            Return ReportServerStandIn.RenderStream(Service(), Report, StreamID, MimeType)
        End Function

        Public Function CreateSubscription(ByVal Report As String, ByVal ExtensionSettings As ExtensionSettings, ByVal Description As String, ByVal EventType As String, ByVal MatchData As String, ByVal Parameters As ParameterValue()) As String
            Return ReportServerStandIn.CreateSubscription(Service(), Report, ExtensionSettings, Description, EventType, MatchData, Parameters)
        End Function

        ''' <summary>
        ''' Owner is ignored here; the real service lists only that owner's subscriptions.
        ''' </summary>
        Public Function ListSubscriptions(ByVal Report As String, ByVal Owner As String) As Subscription()
            Return ReportServerStandIn.Subscriptions(Service(), Report).Select(Function(e) New Subscription With {.SubscriptionID = e.@ID, .LastExecuted = ReportServerStandIn.LastExecuted(e).GetValueOrDefault(), .LastExecutedSpecified = ReportServerStandIn.LastExecuted(e).HasValue}).ToArray()
        End Function

        ''' <summary>Returns the owner; the other properties come back through the ByRef arguments.</summary>
        Public Function GetSubscriptionProperties(ByVal SubscriptionID As String, ByRef ExtensionSettings As ExtensionSettings, ByRef Description As String, ByRef Active As Object, ByRef Status As String, ByRef EventType As String, ByRef MatchData As String, ByRef Parameters As ParameterValue()) As String
            Dim e = ReportServerStandIn.FindSubscription(Service(), SubscriptionID)
            ExtensionSettings = New ExtensionSettings With {.Extension = e.@Extension, .ParameterValues = e.<Setting>.Select(Function(s) CType(New ParameterValue With {.Name = s.@Name, .Value = s.@Value}, ParameterValueOrFieldReference)).ToArray()}
            Description = e.@Description
            ' Active is always True and the owner is the local user name here, not the stored
            ' state and owner the real service returns.
            Active = True
            Status = If(ReportServerStandIn.LastExecuted(e).HasValue, "Done", "New Subscription")
            EventType = e.@EventType
            MatchData = e.<MatchData>.Value
            Parameters = e.<Parameter>.Select(Function(p) New ParameterValue With {.Name = p.@Name, .Value = p.@Value}).ToArray()
            Return Environment.UserName
        End Function

        Public Sub SetSubscriptionProperties(ByVal SubscriptionID As String, ByVal ExtensionSettings As ExtensionSettings, ByVal Description As String, ByVal EventType As String, ByVal MatchData As String, ByVal Parameters As ParameterValue())
            ReportServerStandIn.SetSubscription(Service(), SubscriptionID, ExtensionSettings, Description, EventType, MatchData, Parameters)
        End Sub

        Public Sub DeleteSubscription(ByVal SubscriptionID As String)
            ReportServerStandIn.DeleteSubscription(Service(), SubscriptionID)
        End Sub
    End Class

End Namespace
