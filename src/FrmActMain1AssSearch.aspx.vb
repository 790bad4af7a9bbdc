' Serves a search page that lists actMain1 rows for the session's default year, joined to their
' actMain header and department name, in the DG_actMain1 grid. Page_Load stores the year and fills
' the department list on first load. The search button, paging and sorting all rebuild the query
' through LoadGridData, which reads the filter controls, objParamBox values and the hidden
' ctl_OrderSql sort field on every call. Sorting writes its choice into ctl_OrderSql, so later
' searches and page changes keep that order.
Imports DB.VelvaVio.DAT
Imports System.Data
Imports MyWebTools
Imports MyDBTools
Imports MyCoreTools
Imports MySessionTools
Imports InformationSecurityDefense


Public Class FrmActMain1AssSearch
    Inherits MyCoreTools.MyBasePage

    ''' <summary>
    ''' Reset on every request by Page_Load, because page fields do not survive postbacks;
    ''' LoadGridData uses it as the year filter.
    ''' </summary>
    Dim intDefYear As Integer
    Dim strAcmActKind As String = ""
    '--------------------------------------------------------------------------------------------------初始設定
#Region "初始設定"

    Private Sub FrmActMain1AssSearch_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Set in Init so these base page flags are in place before the Load stage runs.
        CheckAuthentication = True
        CheckSession = True
        AddMetaNoCache = True
    End Sub

#End Region

    '--------------------------------------------------------------------------------------------------Page_Load事件
    '  <-- ! [PROTOTYPE] : Yes
    '  <-- ! [INTERNET_ONLY] : Yes
    '  <-- ! [NEW_PAGE_NAME] : FrmActMain1AssSearch.aspx
    '  <-- ! [ASP.NET_CODEBEHIND_FILENAME] : FrmActMain1AssSearch.aspx.vb
    '  <-- ! [PAGE_TITLE] : 官有物資物品驗收資料登錄_驗收單次資料(非逐案驗收查詢)
    '  <-- ! [PROGRAM_ID] : ActMain1AssSearch
    '  <-- ! [VERSION] : 1.0.0.0
    '  <-- ! [SYSTEM_ID] : ACT
    '  <-- ! [CREATE_DATE] : 101/10/24  
    '  <-- ! [NOTE] : 官有物品資料庫維護作業系統
    '  <-- ! [SCREEN_FLOW] : 
    '  <-- ! [COMPLEX_QUERY] : No

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Read on every request, including postbacks, so the year parameter in LoadGridData is
        ' never left at zero.
        intDefYear = SessionManager.Default_Year

        ' The department list is bound only on first load, so the user's selection kept in view
        ' state survives each postback.
        If (Not IsPostBack) Then
            LoadDDLDep()
        End If

    End Sub

#Region "副程式區"
    Private Sub LoadDDLDep()
        Dim dtDep As DataTable
        dtDep = DB.BasicData.DAT.BasicDataDT.GetDepDT(Nothing, Nothing, Nothing, Nothing, 0, False, Nothing, Nothing)

        Call DDLTools.BindData(ctl_AcmWorkUnitNo, dtDep, "......", Nothing, False, False)

    End Sub

    '顯示資料
    Private Sub BindGridData()
        Dim dtList As DataTable

        dtList = LoadGridData()

        With DG_actMain1
            .DataSource = dtList
            .DataBind()
        End With
    End Sub


    ''' <summary>
    ''' Builds one parameterized query from the current filters and returns its table. Each optional
    ''' filter adds both its SQL clause and its parameter, so the two always stay in step.
    ''' </summary>
    Private Function LoadGridData() As DataTable
        Dim strSQL As String
        Dim objCol As New DBBaseTool.ParameterCollection
        Dim strKidNum As String

        strSQL = "Select " & vbCrLf
        strSQL &= "       M1.acmYear, M1.acmNo, M1.acmNo1, M.acmWordNum, M1.acmWorkUnitNo, M1.acmWorkUserNo, M1.acmMoney, M1.acmMemo, WD.dptName As acmWorkDepName" & vbCrLf
        strSQL &= "From actMain1 M1 " & vbCrLf
        ' Because filters on M columns sit in the WHERE clause, an actMain1 row with no matching
        ' actMain row is dropped whenever a kid number, kind or word number filter is active,
        ' since the NULL fails the comparison.
        strSQL &= "Left Join actMain M On M1.acmYear=M.acmYear And M1.acmNo=M.acmNo" & vbCrLf
        strSQL &= "Left Join codDepartName WD On WD.dptCode=M1.acmWorkUnitNo " & vbCrLf
        strSQL &= "Where M1.acmYear = @parAcmYear  " & vbCrLf

        strKidNum = objParamBox.Get_AcmKidNum
        Dim strArray() As String = strKidNum.Split(",")
        Dim intK As Integer
        Dim strKidParams As String = ""

        ' Each nonblank entry gets a parameter named after its index. For "A,,B" the empty middle
        ' entry is skipped, giving "@parAcmKidNum0,@parAcmKidNum2" with values A and B trimmed.
        For intK = 0 To UBound(strArray) Step 1
            If strArray(intK) <> "" Then
                If strKidParams <> Nothing Then
                    strKidParams &= ","
                End If
                strKidParams &= "@parAcmKidNum" & intK
                objCol.Add(DBSQLTool.GetSqlParameter("@parAcmKidNum" & intK, Trim(strArray(intK)), SqlDbType.VarChar))
            End If
        Next
        '20141103 修正若傳入資料編號為空值導致SQL錯誤的問題
        If strKidParams <> Nothing Then
            strSQL &= " And M.acmKidNum In (" & strKidParams & ")" & vbCrLf
        End If

        ' Only the value "1" filters by kind; any other value leaves every kind in the result.
        If objParamBox.Item("acmActKind") = "1" Then
            strSQL &= " And M.acmActKind=@parAcmActKind" & vbCrLf
            objCol.Add(DBSQLTool.GetSqlParameter("@parAcmActKind", objParamBox.Item("acmActKind"), SqlDbType.VarChar))
        End If

        objCol.Add(DBSQLTool.GetSqlParameter("@parAcmYear", intDefYear, SqlDbType.SmallInt))

        If ctl_AcmWorkUnitNo.SelectedValue <> "" Then
            strSQL &= " And M1.acmWorkUnitNo=@parAcmWorkUnitNo" & vbCrLf
            ' The stored value is compared after Defense_XSS.XSSHtmlEncodeV1, not as typed. The
            ' word number and memo filters below do the same.
            objCol.Add(DBSQLTool.GetSqlParameter("@parAcmWorkUnitNo", Defense_XSS.XSSHtmlEncodeV1(ctl_AcmWorkUnitNo.SelectedValue, 0), SqlDbType.VarChar))
        End If

        If ctl_acmWordNum.Text <> Nothing Then
            strSQL &= " And M.acmWordNum =@parAcmWordNum " & vbCrLf
            objCol.Add(DBSQLTool.GetSqlParameter("@parAcmWordNum", Defense_XSS.XSSHtmlEncodeV1(ctl_acmWordNum.Text, 0), SqlDbType.VarChar))
        End If

        If ctl_AcmMemo.Text <> Nothing Then
            strSQL &= " And M1.acmMemo Like @parAcmMemo " & vbCrLf
            ' The memo filter wraps the input in % so it matches the text anywhere in acmMemo.
            objCol.Add(DBSQLTool.GetSqlParameter("@parAcmMemo", "%" & Defense_XSS.XSSHtmlEncodeV1(ctl_AcmMemo.Text, 0) & "%", SqlDbType.NVarChar))
        End If

        ' ORDER BY is added only when the hidden value equals some column's SortExpression
        ' followed by " ASC" or " DESC". Any other text in ctl_OrderSql adds no ordering.
        If DG_actMain1.Columns.Cast(Of DataGridColumn).Any(Function(c) c.SortExpression <> "" AndAlso {c.SortExpression & " ASC", c.SortExpression & " DESC"}.Contains(ctl_OrderSql.Value)) Then
            strSQL &= " Order By " & ctl_OrderSql.Value
        End If

        Return DBSQLTool.GetDBTable(strSQL, objCol)
    End Function
#End Region

    '--------------------------------------------------------------------------------------------------查詢時按一下查詢按鈕的動作
    'Event Handle:查詢時按一下查詢按鈕的動作
    Protected Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click

        ' The grid returns to the first page with no selection before rebinding, so a new result
        ' set never opens on a stale page.
        ClearGridIndex()
        BindGridData()

    End Sub

    '清空DataGrid的SelectedIndex
    Private Sub ClearGridIndex()

        DG_actMain1.SelectedIndex = -1
        DG_actMain1.CurrentPageIndex = 0

    End Sub

#Region "DataGrid事件相關區"

    Private Sub DG_actMain1_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_actMain1.ItemCreated

        If e.Item.ItemType = ListItemType.Pager Then
            ' The pager row's single cell spans 12 columns.
            CType(e.Item.Controls(0), TableCell).Attributes.Add("colspan", "12")

        End If

    End Sub

#Region "For DataGrid Item Property Shows useful if any problems."

    Protected Sub DG_actMain1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_actMain1.ItemDataBound

        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or _
       e.Item.ItemType = ListItemType.SelectedItem Then

        End If

    End Sub

#End Region

    Protected Sub DG_actMain1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DG_actMain1.SelectedIndexChanged

        ' Keeps the selection pinned to the stored intRecNo while a status of add, edit or search
        ' is held in view state.
        If ViewState("strWorkStatus") = "add" Or ViewState("strWorkStatus") = "edit" Or _
         ViewState("strWorkStatus") = "search" Then
            DG_actMain1.SelectedIndex = CInt(ViewState("intRecNo"))
        End If

    End Sub

    Protected Sub DG_actMain1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_actMain1.PageIndexChanged

        ' An absent status compares as an empty string, so paging proceeds. Any of the three named
        ' statuses blocks it.
        If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" AndAlso ViewState("strWorkStatus") <> "search" Then
            DG_actMain1.CurrentPageIndex = e.NewPageIndex
            BindGridData()
        End If

    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++++排序的事件

    Private Sub DG_actMain1_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_actMain1.SortCommand

        Dim i As Integer
        Dim strSortExpression As String
        Dim strExpression As String

        ' Toggle rule: with no order, or after clicking a different column, the result is
        ' ascending. Clicking the same column again flips it. From "acmNo ASC", clicking acmNo
        ' gives "acmNo DESC" with ▼. From "acmNo1 ASC", clicking acmNo gives "acmNo ASC", because
        ' StartsWith checks "acmNo " including the space.
        If ctl_OrderSql.Value = "" Then
            strSortExpression = e.SortExpression & " ASC"
            strExpression = "▲"
        Else
            If ctl_OrderSql.Value.StartsWith(e.SortExpression & " ") Then
                If ctl_OrderSql.Value.IndexOf("ASC") > 0 Then
                    strSortExpression = e.SortExpression & " DESC"
                    strExpression = "▼"
                Else
                    strSortExpression = e.SortExpression & " ASC"
                    strExpression = "▲"
                End If
            Else
                strSortExpression = e.SortExpression & " ASC"
                strExpression = "▲"
            End If
        End If


        ' Removes arrows from every header first, so at most one column shows a sort marker.
        For i = 0 To DG_actMain1.Columns.Count - 1
            DG_actMain1.Columns(i).HeaderText = Replace(DG_actMain1.Columns(i).HeaderText, "▼", "")
            DG_actMain1.Columns(i).HeaderText = Replace(DG_actMain1.Columns(i).HeaderText, "▲", "")

            If DG_actMain1.Columns(i).SortExpression = e.SortExpression Then
                DG_actMain1.Columns(i).HeaderText &= strExpression
            End If
        Next

        ' The order must be saved before LoadGridData, which reads it from ctl_OrderSql. The
        ' current page index is kept.
        ctl_OrderSql.Value = strSortExpression
        DG_actMain1.DataSource = LoadGridData()
        DG_actMain1.DataBind()

    End Sub

    Private Sub GetCurrentIndex()
        ViewState("intPageNo") = DG_actMain1.CurrentPageIndex
        ViewState("intRecNo") = DG_actMain1.SelectedIndex
    End Sub

    Private Sub ClearGrid1Index()
        DG_actMain1.CurrentPageIndex = 0
        DG_actMain1.SelectedIndex = -1
    End Sub

    Private Sub DisableGrid1LinkBtn()
        Dim i As Integer

        With DG_actMain1
            ' Each row's first cell is assumed to hold a LinkButton as its first control. The
            ' button is enabled only while the status is add, edit or search.
            For i = 0 To .Items.Count - 1
                If ViewState("strWorkStatus") = "add" Or ViewState("strWorkStatus") = "edit" Or _
                        ViewState("strWorkStatus") = "search" Then
                    CType(.Items(i).Cells(0).Controls(0), LinkButton).Enabled = True
                Else 'Grid處於未作用狀態
                    CType(.Items(i).Cells(0).Controls(0), LinkButton).Enabled = False
                End If
            Next
        End With

    End Sub

    Private Sub CheckGrid1IndexValide()

        ' Clamps the selection into range: with 5 rows, 7 becomes 4 and -1 becomes 0. With no
        ' rows, a positive index becomes -1.
        If DG_actMain1.SelectedIndex > DG_actMain1.Items.Count - 1 Then
            DG_actMain1.SelectedIndex = DG_actMain1.Items.Count - 1
        ElseIf DG_actMain1.SelectedIndex < 0 Then
            DG_actMain1.SelectedIndex = 0
        End If

    End Sub

#End Region


End Class
