Public Class ShellTests
    <Fact>
    Public Sub UpdateDbTakesTheSchemaTo2026()
        Dim site As TestSite = New TestSite("shell").WithSite()
        Try
            Assert.Equal("2026.1", site.Form.Config.PDbVersion)
            Assert.Equal("2026.1", Sql(site.Name, "select value from sys.extended_properties where class=0 and name='version'").Rows(0)(0))
            Assert.NotNull(site.Form.GetPlugin("apps"))
        Finally
            site.Close()
        End Try
    End Sub
End Class
