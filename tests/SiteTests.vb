Public Class SiteTests

    <Fact>
    Sub EveryPageOpensWithItsFormAndDepartments()
        Dim f = WebForm.SignedIn("FrmActMain1AssSearch.aspx")
        For Each page In {"FrmActMain1AssSearch.aspx", "FrmActMain1Ass.aspx?acmYear=113&acmNo=20&acmNo1=1", "FrmActMain1Group.aspx?acmYear=113&acmNo=10", "FrmM1GroupSearch.aspx"}
            f.Open(page)
            Assert.Equal(HttpStatusCode.OK, f.Status)
            Assert.Contains("<form method=""post""", f.Html)
            If Not page.StartsWith("FrmM1") Then Assert.Contains(">秘書室</option>", f.Html)
        Next
    End Sub

    ' The SQL Server stand-in's SQLite error reaches the page as SqlClient's SqlException.
    <Fact>
    Sub BadStatementComesBackAsSqlException()
        Dim f = New WebForm().Open("FrmActMain1Ass.aspx?acmYear=113&acmNo=20&acmNo1=1")
        f.Post("BtnSearch", "ctl_WhereSql", " And (noSuchColumn = 1)")
        Assert.Equal(HttpStatusCode.InternalServerError, f.Status)
        Assert.Contains("SqlException", f.Html)
        Assert.Contains("no such column: noSuchColumn", f.Html)
    End Sub

End Class
