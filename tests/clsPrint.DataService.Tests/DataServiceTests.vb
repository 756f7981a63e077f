Public Class DataServiceTests
    <Fact>
    Public Sub Smoke()
        Printing.DirectServicePath = ConfigurationManager.AppSettings("DataService")
        Dim ds = clsDataAccess.ExecuteDataSet("", "select 1")
        Assert.Null(ds)
        Dim c As New IxrinixService.Service1Client()
        Dim m As Object = ""
        Dim b = c.ExecuteDataset(m, "select 1", 5)
        Assert.Equal("x", m)
    End Sub
End Class
