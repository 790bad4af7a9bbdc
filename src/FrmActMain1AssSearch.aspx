<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmActMain1AssSearch.aspx.vb" Inherits="UI.VelvaVio.Web.FrmActMain1AssSearch" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><meta charset="utf-8" /><title>驗收單次資料查詢</title></head>
<body>
<form id="form1" runat="server">
    <p>發文單位 <asp:DropDownList ID="ctl_AcmWorkUnitNo" runat="server" />
       文號 <asp:TextBox ID="ctl_acmWordNum" runat="server" />
       內容 <asp:TextBox ID="ctl_AcmMemo" runat="server" />
       <asp:Button ID="BtnSearch" runat="server" Text="查詢" /></p>
    <input type="hidden" id="ctl_OrderSql" runat="server" />
    <asp:DataGrid ID="DG_actMain1" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" AllowSorting="true">
        <Columns>
            <asp:TemplateColumn HeaderText="文號" SortExpression="M.acmWordNum">
                <ItemTemplate><asp:HyperLink ID="hlAcmWordNum" runat="server" Text='<%# Eval("acmWordNum") %>'
                    NavigateUrl='<%# String.Format("FrmActMain1Ass.aspx?acmYear={0}&acmNo={1}&acmNo1={2}&acmWordNum={3}", Eval("acmYear"), Eval("acmNo"), Eval("acmNo1"), Server.UrlEncode(Convert.ToString(Eval("acmWordNum")))) %>' /></ItemTemplate>
            </asp:TemplateColumn>
            <asp:BoundColumn DataField="acmNo1" HeaderText="案件編號" SortExpression="M1.acmNo1" />
            <asp:BoundColumn DataField="acmWorkDepName" HeaderText="發文單位" SortExpression="WD.dptName" />
            <asp:BoundColumn DataField="acmWorkUserNo" HeaderText="承辦人" />
            <asp:BoundColumn DataField="acmMoney" HeaderText="金額" DataFormatString="{0:#,0}" SortExpression="M1.acmMoney" />
            <asp:BoundColumn DataField="acmMemo" HeaderText="內容" SortExpression="M1.acmMemo" />
        </Columns>
    </asp:DataGrid>
</form>
</body>
</html>
