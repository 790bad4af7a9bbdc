<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmActMain1Ass.aspx.vb" Inherits="UI.VelvaVio.Web.FrmActMain1Ass" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>驗收單次資料</title>
<script>
    // The memo text typed in TBSearchSql goes to the server in ctl_WhereSql.
    function fnCallSearchDialog() {
        document.getElementById('ctl_WhereSql').value = document.getElementById('TBSearchSql').value;
    }
</script>
</head>
<body>
<form id="form1" runat="server">
    <h3><asp:Label ID="ctl_acmWordNum" runat="server" /></h3>
    <p>年度 <asp:TextBox ID="ctl_AcmYear" runat="server" />
       案號 <asp:TextBox ID="ctl_AcmNo" runat="server" />
       案件編號 <asp:TextBox ID="ctl_AcmNo1" runat="server" />
       驗收序號 <asp:TextBox ID="ctl_AssNo" runat="server" /></p>
    <p>案件金額 <asp:TextBox ID="ctl_AcmMoney" runat="server" />
       驗收單位 <asp:DropDownList ID="ctl_AssWorkUnitNo" runat="server" />
       驗收人 <asp:TextBox ID="ctl_AssWorkUserNo" runat="server" />
       驗收金額 <asp:TextBox ID="ctl_AssMoney" runat="server" /></p>
    <p>驗收說明 <asp:TextBox ID="ctl_AssMemo" runat="server" /></p>
    <p><asp:Button ID="BtnAdd" runat="server" Text="新增" />
       <asp:Button ID="BtnEdit" runat="server" Text="修改" />
       <asp:Button ID="BtnDelete" runat="server" Text="刪除" />
       <asp:Button ID="BtnSave" runat="server" Text="儲存" />
       <asp:Button ID="BtnCancel" runat="server" Text="取消" />
       <asp:Button ID="BtnSearch" runat="server" Text="查詢" />
       <asp:Button ID="BtnPrint" runat="server" Text="列印" OnClientClick="window.print();" />
       查詢驗收說明 <asp:TextBox ID="TBSearchSql" runat="server" /></p>
    <input type="hidden" id="ctl_WhereSql" runat="server" />
    <input type="hidden" id="ctl_OrderSql" runat="server" />
    <asp:DataGrid ID="DG_actMain1Ass" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" AllowSorting="true">
        <Columns>
            <asp:ButtonColumn CommandName="Select" Text="選取" />
            <asp:TemplateColumn HeaderText="年度"><ItemTemplate><asp:Label ID="ctl_acmYear" runat="server" Text='<%# Eval("acmYear") %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="案號"><ItemTemplate><asp:Label ID="ctl_acmNo" runat="server" Text='<%# Eval("acmNo") %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="案件編號"><ItemTemplate><asp:Label ID="ctl_acmNo1" runat="server" Text='<%# Eval("acmNo1") %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="驗收序號" SortExpression="assNo"><ItemTemplate><asp:Label ID="ctl_assNo" runat="server" Text='<%# Eval("assNo") %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="acmMoney" HeaderText="案件金額" DataFormatString="{0:#,0}" SortExpression="acmMoney" />
            <asp:BoundColumn DataField="assMoney" HeaderText="驗收金額" DataFormatString="{0:#,0}" SortExpression="assMoney" />
            <asp:BoundColumn DataField="assWorkUnitNo" HeaderText="驗收單位" SortExpression="assWorkUnitNo" />
            <asp:BoundColumn DataField="assWorkUserNo" HeaderText="驗收人" />
            <asp:BoundColumn DataField="assMemo" HeaderText="驗收說明" SortExpression="assMemo" />
            <asp:BoundColumn DataField="assModifyDTime" HeaderText="異動時間" />
            <asp:BoundColumn DataField="assModifyUser" HeaderText="異動人員" />
        </Columns>
    </asp:DataGrid>
</form>
</body>
</html>
