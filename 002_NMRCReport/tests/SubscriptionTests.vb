Imports System.IO
Imports System.Text
Imports NMRCReport
Imports Xunit

''' <summary>
''' Each test stores runs and subscribers through the DataTest helpers, calls one Subscription
''' method, and then checks the result on the report server under ServerFolder or in the stored link
''' records.
''' </summary>
Public Class SubscriptionTests
    Inherits DataTest

    Private Const Report = "/Service/Report"
    ''' <summary>
    ''' Every link that Subscribe makes points at this render format, and the tests expect its name,
    ''' PDF, to come back in the subscription settings.
    ''' </summary>
    Private ReadOnly Pdf As Integer = StoreFormat("PDF", ".pdf")

    Private Function Client() As RSService.ReportingService
        ' AbsoluteUri turns the folder path into a file URI before the service name is appended,
        ' and each call makes a fresh client.
        Return New RSService.ReportingService With {.Url = New Uri(ServerFolder).AbsoluteUri & "/ReportService.asmx"}
    End Function

    Private Sub Subscribe(ByVal run As Integer, ByVal prop As Integer, ByVal value As String)
        ' The prop decides the kind of subscriber: the tests expect P_EMAIL to give an email
        ' subscription and ERM_P_PATH a file share one.
        Dim subscriber = Store(O_ERMSUBSCRIBER, prop, value)
        Store(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, ERM_P_REPORTRUNREF, run, ERM_P_SUBSCRIBERREF, subscriber, ERM_P_RENDERFORMATREF, Pdf)
    End Sub

    ''' <summary>The settings of the report's one subscription on the server, by name.</summary>
    Private Function TheSubscription(ByRef extension As String, ByRef matchData As String) As Dictionary(Of String, String)
        Dim settings As RSService.ExtensionSettings = Nothing
        Dim parameters As RSService.ParameterValue() = Nothing
        ' Assert.Single fails unless the report has exactly one subscription. Only settings,
        ' matchData and parameters are read back; the other ByRef slots take throwaway values.
        Client().GetSubscriptionProperties(Assert.Single(Client().ListSubscriptions(Report, Nothing)).SubscriptionID, settings, "", Nothing, "", "", matchData, parameters)
        extension = settings.Extension
        Assert.Equal("reportrunref", Assert.Single(parameters).Name)
        ' ToDictionary throws if two settings share a name, so a duplicated setting also fails the
        ' test.
        Return settings.ParameterValues.Cast(Of RSService.ParameterValue).ToDictionary(Function(p) p.Name, Function(p) p.Value)
    End Function

    Private Function NewSubscription(ByVal matchData As String) As String
        Return Client().CreateSubscription(Report, New RSService.ExtensionSettings With {.Extension = "Report Server Email", .ParameterValues = {}}, "", "TimedSubscription", matchData, {})
    End Function

    Private Sub MarkAsRun(ByVal id As String)
        Dim file = Path.Combine(ServerFolder, "subscriptions.xml")
        Dim doc = XDocument.Load(file)
        ' The LastExecuted time is written straight into the server's subscriptions.xml to mark
        ' the subscription as already run. Single throws if the id is not there.
        doc.Root.Elements().Single(Function(e) e.@ID = id).SetAttributeValue("LastExecuted", "2026-01-01T08:00:00")
        doc.Save(file)
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("2008")>
    Public Sub CreateMailsTheReportToEverySubscriber(ByVal version As String)
        NMRCBase.Setting.Save("RS_VERSION", version)
        ' The expected subject, CPU Load for November, shows $REP_NAME$ replaced by the report's
        ' name and $REP_TITLE$ by the reporttitle parameter set below.
        NMRCBase.Setting.Save("RS_SUBSCRIPTION_EMAIL_SUBJECT", "$REP_NAME$ for $REP_TITLE$")
        Dim run = InsertRun(StoreReport())
        ReportRunPar.insert("reporttitle", "November", run.id)
        Subscribe(run.id, P_EMAIL, "a@example.org")
        Subscribe(run.id, P_EMAIL, "b@example.org")

        Assert.True(New Subscription().create(run.id))

        Dim extension = "", matchData = ""
        Dim settings = TheSubscription(extension, matchData)
        Assert.Equal("Report Server Email", extension)
        Assert.Equal("a@example.org;b@example.org", settings("TO"))
        Assert.Equal("CPU Load for November", settings("Subject"))
        Assert.Equal("PDF", settings("RenderFormat"))
        Assert.Contains("<StartDateTime>", matchData)
    End Sub

    <Fact>
    Public Sub CreateForAFileShareSubscriberCarriesTheFileAndTheDecipheredPassword()
        ' The password is saved in the stub's Base64 form and must come back deciphered in the
        ' PASSWORD setting.
        NMRCBase.Setting.Save("RS_SUBSCRIPTION_FILESHARE_PASSWORD", Convert.ToBase64String(Encoding.UTF8.GetBytes("secret")))
        Dim run = InsertRun(StoreReport())
        run.filenameout = "cpu"
        run.update()
        Subscribe(run.id, ERM_P_PATH, "\\archive\reports")

        Assert.True(New Subscription().create(run.id))

        Dim extension = "", matchData = ""
        Dim settings = TheSubscription(extension, matchData)
        Assert.Equal("Report Server FileShare", extension)
        Assert.Equal("cpu", settings("FILENAME"))
        Assert.Equal("\\archive\reports", settings("PATH"))
        ' File share settings use the key RENDER_FORMAT, while email settings use RenderFormat.
        Assert.Equal("PDF", settings("RENDER_FORMAT"))
        Assert.Equal("secret", settings("PASSWORD"))
    End Sub

    <Fact>
    Public Sub CreateWithoutSubscribersCreatesNothing()
        Dim run = InsertRun(StoreReport())
        ' Having no subscribers is not a failure: create still returns True but puts nothing on
        ' the server.
        Assert.True(New Subscription().create(run.id))
        Assert.Empty(Client().ListSubscriptions(Report, Nothing))
    End Sub

    <Fact>
    Public Sub CopyReplacesTheTargetsSubscribers()
        Subscribe(5, P_EMAIL, "a@example.org")
        Subscribe(5, P_EMAIL, "b@example.org")
        Subscribe(6, P_EMAIL, "old@example.org")
        Dim sources = Records(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, ERM_P_REPORTRUNREF, 5).Select(Function(r) CInt(r(ERM_P_SUBSCRIBERREF)))

        Assert.True(New Subscription().copy(5, 6))

        ' After copy, the target lists the source's subscriber ids in the same order and its old
        ' subscriber is gone; the subscriber ids are shared, not duplicated.
        Assert.Equal(sources, Records(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, ERM_P_REPORTRUNREF, 6).Select(Function(r) CInt(r(ERM_P_SUBSCRIBERREF))))
        Assert.Equal(2, Records(O_ERMREPORTRUNSUBSCRIBERRENDERFORMAT, ERM_P_REPORTRUNREF, 5).Count)
    End Sub

    <Fact>
    Public Sub DeleteOutdatedSubscriptionsDeletesOnlyThoseThatHaveRun()
        Dim ran = NewSubscription("")
        Dim pending = NewSubscription("")
        MarkAsRun(ran)

        ' Call is needed because a statement can't start with New.
        Call New Subscription().deleteOutdatedSubscriptions(Report)

        Assert.Equal(pending, Assert.Single(Client().ListSubscriptions(Report, Nothing)).SubscriptionID)
    End Sub

    <Fact>
    Public Sub RefreshSubscriptionsMovesAnOverdueStartThatHasNeverRun()
        Dim start = "<ScheduleDefinition><StartDateTime>2026-01-01T10:00:00.000{0}</StartDateTime></ScheduleDefinition>"
        Dim overdue = NewSubscription(String.Format(start, "+01:00"))
        ' This one also has a past start, but with the expected count of one, this +02:00
        ' subscription is left alone.
        NewSubscription(String.Format(start, "+02:00"))
        MarkAsRun(NewSubscription(String.Format(start, "+01:00")))
        NewSubscription("<ScheduleDefinition><StartDateTime>2999-01-01T10:00:00.000+01:00</StartDateTime></ScheduleDefinition>")

        Assert.Equal(1, New Subscription().refreshSubscriptions(Report))

        Dim matchData = ""
        Client().GetSubscriptionProperties(overdue, Nothing, "", Nothing, "", "", matchData, Nothing)
        ' 15 is the length of <StartDateTime>, so the next 19 characters are the start as
        ' yyyy-MM-ddTHH:mm:ss. With no fraction or offset, it parses as a local time that can be
        ' compared with Now.
        Dim moved = Date.Parse(matchData.Substring(matchData.IndexOf("<StartDateTime>") + 15, 19))
        ' The moved start must lie about five minutes from now.
        Assert.InRange(moved, Now.AddMinutes(4), Now.AddMinutes(6))
        Assert.Contains(".000+01:00</StartDateTime>", matchData)
        ' A second pass finds nothing to move, because the moved start is no longer in the past.
        Assert.Equal(0, New Subscription().refreshSubscriptions(Report))
    End Sub
End Class
