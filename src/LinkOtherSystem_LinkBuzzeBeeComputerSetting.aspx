<%@ Page AutoEventWireup="false" Inherits="LinkOtherSystem_LinkBuzzeBeeComputerSetting" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>BuzzeBees Terminal Setting</title></head>
<body>
<form id="mainForm" runat="server">
<div id="showContent" runat="server">
<h3><asp:Label ID="lblHeader" runat="server" /></h3>
<asp:DropDownList ID="cboShopName" runat="server" AutoPostBack="true" />
<a href="javascript:history.back()"><asp:Label ID="lblGoBack" runat="server" /></a>
<div id="dvUpdateText" runat="server"></div>
<div id="dvErrorMsg" runat="server"></div>
<table>
<thead><tr>
<th id="thComputerID" runat="server"><asp:Label ID="lblComputerID" runat="server" /></th>
<th id="thShopName" runat="server"><asp:Label ID="lblShopName" runat="server" /></th>
<th id="thComputerName" runat="server"><asp:Label ID="lblComputerName" runat="server" /></th>
<th id="thTerminalID" runat="server"><asp:Label ID="lblBuzzeBeeTerminalID" runat="server" /></th>
</tr></thead>
<tbody id="dvComputerSetting" runat="server"></tbody>
</table>
<asp:Button ID="cmdSubmit" runat="server" />
</div>
</form>
</body>
</html>
