<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmM1GroupSearch.aspx.vb" Inherits="UI.VelvaVio.Web.FrmM1GroupSearch" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>案件群組查詢</title></head>
<body>
<form id="form1" runat="server">
    <p>發文單位 <asp:DropDownList ID="ctl_AcmWorkUnitNo" runat="server" />
       文號 <asp:TextBox ID="ctl_acmWordNum" runat="server" />
       內容 <asp:TextBox ID="ctl_AcmMemo" runat="server" />
       <asp:Button ID="BtnSearch" runat="server" Text="查詢" /></p>
    <asp:DataGrid ID="DG_actMain1" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:BoundColumn DataField="acmWordNum" HeaderText="文號" />
            <asp:BoundColumn DataField="acmNo1" HeaderText="案件編號" />
            <asp:BoundColumn DataField="acmMemo" HeaderText="內容" />
        </Columns>
    </asp:DataGrid>
</form>
</body>
</html>
