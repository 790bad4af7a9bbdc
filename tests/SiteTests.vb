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

    ' A database error (an edit onto a key that is taken) reaches the page as SqlClient's
    ' SqlException and is shown as a message.
    <Fact>
    Sub DatabaseErrorIsShown()
        Dim f = New WebForm().Open("FrmActMain1Ass.aspx?acmYear=113&acmNo=20&acmNo1=1")
        Assert.Contains("UNIQUE constraint failed", f.Post("BtnEdit").Post("BtnSave", "ctl_AssNo", "2").Alerts())
    End Sub

End Class
