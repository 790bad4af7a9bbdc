' Lets a user search the documents linked to one main document and set or clear each one's
' grouping source number. On every request, Page_Load reads the year, number and word number from
' the request into page fields, taking the session default when the year is 0. On first load it
' looks up a missing word number, locks it into the filter box and binds the department list.
' Search and paging build optional filter fragments with parameters and rebind the grid. Save
' deletes and re-inserts the checked rows inside a single transaction.
Imports System.Web.UI.WebControls
Imports MyDBTools.DBSQLTool

Public Class FrmActMain1Group
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' These fields are refilled from the request on every load, postbacks included, so the click
    ''' handlers reuse the first request's values.
    ''' </summary>
    Dim intDefAcmYear As Integer, intDefAcmNo As Integer, strDefAcmWordNum As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Val yields 0 for a missing or non-numeric value; an absent acmYear gives 0, which the
        ' session default then replaces.
        intDefAcmYear = Val(InformationSecurityDefense.Defense_XSS.XSSHtmlEncodeV1(Request("acmYear"), 0))
        intDefAcmNo = Val(InformationSecurityDefense.Defense_XSS.XSSHtmlEncodeV1(Request("acmNo"), 0))
        strDefAcmWordNum = InformationSecurityDefense.Defense_XSS.XSSHtmlEncode(Request("acmWordNum"), 0)

        If intDefAcmYear = 0 Then intDefAcmYear = MySessionTools.SessionManager.Default_Year

        If Not IsPostBack Then
            If intDefAcmNo > 0 Then
                If strDefAcmWordNum = "" Then
                    strDefAcmWordNum = GetDBVal("Select acmWordNum From actMain Where acmYear=@parAcmYear And acmNo=@parAcmNo ",
                            New MyDBTools.DBBaseTool.ParameterCollection From {
                            GetSqlParameter("@parAcmYear", intDefAcmYear, SqlDbType.SmallInt),
                            GetSqlParameter("@parAcmNo", intDefAcmNo, SqlDbType.Int)
                            })
                End If
            End If

            ' A known word number is fixed in a disabled box, so every search stays on that one
            ' document.
            If strDefAcmWordNum <> Nothing Then
                ctl_acmWordNum.Text = strDefAcmWordNum
                ctl_acmWordNum.Enabled = False
            End If

            LoadDDLDep()
        End If

    End Sub

    Private Sub LoadDDLDep()
        Dim dt As DataTable

        dt = DB.BasicData.DAT.BasicDataDT.GetDepDT()

        MyWebTools.DDLTools.BindData(ctl_AcmWorkUnitNo, dt, "......")

    End Sub

    ''' <summary>
    ''' Each filter adds an "And ..." fragment and its parameter only when its control has text.
    ''' GetSelectDT receives the fragments together with pc.
    ''' </summary>
    Private Sub LoadGridData()
        Dim strSQL As String = ""
        Dim pc As New MyDBTools.DBBaseTool.ParameterCollection()

        '主要來文
        If ctl_acmWordNum.Text <> Nothing Then
            ' The top word number is matched first, then the source word number, then the row's
            ' own.
            strSQL &= " And IsNull(IsNull(M.acmTopWordNum, M.acmSourWordNum), M.acmWordNum)=@parAcmWordNum " & vbCrLf
            pc.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmWordNum", ctl_acmWordNum.Text, SqlDbType.VarChar))
        End If

        '發函內容
        If ctl_AcmMemo.Text <> Nothing Then
            strSQL &= " And M1.acmMemo Like @parAcmMemo " & vbCrLf
            ' The text is wrapped for a contains match, so "abc" becomes "%abc%".
            pc.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmMemo", "%" & ctl_AcmMemo.Text & "%", SqlDbType.NVarChar))
        End If

        '發文單位
        If ctl_AcmWorkUnitNo.Text <> Nothing Then
            ' The condition tests the list's Text, but SelectedValue is what gets bound.
            strSQL &= " And M1.acmWorkUnitNo = @parAcmWorkUnitNo " & vbCrLf
            pc.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmWorkUnitNo", ctl_AcmWorkUnitNo.SelectedValue, SqlDbType.VarChar))
        End If

        '案件編號
        If ctl_AcmTopNo1.Text <> Nothing Then
            ' The In list holds a single parameter, so this compares against the whole entered
            ' text as one value.
            strSQL &= " And Convert(VARCHAR, IsNull(IsNull(G.acmTopNo1, G.acmSourNo1), M1.acmNo1)) In ( @parAcmNo1 ) " & vbCrLf
            pc.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmNo1", ctl_AcmTopNo1.Text, SqlDbType.VarChar))
        End If

        GridView1.DataSource = DB.VelvaVio.DAT.DAL.ActMain1Group.GetSelectDT(intDefAcmYear, intDefAcmNo, 0, , strSQL, , pc)
        GridView1.DataBind()

    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim cn As SqlClient.SqlConnection
        Dim trans As SqlClient.SqlTransaction
        Dim cmd As SqlClient.SqlCommand
        Dim blnConnExist As Boolean, strLoginName As String, strNow As String
        Dim strAcmSourNo1 As String

        ' CheckConnection fills cmd, trans and cn, and its result decides whether Finally closes
        ' them.
        blnConnExist = CheckConnection(cmd, trans, cn)
        strLoginName = MySessionTools.SessionManager.Login_UserName
        ' Every row written by this save gets this same timestamp.
        strNow = Format(Now(), "yyyy/MM/dd HH:mm:ss")

        Try

            strAcmSourNo1 = ""
            For Each gRow As GridViewRow In GridView1.Rows
                If MyWebTools.ObjCtrlTool.GetCtrlVal(gRow, "CBSelect") = True Then

                    '都要先刪除
                    DB.VelvaVio.DAT.DAL.ActMain1Group.DeleteData(intDefAcmYear, MyExtensionsTools.ExtenNum.ToMyInteger(MyWebTools.ObjCtrlTool.GetCtrlToolTip(gRow, "lbAcmWordNum")), MyWebTools.ObjCtrlTool.GetCtrlVal(gRow, "lbAcmNo1"), strLoginName, strNow, cmd, cn, trans)
                    ' The delete runs for every checked row, so an empty or "0" source number just
                    ' removes the row's grouping. A value like "12" passes Val > 0 and is inserted
                    ' again.
                    strAcmSourNo1 = MyWebTools.ObjCtrlTool.GetCtrlVal(gRow, "TBAcmSourNo1")
                    If Val(strAcmSourNo1) > 0 Then
                        DB.VelvaVio.DAT.DAL.ActMain1Group.InsertData(intDefAcmYear, MyExtensionsTools.ExtenNum.ToMyInteger(MyWebTools.ObjCtrlTool.GetCtrlToolTip(gRow, "lbAcmWordNum")), MyWebTools.ObjCtrlTool.GetCtrlVal(gRow, "lbAcmNo1"), 0, strAcmSourNo1, strLoginName, strNow, cmd, cn, trans)
                    End If
                End If
            Next

            ' The commit happens only after all rows are done, so a failure on any row rolls back
            ' every delete and insert before it.
            trans.Commit()

            MyWebTools.WebMsgBox.Show("設定完成。")

        Catch ex As Exception

            trans.Rollback()
            MyWebTools.WebMsgBox.Show(ex.Message)

        Finally

            ' The connection objects are closed only when CheckConnection returned True.
            If blnConnExist = True Then
                CloseCn(cn, cmd, trans)
            End If

        End Try

    End Sub

    Protected Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click

        LoadGridData()

    End Sub

    Private Sub GridView1_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GridView1.PageIndexChanging
        GridView1.PageIndex = e.NewPageIndex
        ' The grid is queried again with the current filter boxes for the new page.
        LoadGridData()
    End Sub

    Protected Sub GridView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GridView1.SelectedIndexChanged

    End Sub
End Class
