Public Class SmokeTests
    <Fact>
    Public Sub Runs()
        Dim f As New renovation.frmPccI30
        Assert.NotNull(f)
    End Sub
End Class
