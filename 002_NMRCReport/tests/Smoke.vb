Imports Xunit

Public Class Smoke
    <Fact>
    Public Sub ColorCycles()
        ReportBasics.PrintStringAndResetColor("")
        Assert.Equal("#0060A1", ReportBasics.GetColor())
    End Sub
End Class
