<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmActMain1Group.aspx.vb" Inherits="UI.VelvaVio.Web.FrmActMain1Group" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>案件群組設定</title></head>
<body>
<form id="form1" runat="server">
    <p>文號 <asp:TextBox ID="ctl_acmWordNum" runat="server" />
       內容 <asp:TextBox ID="ctl_AcmMemo" runat="server" />
       發文單位 <asp:DropDownList ID="ctl_AcmWorkUnitNo" runat="server" />
       案件編號 <asp:TextBox ID="ctl_AcmTopNo1" runat="server" />
       <asp:Button ID="BtnSearch" runat="server" Text="查詢" />
       <asp:Button ID="btnSave" runat="server" Text="儲存" /></p>
    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10">
        <Columns>
            <asp:TemplateField HeaderText="選取"><ItemTemplate><asp:CheckBox ID="CBSelect" runat="server" /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField HeaderText="文號"><ItemTemplate><asp:Label ID="lbAcmWordNum" runat="server" Text='<%# Eval("acmWordNum") %>' ToolTip='<%# Eval("acmNo") %>' /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField HeaderText="案件編號"><ItemTemplate><asp:Label ID="lbAcmNo1" runat="server" Text='<%# Eval("acmNo1") %>' /></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="acmMemo" HeaderText="內容" />
            <asp:BoundField DataField="acmWorkDepName" HeaderText="發文單位" />
            <asp:BoundField DataField="acmTopNo1" HeaderText="最上層案件編號" />
            <asp:TemplateField HeaderText="來源案件編號"><ItemTemplate><asp:TextBox ID="TBAcmSourNo1" runat="server" Text='<%# Eval("acmSourNo1") %>' /></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
</form>
</body>
</html>
