<%@ Page Inherits="Bellevia.WebControls.Example.DefaultPage" AutoEventWireup="false" %>
<%@ Register Assembly="BelleviaWebControls" Namespace="Bellevia.WebControls" TagPrefix="bv" %>
<html>
<head><title>Bellevia UltimatePanel example</title></head>
<body>
<form id="Form1" runat="server">
  <bv:UltimatePanel id="Panel1" runat="server" PanelSource="menu.xml" ScriptPath="~/Scripts/" CssFile="~/BelleviaPanelStyles.css" PanelWidth="200px">
    <asp:TextBox id="Search" runat="server" Width="150px" />
  </bv:UltimatePanel>
  <p>Clicked: <asp:Label id="Clicked" runat="server" /></p>
  <p>Path: <asp:Label id="NavigationPath" runat="server" /></p>
</form>
</body>
</html>
