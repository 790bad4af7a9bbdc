Imports System.Web.UI.WebControls
Imports MyExtensionsTools.ExtenNum
Imports MyWebTools
Imports MyWebTools.ObjCtrlTool
Imports MyWebTools.DDLTools
Imports MyDBTools.DBSQLTool
Imports MyDBTools.DBBaseTool
Imports InformationSecurityDefense.Defense_XSS
Imports DB.VelvaVio.DAT
Imports DB.VelvaVio.DAT.DataModule

Public Class FrmActMain1Ass
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set by BindGrid1Data so that DataBind runs once in Page_PreRender, after every postback
    ''' handler has had its chance to change the DataSource. Page_PreRender clears it after binding.
    ''' </summary>
    Private BindFlag As Boolean = False

    Dim intDefAcmYear As Integer
    Dim intDefAcmNo As Integer
    Dim intDefAcmNo1 As Integer
    Dim intDefAssNo As Integer

    ''' <summary>
    ''' These hold the key of a row just inserted. BtnSave_Click fills them, and Page_PreRender
    ''' reads them in the same request. Being plain page fields, they are zero again on every later
    ''' request, so the move to the new row happens only on the save postback.
    ''' </summary>
    Dim intAddAcmYear As Integer
    Dim intAddAcmNo As Integer
    Dim intAddAcmNo1 As Integer
    Dim intAddAssNo As Integer

    ''' <summary>
    ''' Read from Session on every load. The delete, update and insert calls pass it as the
    ''' modifying user.
    ''' </summary>
    Dim strLoginUserName As String

#Region " 程式初始設定 "
    ''' <summary>
    ''' On the first request only, this wires the client prompts, puts the buttons in browse mode,
    ''' loads the unit dropdown, copies the parent key from the query string and queues the grid
    ''' binding. Postbacks rely on ViewState for all of this.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strLoginUserName = Session("Login_UserName")

        If Not IsPostBack Then
            ' The delete postback goes ahead only if both confirms return true. Cancelling the
            ' first one returns false and stops the click.
            BtnDelete.Attributes.Add("onclick", "if(confirm('是否確定刪除本筆資料?')) return confirm('確定要永久刪除本筆資料?'); else return false;")
            BtnSearch.Attributes.Add("onclick", "fnCallSearchDialog();")

            BtnSaveStatus()

            LoadDDLDep()

            Dim objUrlParams As New UrlTool.GetUrlParams
            With objUrlParams
                ' The key controls must be filled before BindGrid1Data. LoadGrid1Data reads
                ' acmYear, acmNo and acmNo1 from these controls, not from its arguments.
                SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmYear, .GetUrlParam("acmYear") & "")
                SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo, .GetUrlParam("acmNo") & "")
                SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo1, .GetUrlParam("acmNo1") & "")

                ' Joins two query values with a dash. For example, acmWordNum "A12" and acmNo1 "3"
                ' give "A12-3". If both are missing, the result is just "-".
                SetCtrlVal("ctl_acmWordNum", .GetUrlParam("acmWordNum") & "-" & .GetUrlParam("acmNo1"))
            End With

            ' Only sets the DataSource and BindFlag. The actual DataBind happens in
            ' Page_PreRender.
            BindGrid1Data()

        End If

    End Sub

    ''' <summary>
    ''' Runs after the click handlers, so it sees the final strWorkStatus of the request. It takes
    ''' one of three branches: search, the browse states (anything except add or edit), or add/edit.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        If BindFlag Then
            DG_actMain1Ass.DataBind()
            BindFlag = False
        End If

        ' BindGrid1Data sets BindFlag here after the flag check above has already run, so DataBind
        ' is called explicitly. The status is reset so the next postback is handled as browsing.
        If ViewState("strWorkStatus") = "search" Then
            '執行查詢動作
            BindGrid1Data()
            ViewState("strWorkStatus") = ""
            DG_actMain1Ass.DataBind()


            ' BtnSearch_Click left SelectedIndex at -1, so CheckGrid1IndexValide moves it to row 0
            ' before the row is marked and its full record is loaded.
            If DG_actMain1Ass.Items.Count > 0 Then
                CheckGrid1IndexValide()

                Dim tempdi As DataGridItem = DG_actMain1Ass.Items(DG_actMain1Ass.SelectedIndex)
                tempdi.Cells(0).Text = "V"

                ' Keys come from the template controls in the row, with commas stripped before
                ' Val. For example, "1,234" becomes 1234, and text that is not numeric gives 0.
                Dim intCurrentAcmYear As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_acmYear"), ",", ""))
                Dim intCurrentAcmNo As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_acmNo"), ",", ""))
                Dim intCurrentAcmNo1 As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_acmNo1"), ",", ""))
                Dim intCurrentAssNo As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_assNo"), ",", ""))

                GetCurrentData(intCurrentAcmYear, intCurrentAcmNo, intCurrentAcmNo1, intCurrentAssNo)
            Else
                '沒有資料
            End If

        ElseIf ViewState("strWorkStatus") <> "add" AndAlso
            ViewState("strWorkStatus") <> "edit" Then
            '編輯或新增完成後，移至目前所顯示的資料位置
            If DG_actMain1Ass.Items.Count > 0 Then
                ' This covers "", "save", "cancel", "Delete", "Print" and any other status. The
                ' grid has just been bound, so the selection is clamped to the rows on the current
                ' page first.
                CheckGrid1IndexValide()
                Dim tempdi As DataGridItem = DG_actMain1Ass.Items(DG_actMain1Ass.SelectedIndex)
                tempdi.Cells(0).Text = "V"

                ' All four values are non-zero only on the postback that saved a new row.
                ' MoveToCurrentData then finds that row's page and position. Otherwise the
                ' selected row's record is reloaded into the detail fields.
                If intAddAcmYear <> 0 AndAlso
                   intAddAcmNo <> 0 AndAlso
                   intAddAcmNo1 <> 0 AndAlso
                   intAddAssNo <> 0 Then
                    '新增後移至新增的資料
                    MoveToCurrentData(intAddAcmYear, intAddAcmNo, intAddAcmNo1, intAddAssNo)
                Else
                    '取得目前資料
                    Dim intCurrentAcmYear As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_acmYear"), ",", ""))
                    Dim intCurrentAcmNo As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_acmNo"), ",", ""))
                    Dim intCurrentAcmNo1 As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_acmNo1"), ",", ""))
                    Dim intCurrentAssNo As Integer = Val(Replace(GetCtrlVal(tempdi, "ctl_assNo"), ",", ""))
                    GetCurrentData(intCurrentAcmYear, intCurrentAcmNo, intCurrentAcmNo1, intCurrentAssNo)
                End If


            Else
                ' With an empty grid, only the detail fields are cleared. The parent key fields
                ' keep their values, because TxtClear does not touch them.
                TxtClear()

            End If
            ' Reset so that "save", "cancel" and similar states act for one request only.
            ViewState("strWorkStatus") = ""
        Else
            ' In add or edit mode, the row is only marked. The detail fields are not reloaded, so
            ' the user's unsaved input survives the postback.
            If DG_actMain1Ass.Items.Count > 0 Then
                CheckGrid1IndexValide()
                Dim tempdi As DataGridItem = DG_actMain1Ass.Items(DG_actMain1Ass.SelectedIndex)
                tempdi.Cells(0).Text = "V"
            End If
        End If

        If (ViewState("strWorkStatus") <> "add") AndAlso
        (ViewState("strWorkStatus") <> "edit") Then
            CheckBtnFun()
        End If
    End Sub

    Private Sub LoadDDLDep()

        ' Loads the unit table from the basic-data layer and binds it to the assWorkUnitNo
        ' dropdown. It runs once, on the first request.
        Dim dtDep As DataTable = DB.BasicData.DAT.BasicDataDT.GetDepDT(Nothing, Nothing, Nothing, Nothing, 0, False, Nothing, Nothing)

        BindData(ctl_AssWorkUnitNo, dtDep, "......", Nothing, False, False)

    End Sub

    '當新增資料时的按钮控制相关设定
    Private Sub BtnAddStatus()

        ' Shared by both add and edit, since BtnEdit_Click also calls this. Only Save and Cancel
        ' stay usable until one of them ends the mode.
        BtnAdd.Enabled = False
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False

        BtnSave.Enabled = True
        BtnCancel.Enabled = True
        BtnSearch.Enabled = False
        BtnPrint.Enabled = False

        CtrlAddStatus()    '控制相关控件处于可新增资料的状态
        ' Saves the page and selected index, so DG_actMain1Ass_SelectedIndexChanged can snap the
        ' selection back while the user is editing.
        GetCurrentIndex()

    End Sub

    '未设定新增、修改、查询时按钮控制
    Private Sub BtnSaveStatus()
        ' Browse mode, the reverse of BtnAddStatus: the record buttons are on, Save and Cancel are
        ' off, and every detail field is locked.
        BtnAdd.Enabled = True
        BtnEdit.Enabled = True
        BtnDelete.Enabled = True

        BtnSave.Enabled = False
        BtnCancel.Enabled = False
        BtnSearch.Enabled = True
        BtnPrint.Enabled = True

        CtrlSaveStatus()

    End Sub

    '设定资料字段清空
    Private Sub TxtClear(Optional ByVal parReSetFlag As Boolean = False)

        ' Clears the detail fields only. acmYear, acmNo and acmNo1 are left alone, so a new row is
        ' entered under the same parent key.
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assNo, "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmMoney, "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assMoney, "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUnitNo, "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUserNo, "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assMemo, "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assModifyDTime, "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assModifyUser, "")

    End Sub

    '设定新增状态时控制项的Enabled状态
    Private Sub CtrlAddStatus()

        '可編輯
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmYear, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmNo, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmNo1, True)
        ' The key fields are enabled in edit mode too. UpdateEditData sends the new key from these
        ' fields and the old key from the grid row, so editing a key changes the stored key of
        ' that row.
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assNo, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmMoney, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assMoney, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assWorkUnitNo, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assWorkUserNo, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assMemo, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assModifyDTime, True)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assModifyUser, True)

    End Sub

    '设定编修状态时控制项的Enabled状态
    Private Sub CtrlSaveStatus()

        ' Locks exactly the eleven fields that CtrlAddStatus unlocks.
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmYear, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmNo, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmNo1, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assNo, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.acmMoney, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assMoney, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assWorkUnitNo, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assWorkUserNo, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assMemo, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assModifyDTime, False)
        SetCtrlEnabled("ctl_" & actMain1Ass.TableColName.assModifyUser, False)

    End Sub

    '按钮控制
    Private Sub CheckBtnFun()
    End Sub

#End Region

#Region " Grid Event "

    '載入Grid資料
    Private Sub BindGrid1Data()

        ' A DataGrid does not keep its source between requests, so the source is set anew each
        ' time. Binding is deferred through BindFlag.
        With DG_actMain1Ass

            .DataSource = LoadGrid1Data()

            BindFlag = True
        End With

    End Sub
    ''' <summary>
    ''' The parent key is always read from the page controls. Of the key arguments, only parAssNo is
    ''' passed on to the data layer, so the parAcmYear, parAcmNo and parAcmNo1 values given by
    ''' callers do not change the query.
    ''' </summary>
    Private Function LoadGrid1Data(Optional ByVal parAcmYear As Integer = 0,
                                   Optional ByVal parAcmNo As Integer = 0,
                                   Optional ByVal parAcmNo1 As Integer = 0,
                                   Optional ByVal parAssNo As Integer = 0,
                                   Optional ByVal parSelectTxt As String = Nothing,
                                   Optional ByVal parWhereTxt As String = Nothing,
                                   Optional ByVal parOrderTxt As String = Nothing,
                                   Optional ByRef parSqlCm As SqlClient.SqlCommand = Nothing,
                                   Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing,
                                   Optional ByRef parSqlTrans As SqlClient.SqlTransaction = Nothing
                                  ) As DataTable

        Dim intAcmYear As Integer = Val(GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmYear) & "")
        Dim intAcmNo As Integer = Val(GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo) & "")
        Dim intAcmNo1 As Integer = Val(GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo1) & "")

        Dim objCol As New MyDBTools.DBBaseTool.ParameterCollection
        ' The hidden search text is added as a LIKE parameter wrapped in percent signs. For
        ' example, "abc" becomes "%abc%". It is appended to any where text passed in.
        If ctl_WhereSql.Value <> "" Then
            parWhereTxt = parWhereTxt & " And assMemo Like @parWhere"
            objCol.Add(GetSqlParameter("@parWhere", "%" & ctl_WhereSql.Value & "%", SqlDbType.NVarChar))
        End If
        ' ctl_OrderSql is used only when it exactly equals a sortable column's SortExpression plus
        ' " ASC" or " DESC". For example, "X DESC" is accepted when a column sorts by X. Any other
        ' text is ignored and never reaches the order clause.
        If DG_actMain1Ass.Columns.Cast(Of DataGridColumn).Any(Function(c) c.SortExpression <> "" AndAlso {c.SortExpression & " ASC", c.SortExpression & " DESC"}.Contains(ctl_OrderSql.Value)) Then
            parOrderTxt = parOrderTxt & ctl_OrderSql.Value
        End If

        Return DAL.ActMain1Ass.GetSelectData(intAcmYear, intAcmNo, intAcmNo1, parAssNo, parSelectTxt, parWhereTxt, parOrderTxt, objCol, parSqlCm, parSqlCn, parSqlTrans)

    End Function


    '资料连结设定
    Private Sub DG_actMain1Ass_ItemCreated(sender As Object, e As DataGridItemEventArgs) Handles DG_actMain1Ass.ItemCreated
        '合併最後一行Pager
        If e.Item.ItemType = ListItemType.Pager Then
            ' The pager row has a single cell. Spanning 12 columns assumes the grid's column
            ' count, so change this number if columns are added or removed.
            DirectCast(e.Item.Controls(0), TableCell).Attributes.Add("colspan", 12)
        End If

    End Sub
    Protected Sub DG_actMain1Ass_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DG_actMain1Ass.ItemDataBound

    End Sub

    '点选重新设定资料
    Protected Sub DG_actMain1Ass_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DG_actMain1Ass.SelectedIndexChanged
        '當為新增或修改資料時選取別的資料時，停留在原來的index不動
        If ViewState("strWorkStatus") = "add" Or
            ViewState("strWorkStatus") = "edit" Or
            ViewState("strWorkStatus") = "search" Then
            ' While in add, edit or search mode, a click on another row is undone. The index
            ' restored is the one saved by GetCurrentIndex.
            DG_actMain1Ass.SelectedIndex = ViewState("intRecNo")
        End If
    End Sub

    '换页时重新设定资料
    Protected Sub DG_actMain1Ass_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DG_actMain1Ass.PageIndexChanged
        '當為新增或修改資料時選取別的資料時，停留在原來的index不動
        If ViewState("strWorkStatus") <> "add" AndAlso
            ViewState("strWorkStatus") <> "edit" AndAlso
            ViewState("strWorkStatus") <> "search" Then

            ' Paging is allowed only in the browse states. The selected index is kept as a number,
            ' and Page_PreRender clamps it to the new page's row count.
            DG_actMain1Ass.CurrentPageIndex = e.NewPageIndex
            BindGrid1Data()
        End If
    End Sub

    '排序功能
    Private Sub DG_actMain1Ass_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DG_actMain1Ass.SortCommand
        ' Clicking the column already sorted toggles between ASC and DESC. A different column, or
        ' no sort yet, starts at ASC. For example, "acmNo ASC" followed by a click on acmNo gives
        ' "acmNo DESC".
        Dim I As Integer
        Dim strOrderSql As String
        Dim strSortImp As String
        If ctl_OrderSql.Value = "" Then
            strOrderSql = e.SortExpression & " ASC"
            strSortImp = "▲"
        Else
            ' The trailing space stops a column whose expression is a prefix of another, such as
            ' "ass" against "assNo", from being taken as the current sort.
            If ctl_OrderSql.Value.StartsWith(e.SortExpression & " ") Then
                ' Any ASC found after the first character counts as ascending. Otherwise the
                ' current sort is treated as DESC and flips back to ASC.
                If ctl_OrderSql.Value.IndexOf("ASC") > 0 Then
                    strOrderSql = e.SortExpression & " DESC"
                    strSortImp = "▼"
                Else
                    strOrderSql = e.SortExpression & " ASC"
                    strSortImp = "▲"
                End If
            Else
                strOrderSql = e.SortExpression & " ASC"
                strSortImp = "▲"
            End If
        End If

        ' Arrows are removed from every header, then only the clicked column's header gets the new
        ' arrow, so at most one header shows a direction.
        For I = 0 To DG_actMain1Ass.Columns.Count - 1
            DG_actMain1Ass.Columns(I).HeaderText = Replace(DG_actMain1Ass.Columns(I).HeaderText, "▼", "")
            DG_actMain1Ass.Columns(I).HeaderText = Replace(DG_actMain1Ass.Columns(I).HeaderText, "▲", "")
            If DG_actMain1Ass.Columns(I).SortExpression = e.SortExpression Then
                DG_actMain1Ass.Columns(I).HeaderText &= strSortImp
            End If
        Next
        ' Must be stored before LoadGrid1Data runs, since that method reads the order from this
        ' hidden control.
        ctl_OrderSql.Value = strOrderSql

        ' Binds immediately rather than through BindFlag, so the new order shows in this response.
        With DG_actMain1Ass
            .DataSource = LoadGrid1Data()
            .DataBind()
        End With

    End Sub

    '取目前的grid的Index
    Private Sub GetCurrentIndex()
        ' ViewState keeps these values across postbacks for DG_actMain1Ass_SelectedIndexChanged to
        ' restore.
        ViewState("intPageNo") = DG_actMain1Ass.CurrentPageIndex
        ViewState("intRecNo") = DG_actMain1Ass.SelectedIndex

    End Sub

    '清除Grid的Index
    Private Sub ClearGrid1Index()

        ' Returns to the first page with no selection. Page_PreRender's CheckGrid1IndexValide then
        ' selects row 0.
        DG_actMain1Ass.CurrentPageIndex = 0
        DG_actMain1Ass.SelectedIndex = -1

    End Sub

    '使Grid處於不可點選刪除的狀態
    Private Sub DisableGrid1LinkBtn()
        Dim intI As Integer

        With DG_actMain1Ass
            ' The first cell's first control is taken to be the row's LinkButton. It is disabled
            ' during add, edit and search, and enabled for every other status. That is why
            ' BtnCancel_Click sets "cancel" before calling this.
            For intI = 0 To .Items.Count - 1
                If ViewState("strWorkStatus") = "add" Or
                    ViewState("strWorkStatus") = "edit" Or
                    ViewState("strWorkStatus") = "search" Then

                    DirectCast(.Items(intI).Cells(0).Controls(0), LinkButton).Enabled = False
                Else
                    DirectCast(.Items(intI).Cells(0).Controls(0), LinkButton).Enabled = True
                End If
            Next
        End With

    End Sub

    '資料檢查
    Private Sub CheckGrid1IndexValide()
        ' Clamps SelectedIndex into the range 0 to Count-1. For example, index 9 on a page of 4
        ' rows becomes 3, and -1 becomes 0. Callers check that rows exist first; with no rows the
        ' first branch would set -1.
        If DG_actMain1Ass.SelectedIndex > DG_actMain1Ass.Items.Count - 1 Then
            DG_actMain1Ass.SelectedIndex = DG_actMain1Ass.Items.Count - 1
        ElseIf DG_actMain1Ass.SelectedIndex < 0 Then
            DG_actMain1Ass.SelectedIndex = 0
        End If

    End Sub

    Private Sub GetCurrentData(Optional ByVal parAcmYear As Integer = 0,
                                   Optional ByVal parAcmNo As Integer = 0,
                                   Optional ByVal parAcmNo1 As Integer = 0,
                                   Optional ByVal parAssNo As Integer = 0,
                                   Optional ByVal parSelectTxt As String = Nothing,
                                   Optional ByVal parWhereTxt As String = Nothing,
                                   Optional ByVal parOrderTxt As String = Nothing,
                                   Optional ByRef parSqlCm As SqlClient.SqlCommand = Nothing,
                                   Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing,
                                   Optional ByRef parSqlTrans As SqlClient.SqlTransaction = Nothing
                                  )

        ' The parent key comes from the page controls inside LoadGrid1Data, and assNo comes from
        ' parAssNo. Only the first returned row is shown.
        Dim dtGrid As DataTable = LoadGrid1Data(parAcmYear, parAcmNo, parAcmNo1, parAssNo)

        With dtGrid
            If .Rows.Count > 0 Then

                '設定資料
                ShowGridSelectData(.Rows(0))

            End If

            ' The table is disposed once its values have been copied into the controls.
            .Dispose()
        End With

    End Sub

    '移動到目前資料
    Private Sub MoveToCurrentData(Optional ByVal parAcmYear As Integer = 0,
                                  Optional ByVal parAcmNo As Integer = 0,
                                  Optional ByVal parAcmNo1 As Integer = 0,
                                  Optional ByVal parAssNo As Integer = 0
                                  )

        ' Loads the full list for the parent key in the page controls. It then scans for the row
        ' whose four key parts all equal the arguments.
        Dim dtGrid As DataTable = LoadGrid1Data(parAcmYear)

        With dtGrid
            If .Rows.Count > 0 Then
                Dim intI As Integer
                '執行比對主鍵直迴圈
                For intI = 0 To .Rows.Count - 1
                    '假如資料存在時，則開始比對所有的主鍵
                    If Val(.Rows(intI)(actMain1Ass.TableColName.acmYear) & "") > 0 AndAlso
                        Val(.Rows(intI)(actMain1Ass.TableColName.acmNo) & "") > 0 AndAlso
                        Val(.Rows(intI)(actMain1Ass.TableColName.acmNo1) & "") > 0 AndAlso
                        Val(.Rows(intI)(actMain1Ass.TableColName.assNo) & "") > 0 Then

                        '*** 比對主鍵 ***
                        '假如主鍵完全一樣，則顯示資料
                        If Val(.Rows(intI)(actMain1Ass.TableColName.acmYear) & "") = parAcmYear AndAlso
                            Val(.Rows(intI)(actMain1Ass.TableColName.acmNo) & "") = parAcmNo AndAlso
                            Val(.Rows(intI)(actMain1Ass.TableColName.acmNo1) & "") = parAcmNo1 AndAlso
                            Val(.Rows(intI)(actMain1Ass.TableColName.assNo) & "") = parAssNo Then

                            '*** 該頁顯示該筆資料 ***
                            With DG_actMain1Ass
                                ' Turns the row's position in the full list into a page and an
                                ' index within that page. For example, with PageSize 10 and a
                                ' match at row 23, the grid shows page 2 with index 3 selected.
                                .DataSource = dtGrid
                                .SelectedIndex = intI Mod .PageSize
                                .CurrentPageIndex = intI \ .PageSize
                                .DataBind()

                                '設定資料
                                ShowGridSelectData(dtGrid.Rows(intI)) '帶出所找到資料
                            End With
                            Exit For
                        End If
                    End If

                    ' Reached on the last row only if no match caused Exit For. An empty table
                    ' shows no message at all.
                    If intI = (.Rows.Count - 1) Then
                        '**** 在新增資料的情況，在此顯示沒有符合搜尋資料 ****
                        WebMsgBox.Show("找不到該筆資料。")
                    End If
                Next
            End If

            .Dispose()
        End With

    End Sub

    '顯示選取的資料
    Private Sub ShowGridSelectData(parRow As DataRow)

        ' Copies the row into the detail controls. The two money columns go through
        ' ToMyNumberFormat for display, and UpdateEditData and UpdateAddData strip that formatting
        ' again before saving.
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmYear, parRow(actMain1Ass.TableColName.acmYear) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo, parRow(actMain1Ass.TableColName.acmNo) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo1, parRow(actMain1Ass.TableColName.acmNo1) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assNo, parRow(actMain1Ass.TableColName.assNo) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.acmMoney, ToMyNumberFormat(parRow(actMain1Ass.TableColName.acmMoney).ToString))
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assMoney, ToMyNumberFormat(parRow(actMain1Ass.TableColName.assMoney).ToString))
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUnitNo, parRow(actMain1Ass.TableColName.assWorkUnitNo) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUserNo, parRow(actMain1Ass.TableColName.assWorkUserNo) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assMemo, parRow(actMain1Ass.TableColName.assMemo) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assModifyDTime, parRow(actMain1Ass.TableColName.assModifyDTime) & "")
        SetCtrlVal("ctl_" & actMain1Ass.TableColName.assModifyUser, parRow(actMain1Ass.TableColName.assModifyUser) & "")

    End Sub

#End Region

#Region " Button Event "

    '新增功能的控制
    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        ' The order matters. The status is set first so that DisableGrid1LinkBtn locks the row
        ' links, and the index is saved before the buttons switch to add mode.
        ViewState("strWorkStatus") = "add"
        TxtClear(True)
        GetCurrentIndex()   '取目前資料的index
        DisableGrid1LinkBtn()
        BtnAddStatus()

    End Sub

    '编修功能的控制
    Private Sub BtnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEdit.Click

        ' Edit requires a selected row on the current page. The detail fields keep the values
        ' already shown, which become the starting point for the edit.
        If DG_actMain1Ass.Items.Count > 0 Then
            If DG_actMain1Ass.SelectedIndex < 0 Or
                DG_actMain1Ass.SelectedIndex > DG_actMain1Ass.Items.Count - 1 Then
                WebMsgBox.Show("請點選一筆資料。")
                Exit Sub
            End If

            ViewState("strWorkStatus") = "edit"
            DisableGrid1LinkBtn()
            BtnAddStatus()
        Else
            WebMsgBox.Show("請點選一筆資料。")
        End If
    End Sub

    '取消功能的控制
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' "cancel" re-enables the row links. Page_PreRender then reloads the selected row's
        ' record, which discards the user's changes.
        ViewState("strWorkStatus") = "cancel"

        DisableGrid1LinkBtn()
        BindGrid1Data()
        BtnSaveStatus()

    End Sub

    '储存功能的控制
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        ' Called while the status is still add or edit, so the links stay disabled if the save
        ' fails and the user remains in the same mode.
        DisableGrid1LinkBtn()

        Dim strReturnCode As String
        strReturnCode = CheckAllInputData()
        ' Only the exact string "OK" lets the save go on. Any other value is shown to the user,
        ' and the page stays in its current mode.
        If strReturnCode = "OK" Then
            If ViewState("strWorkStatus") = "edit" Then
                ' A failed update returns "N" and leaves the status as it is, so Page_PreRender
                ' keeps the form in edit mode.
                If UpdateEditData() = "N" Then Exit Sub
            ElseIf ViewState("strWorkStatus") = "add" Then
                If UpdateAddData() = "N" Then Exit Sub

                '紀錄新增主鍵
                Dim objUrlParams As New UrlTool.GetUrlParams
                With objUrlParams
                    ' The new row's parent key is taken from the query string, and its assNo from
                    ' the control that UpdateAddData filled. All four must be non-zero for
                    ' Page_PreRender to move to it.
                    intAddAcmYear = Val(Replace(.GetUrlParam("acmYear"), ",", ""))
                    intAddAcmNo = Val(Replace(.GetUrlParam("acmNo"), ",", ""))
                    intAddAcmNo1 = Val(Replace(.GetUrlParam("acmNo1"), ",", ""))
                    intAddAssNo = Val(Replace(GetCtrlVal("ctl_AssNo"), ",", ""))
                End With

                ' Resets to page 0 so that MoveToCurrentData, not the old position, decides the
                ' page that is shown.
                ClearGrid1Index()
            End If

            ' "save" sends Page_PreRender into the browse branch, which then resets the status to
            ' "".
            ViewState("strWorkStatus") = "save"

            BindGrid1Data()
            BtnSaveStatus()
        Else
            WebMsgBox.Show(strReturnCode)
            Exit Sub
        End If

    End Sub

    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        ' With no rows on the current page there is no selected row to take the key from, so the
        ' delete stops here.
        If DG_actMain1Ass.Items.Count <= 0 Then
            WebMsgBox.Show("無資料可刪除。")
            Exit Sub
        End If
        ViewState("strWorkStatus") = "Delete"
        If UpdateDeleteData() = "N" Then Exit Sub

        '刪除該頁最後一筆資料時，顯示前1頁
        If DG_actMain1Ass.CurrentPageIndex <> 0 And DG_actMain1Ass.Items.Count = 1 Then
            DG_actMain1Ass.CurrentPageIndex = DG_actMain1Ass.CurrentPageIndex - 1
        End If

        BindGrid1Data()
        ' Cleared so Page_PreRender takes the browse branch and reloads the newly selected row.
        ViewState("strWorkStatus") = ""

    End Sub

    '搜寻功能的控制
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        ' Only sets the mode and the index here. Page_PreRender runs the query, and LoadGrid1Data
        ' applies whatever is in ctl_WhereSql.
        ViewState("strWorkStatus") = "search"
        ClearGrid1Index()

    End Sub

    '列印按钮
    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        ' Only records the status. Page_PreRender handles it like any other browse state.
        ViewState("strWorkStatus") = "Print"

    End Sub

    ''' <summary>
    '''  資料的檢核
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckAllInputData()

        Dim strReturnCode As String

        ' BtnSave_Click goes ahead only when this returns "OK". Any other string is used as the
        ' message to the user.
        If strReturnCode = "" Then
            strReturnCode = "OK"
        End If

        Return strReturnCode

    End Function

    ''' <summary>
    ''' 作業說明:刪除單筆資料
    ''' </summary>
    ''' <remarks>異動紀錄:1.xxxx年xx月xx日由xxxxx所撰寫</remarks>
    Private Function UpdateDeleteData() As String

        Dim sqlCn As SqlClient.SqlConnection
        Dim sqlCm As SqlClient.SqlCommand
        Dim sqlTrans As SqlClient.SqlTransaction
        ' The connection, command and transaction must be filled here, since all three are used
        ' afterwards. The data call runs inside that transaction, and Commit is reached only if
        ' the call did not throw.
        CheckConnection(sqlCm, sqlTrans, sqlCn)

        Try
            Dim di As DataGridItem = DG_actMain1Ass.Items(DG_actMain1Ass.SelectedIndex)

            ' The key is read from the selected grid row's template controls, not from the detail
            ' fields, with commas stripped before Val. The current time, formatted as "yyyy/MM/dd
            ' HH:mm:ss", and the login user are passed with it.
            DAL.ActMain1Ass.DeleteData(Val(Replace(GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.acmYear), ",", "")), Val(Replace(GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.acmNo), ",", "")), Val(Replace(GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.acmNo1), ",", "")), Val(Replace(GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.assNo), ",", "")), Format(Now(), "yyyy/MM/dd HH:mm:ss"), strLoginUserName, sqlCm, sqlCn, sqlTrans)
            sqlTrans.Commit()
            Return "Y"

        Catch ex As Exception
            ' On any error the message is shown and "N" is returned. Finally still disposes the
            ' command and closes the connection.
            WebMsgBox.Show(ex.Message)
            Return "N"
        Finally
            sqlCm.Dispose()
            sqlCn.Close()
            sqlCn.Dispose()
        End Try

    End Function

    ''' <summary>
    '''   更新已編輯的資料
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateEditData() As String

        Dim sqlCn As SqlClient.SqlConnection
        Dim sqlCm As SqlClient.SqlCommand
        Dim sqlTrans As SqlClient.SqlTransaction
        CheckConnection(sqlCm, sqlTrans, sqlCn)

        Try

            Dim di As DataGridItem = DG_actMain1Ass.Items(DG_actMain1Ass.SelectedIndex)

            ' New values come from the detail fields, and the original key comes from the selected
            ' grid row. This lets the data layer find the row even when the user has changed its
            ' key fields.
            DAL.ActMain1Ass.UpdateData(GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmYear),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo1),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assNo),
                                       Val(ToMyNumberNonFormat((GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmMoney)).ToString) & ""),
                                       Val(ToMyNumberNonFormat((GetCtrlVal("ctl_" & actMain1Ass.TableColName.assMoney)).ToString) & ""),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUnitNo),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUserNo),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assMemo),
                                       Format(Now(), "yyyy/MM/dd HH:mm:ss"),
                                       strLoginUserName,
                                       GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.acmYear),
                                       GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.acmNo),
                                       GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.acmNo1),
                                       GetCtrlVal(di, "ctl_" & actMain1Ass.TableColName.assNo),
                                       sqlCm, sqlCn, sqlTrans)
            sqlTrans.Commit()

            Return "Y"

        Catch ex As Exception
            WebMsgBox.Show(ex.Message)
            Return "N"
        Finally
            sqlCm.Dispose()
            sqlCn.Close()
            sqlCn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' 作業說明:新增單筆資料
    ''' </summary>
    ''' <remarks>異動紀錄:1.xxxx年xx月xx日由xxxxx所撰寫</remarks>
    Private Function UpdateAddData()

        Dim sqlCn As SqlClient.SqlConnection
        Dim sqlCm As SqlClient.SqlCommand
        Dim sqlTrans As SqlClient.SqlTransaction
        CheckConnection(sqlCm, sqlTrans, sqlCn)

        Try
            ' The assNo for the new row is the number GetMaxPKCode returns for the parent key,
            ' read within the same transaction. It is written back to the control, so both
            ' InsertData and BtnSave_Click read the same value.
            Dim tmpAssNo As Integer = Val(DAL.ActMain1Ass.GetMaxPKCode(GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmYear), GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo), GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo1), , sqlCm, sqlCn, sqlTrans) & "")
            SetCtrlVal("ctl_" & actMain1Ass.TableColName.assNo, tmpAssNo)

            DAL.ActMain1Ass.InsertData(GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmYear),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmNo1),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assNo),
                                       Val(ToMyNumberNonFormat((GetCtrlVal("ctl_" & actMain1Ass.TableColName.acmMoney)).ToString) & ""),
                                       Val(ToMyNumberNonFormat((GetCtrlVal("ctl_" & actMain1Ass.TableColName.assMoney)).ToString) & ""),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUnitNo),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assWorkUserNo),
                                       GetCtrlVal("ctl_" & actMain1Ass.TableColName.assMemo),
                                       Format(Now(), "yyyy/MM/dd HH:mm:ss"),
                                       strLoginUserName,
                                       sqlCm, sqlCn, sqlTrans)

            ' Committed only after the insert succeeds. A failure returns "N", and BtnSave_Click
            ' then leaves the page in add mode.
            sqlTrans.Commit()

            Return "Y"

        Catch ex As Exception
            WebMsgBox.Show(ex.Message)
            Return "N"
        Finally
            sqlCm.Dispose()
            sqlCn.Close()
            sqlCn.Dispose()
        End Try

    End Function

#End Region


End Class
