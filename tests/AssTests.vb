' FrmActMain1Ass on case 113-20, one acmNo1 a test. Grid columns: 0 select, 4 assNo, 6 assMoney, 9 assMemo.
Public Class AssTests

    Private Shared Function Open(acmNo1 As Integer) As WebForm
        ' Each call uses a new WebForm that has not signed in, so every test starts with its own
        ' empty cookie jar. The word number is escaped with Uri.EscapeDataString because it
        ' contains non-ASCII text.
        Return New WebForm().Open("FrmActMain1Ass.aspx?acmYear=113&acmNo=20&acmNo1=" & acmNo1 & "&acmWordNum=" & Uri.EscapeDataString("測試字第20號"))
    End Function

    <Fact>
    Sub OpenShowsTheRecordsRowsWithTheFirstSelected()
        Dim f = Open(1)
        ' The heading joins the word number and acmNo1 with a hyphen, so acmNo1 1 shows as "-1".
        Assert.Contains(">測試字第20號-1<", f.Html)
        Assert.Equal({"113", "20", "1"}, {f.Value("ctl_AcmYear"), f.Value("ctl_AcmNo"), f.Value("ctl_AcmNo1")})
        ' Column 0 holds "V" on the selected row and the select link on the others, so {"V", "選取"}
        ' means the first of two rows is selected.
        Assert.Equal({"V", "選取"}, f.Column(0))
        Assert.Equal("第一筆", f.Value("ctl_AssMemo"))
        Assert.Contains("<option selected=""selected"" value=""A01"">秘書室</option>", f.Html)
    End Sub

    <Fact>
    Sub SelectingARowShowsItsValues()
        ' Click takes the first link whose text starts with "選取". The first row is already marked
        ' V, so that link belongs to the second row, which has assNo 2.
        Dim f = Open(1).Click("選取")
        Assert.Equal({"2", "第二筆", "20"}, {f.Value("ctl_AssNo"), f.Value("ctl_AssMemo"), f.Value("ctl_AssMoney")})
    End Sub

    <Fact>
    Sub AddSavesTheNextNumberAndMovesToIt()
        ' Each Post reads its form from the previous response, so Save posts the form that Add
        ' produced.
        Dim f = Open(2).Post("BtnAdd").Post("BtnSave", "ctl_AssMemo", "新增的驗收", "ctl_AssMoney", "12345")
        Assert.Equal("", f.Alerts())
        ' Money comes back with a thousands separator (12345 shows as "12,345"). The new number 5
        ' is one more than the highest existing number, 4, not the row count plus one.
        Assert.Equal({"5", "新增的驗收", "12,345"}, {f.Value("ctl_AssNo"), f.Value("ctl_AssMemo"), f.Value("ctl_AssMoney")})
        Assert.Equal({"1", "4", "5"}, f.Column(4))
    End Sub

    <Fact>
    Sub EditSavesTheRowUnderItsNewKey()
        Open(3).Post("BtnEdit").Post("BtnSave", "ctl_AssMemo", "修改後", "ctl_AssNo", "9")
        ' A fresh Open checks what was stored, not what the postback echoed.
        Dim f = Open(3)
        Assert.Equal({"9", "修改後"}, {f.Column(4).Single(), f.Column(9).Single()})
    End Sub

    <Fact>
    Sub DeleteRemovesTheSelectedRow()
        ' The first assertion checks the postback response and the second checks a fresh load.
        Assert.Equal({"保留"}, Open(4).Post("BtnDelete").Column(9))
        Assert.Equal({"保留"}, Open(4).Column(9))
    End Sub

    <Fact>
    Sub CancelSavesNothing()
        ' The changed memo is posted together with Cancel, yet the field must show the stored
        ' value again.
        Dim f = Open(5).Post("BtnEdit").Post("BtnCancel", "ctl_AssMemo", "不該儲存")
        Assert.Equal("取消前", f.Value("ctl_AssMemo"))
        Assert.Equal({"取消前"}, Open(5).Column(9))
    End Sub

    <Fact>
    Sub SearchByMemoNarrowsTheGrid()
        ' The search text goes in ctl_WhereSql. The edit fields then follow the one row that is
        ' left.
        Dim f = Open(6).Post("BtnSearch", "ctl_WhereSql", "碳")
        Assert.Equal({"碳粉"}, f.Column(9))
        Assert.Equal("碳粉", f.Value("ctl_AssMemo"))
    End Sub

    <Fact>
    Sub SortReversesAndALaterSaveStillWorks()
        Dim f = Open(7)
        ' Post and Send return the same WebForm, so the second click uses the header link from the
        ' page the first sort returned.
        Assert.Equal({"10", "20", "30"}, f.Click("驗收金額").Column(6))
        Assert.Equal({"30", "20", "10"}, f.Click("驗收金額").Column(6))
        ' The result is not reassigned because f itself is updated. The new row is expected last,
        ' after the sorted rows.
        f.Post("BtnAdd").Post("BtnSave", "ctl_AssMemo", "丁", "ctl_AssMoney", "5")
        Assert.Equal("", f.Alerts())
        Assert.Equal({"30", "20", "10", "5"}, f.Column(6))
        Assert.Equal("4", f.Value("ctl_AssNo"))
    End Sub

    <Fact>
    Sub LongRecordPages()
        Dim f = Open(8)
        Assert.Equal(10, f.Rows().Count)
        ' "&gt;" is the HTML-encoded text of the pager's next link, and the eleventh row is the
        ' only row on page two.
        Assert.Equal({"11"}, f.Click("&gt;").Column(9))
    End Sub

    <Fact>
    Sub CheckedMistakesShowTheirMessages()
        ' Case 9 returns one alert when Edit is pressed and another when Delete is pressed.
        Assert.Equal("請點選一筆資料。", Open(9).Post("BtnEdit").Alerts())
        Assert.Equal("無資料可刪除。", Open(9).Post("BtnDelete").Alerts())
        ' 40000 is above Int16's maximum of 32767. The page must still answer 200 and report the
        ' conversion as an alert.
        Dim f = Open(1).Post("BtnEdit").Post("BtnSave", "ctl_AcmYear", "40000")
        Assert.Equal(HttpStatusCode.OK, f.Status)
        Assert.Contains("Int16", f.Alerts())
    End Sub

End Class
