Imports NMRCReport
Imports Xunit

Public Class PrepareDataTests
    Inherits DataTest

    ''' <summary>
    ''' Stores a report under the given parent uuid, runs PrepareData and checks that it succeeds
    ''' and moves the run to STATE_RENDER_REPORT. The tests then inspect Log() for the
    ''' template-specific steps.
    ''' </summary>
    Private Function Prepare(ByVal parentuuid As String) As Integer
        Dim run = InsertRun(StoreReport(parentuuid))
        Assert.True(New PrepareData(run.id).doit())
        Assert.Equal(ReportRun.STATE_RENDER_REPORT, New ReportRun(run.id).state)
        Return run.id
    End Function

    <Fact>
    Public Sub AnInventoryTemplateCallsItsComponent()
        Dim id = Prepare("E1A15354-D429-4CC4-BFEF-142EB5196A56")
        Assert.Contains("mainGroupHardware(" & id & ")", Log())
    End Sub

    <Fact>
    Public Sub TheSlamonitorTemplateSeedsTheSlaTablesAndPreparesItsData()
        Dim id = Prepare("DD839CE8-6FAC-4F46-9295-91369B67CF5B")
        Assert.Contains("prepareMOData(" & id & ") useSoltavelStep2=False", Log())
        Assert.Contains("execute: IF not exists (SELECT * FROM SlaSource )", Log())
        Assert.Contains("checkSLASettings executed.", Log())
    End Sub

    <Fact>
    Public Sub SlamonitorStep2PreparesWithoutSeeding()
        Dim id = Prepare("9017C760-E6F8-43FF-8A89-456C26A5C04F")
        Assert.Contains("prepareMOData(" & id & ") useSoltavelStep2=True", Log())
        ' Step 2 calls prepareMOData with the flag set but runs no seeding statements, so no
        ' "execute:" entry is logged.
        Assert.DoesNotContain("execute:", Log())
    End Sub

    <Fact>
    Public Sub AnUnlistedTemplateGoesStraightToRendering()
        Prepare("11111111-2222-3333-4444-555555555555")
        ' A parent uuid that matches no template still reaches the rendering state and logs no
        ' tGSLA work.
        Assert.DoesNotContain("tGSLA", Log())
    End Sub
End Class
