' Stand-in for the ReportService2005.asmx web service client (NMRCReport.RS2008) and its types,
' a generated web reference in the original. Its calls go to the report server stand-in.
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace NMRCReport.RS2008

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

    <WebServiceBinding(Name:="ReportingService2005Soap")>
    Public Class ReportingService2005
        Inherits SoapHttpClientProtocol

        Public Function CreateSubscription(ByVal Report As String, ByVal ExtensionSettings As ExtensionSettings, ByVal Description As String, ByVal EventType As String, ByVal MatchData As String, ByVal Parameters As ParameterValue()) As String
            Return ReportServerStandIn.CreateSubscription(Url, Report, ExtensionSettings, Description, EventType, MatchData, Parameters)
        End Function

        Public Function ListSubscriptions(ByVal Report As String, ByVal Owner As String) As Subscription()
            ' Owner is ignored here, and every subscription of the report is listed, unlike the
            ' real service, which lists only that owner's subscriptions when one is given.
            Return ReportServerStandIn.Subscriptions(Url, Report).Select(Function(e) New Subscription With {.SubscriptionID = e.@ID, .LastExecuted = ReportServerStandIn.LastExecuted(e).GetValueOrDefault(), .LastExecutedSpecified = ReportServerStandIn.LastExecuted(e).HasValue}).ToArray()
        End Function

        ''' <summary>Returns the owner; the other properties come back through the ByRef arguments.</summary>
        Public Function GetSubscriptionProperties(ByVal SubscriptionID As String, ByRef ExtensionSettings As ExtensionSettings, ByRef Description As String, ByRef Active As Object, ByRef Status As String, ByRef EventType As String, ByRef MatchData As String, ByRef Parameters As ParameterValue()) As String
            Dim e = ReportServerStandIn.FindSubscription(Url, SubscriptionID)
            ExtensionSettings = New ExtensionSettings With {.Extension = e.@Extension, .ParameterValues = e.<Setting>.Select(Function(s) CType(New ParameterValue With {.Name = s.@Name, .Value = s.@Value}, ParameterValueOrFieldReference)).ToArray()}
            Description = e.@Description
            ' Active is always True in this stub, whereas the real service returns an ActiveState
            ' object here.
            Active = True
            Status = If(ReportServerStandIn.LastExecuted(e).HasValue, "Done", "New Subscription")
            EventType = e.@EventType
            MatchData = e.<MatchData>.Value
            Parameters = e.<Parameter>.Select(Function(p) New ParameterValue With {.Name = p.@Name, .Value = p.@Value}).ToArray()
            Return Environment.UserName
        End Function

        Public Sub SetSubscriptionProperties(ByVal SubscriptionID As String, ByVal ExtensionSettings As ExtensionSettings, ByVal Description As String, ByVal EventType As String, ByVal MatchData As String, ByVal Parameters As ParameterValue())
            ReportServerStandIn.SetSubscription(Url, SubscriptionID, ExtensionSettings, Description, EventType, MatchData, Parameters)
        End Sub

        Public Sub DeleteSubscription(ByVal SubscriptionID As String)
            ReportServerStandIn.DeleteSubscription(Url, SubscriptionID)
        End Sub
    End Class

End Namespace
