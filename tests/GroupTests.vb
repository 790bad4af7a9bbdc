' FrmActMain1Group, signed in with the working year 113.
Public Class GroupTests

    Private Shared Function Open(query As String) As WebForm
        ' SignedIn first posts the sign-in form with working year 113, then lands on this page
        ' with the given query.
        Return WebForm.SignedIn("FrmActMain1Group.aspx" & query)
    End Function

    ' Ticks the grid rows given as row, source case number pairs ("03", "1": the second row) and saves.
    Private Shared Function Save(f As WebForm, ParamArray rows() As String) As WebForm
        ' rows is a flat list of row id and source number pairs. For example, Save(f, "03", "1",
        ' "04", "1") posts four fields for ctl03 and four for ctl04. An odd count makes rows(i +
        ' 1) go out of range.
        Dim pairs As New List(Of String)
        For i = 0 To rows.Length - 1 Step 2
            pairs.AddRange({"GridView1$ctl" & rows(i) & "$CBSelect", "on", "GridView1$ctl" & rows(i) & "$TBAcmSourNo1", rows(i + 1)})
        Next
        Return f.Post("btnSave", pairs.ToArray())
    End Function

    <Fact>
    Sub OpenShowsTheDocumentNumberLocked()
        Dim f = Open("?acmYear=113&acmNo=10")
        ' The word number input must appear with disabled after its value. Being disabled,
        ' FormFields never posts it.
        Assert.Matches("<input type=""text"" value=""群組字第10號""[^>]*disabled", f.Html)
        ' The same session is reused. Without acmWordNum the number is built from acmNo, and with
        ' acmWordNum that text is shown as given.
        Assert.Equal("群組字第13號", f.Open("FrmActMain1Group.aspx?acmNo=13").Value("ctl_acmWordNum"))
        Assert.Equal("來文", f.Open("FrmActMain1Group.aspx?acmNo=13&acmWordNum=來文").Value("ctl_acmWordNum"))
    End Sub

    <Fact>
    Sub SearchNarrowsByMemoAndCaseNumber()
        Dim f = Open("?acmYear=113&acmNo=13")
        Assert.Equal({"乙"}, f.Post("BtnSearch", "ctl_AcmMemo", "乙").Column(3))
        ' Column 3 is the memo. Clearing the memo and giving AcmTopNo1 filters by case number
        ' alone.
        Assert.Equal({"甲", "丙"}, f.Post("BtnSearch", "ctl_AcmMemo", "", "ctl_AcmTopNo1", "1").Column(3))
    End Sub

    <Fact>
    Sub SaveGroupsTheTickedRowsInThePagesYear()
        ' Searching first fills the grid so that there are row checkboxes to tick.
        Dim f = Open("?acmYear=113&acmNo=10").Post("BtnSearch")
        Assert.Equal("設定完成。", Save(f, "03", "1", "04", "1").Alerts())
        Assert.Equal({"甲", "乙", "丙"}, f.Post("BtnSearch", "ctl_AcmTopNo1", "1").Column(3))
        ' This is the same session, which signed in for 113, but the page is opened for 112. The
        ' later search shows that the save used the page's year.
        f.Open("FrmActMain1Group.aspx?acmYear=112&acmNo=14").Post("BtnSearch")
        Assert.Equal("設定完成。", Save(f, "03", "1").Alerts())
        Assert.Equal({"甲", "乙"}, f.Post("BtnSearch", "ctl_AcmTopNo1", "1").Column(3))
    End Sub

    <Fact>
    Sub FailedSaveRollsEveryRowBack()
        Dim f = Open("?acmYear=113&acmNo=11").Post("BtnSearch")
        ' Row ctl03 gets the bad value "1x", and the alert names it.
        Assert.Contains("1x", Save(f, "02", "5", "03", "1x").Alerts())
        ' Row ctl02's number 5 must not have been kept either, so case 3 still has only its
        ' earlier row and case 5 has none.
        Assert.Equal({"甲"}, f.Post("BtnSearch", "ctl_AcmTopNo1", "3").Column(3))
        Assert.Empty(f.Post("BtnSearch", "ctl_AcmTopNo1", "5").Rows())
    End Sub

    <Fact>
    Sub LongResultPages()
        Dim f = Open("?acmYear=113&acmNo=12").Post("BtnSearch")
        Assert.Equal(10, f.Rows().Count)
        ' Click matches the first postback link whose text starts with "2", which here is the
        ' pager's page 2.
        Assert.Equal({"11"}, f.Click("2").Column(3))
    End Sub

End Class
