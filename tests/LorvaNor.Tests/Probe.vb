Imports Xunit
Public Class Probe
    <Fact> Public Sub Runs()
        Dim s As New LorvaNor.ContractorService()
        Assert.NotNull(s.Url)
    End Sub
End Class
