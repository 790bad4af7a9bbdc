' FrmActMain1AssSearch: sign-in gate, search, paging, sorting and the way on to FrmActMain1Ass.
Public Class SearchTests

    Private Shared Function Search(query As String, ParamArray pairs() As String) As WebForm
        ' BtnSearch is posted straight after the signed-in page loads, with the given fields
        ' overriding the form's values.
        Return WebForm.SignedIn("FrmActMain1AssSearch.aspx" & query).Post("BtnSearch", pairs)
    End Function

    <Fact>
    Sub WithoutSessionTheSignInComesFirstThenThePage()
        ' A new WebForm has no session cookie. HttpClient follows the redirect, so Url ends on
        ' SignIn.ashx.
        Dim f = New WebForm().Open("FrmActMain1AssSearch.aspx")
        Assert.Contains("SignIn.ashx", f.Url.ToString())
        ' The sign-in form is posted with no button. The redirect back brings the requested page.
        f.Post(Nothing, "UserName", "tester", "Year", "113")
        Assert.EndsWith("/FrmActMain1AssSearch.aspx", f.Url.ToString())
        Assert.Contains(">搜尋科</option>", f.Html)
    End Sub

    <Fact>
    Sub SignInRefusesAnEmptyUserName()
        Dim f = New WebForm().Open("FrmActMain1AssSearch.aspx").Post(Nothing, "UserName", " ", "Year", "113")
        Assert.Contains("請輸入使用者名稱", f.Html)
        ' Opening the page again still goes to sign-in, so the refused attempt set no session.
        Assert.Contains("SignIn.ashx", f.Open("FrmActMain1AssSearch.aspx").Url.ToString())
    End Sub

    <Fact>
    Sub SearchNarrowsByDepartmentAndMemoInTheWorkingYear()
        ' Column 5 is the memo. Department S01 and the memo text narrow the results together.
        Assert.Equal({"電腦主機", "電腦網路", "電腦周邊"}, Search("", "ctl_AcmWorkUnitNo", "S01", "ctl_AcmMemo", "電腦").Column(5))
        Assert.Equal({"電腦主機", "電腦螢幕"}, Search("", "ctl_acmWordNum", "府授字第0001號", "ctl_AcmMemo", "電腦").Column(5))
    End Sub

    <Fact>
    Sub ProgramParametersNarrowByKindList()
        Assert.Equal({"電腦主機", "電腦螢幕", "電腦周邊"}, Search("?acmKidNum=01,03", "ctl_AcmMemo", "電腦").Column(5))
        ' The empty item in "01,,03" is accepted, and acmActKind narrows the kind list further.
        Assert.Equal({"電腦主機", "電腦螢幕"}, Search("?acmKidNum=01,,03&acmActKind=1", "ctl_AcmMemo", "電腦").Column(5))
    End Sub

    <Fact>
    Sub LongResultPages()
        Dim f = Search("")
        ' Joining each row's cells gives one string per row, so the two pages can be compared row
        ' by row for overlap.
        Dim first = f.Rows().Select(Function(cells) String.Join("|", cells)).ToArray()
        Assert.Equal(10, first.Length)
        Dim second = f.Click("&gt;").Rows().Select(Function(cells) String.Join("|", cells)).ToArray()
        Assert.NotEmpty(second)
        Assert.Empty(first.Intersect(second))
    End Sub

    <Fact>
    Sub SortingByAColumnOrdersThenReverses()
        Dim f = Search("", "ctl_AcmWorkUnitNo", "S01", "ctl_AcmMemo", "電腦")
        ' Column 4 is the amount. The first click sorts ascending and the second reverses it.
        Assert.Equal({"100", "200", "400"}, f.Click("金額").Column(4))
        Assert.Equal({"400", "200", "100"}, f.Click("金額").Column(4))
    End Sub

    <Fact>
    Sub RowLinkOpensItsRecord()
        Dim f = Search("", "ctl_acmWordNum", "府授字第0001號", "ctl_AcmMemo", "螢幕")
        Dim href = Text.RegularExpressions.Regex.Match(f.Html, "href=""(FrmActMain1Ass.aspx[^""]*)""").Groups(1).Value
        ' The href is taken from the HTML, so &amp; must be decoded before the URL can be opened.
        f.Open(WebUtility.HtmlDecode(href))
        Assert.Contains("府授字第0001號-3", f.Html)
        ' acmNo1 3 agrees with the "-3" suffix in the heading.
        Assert.Equal("3", f.Value("ctl_AcmNo1"))
    End Sub

End Class
