<%@ Page Language="C#" AutoEventWireup="false" Inherits="LanroRex.WebApp._Default" EnableEventValidation="false" ValidateRequest="false" %>
<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title id="titletag" runat="server">LanroRex</title>
    <link id="maincss" runat="server" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Literal ID="webappcustomstyles" runat="server" />
        <asp:Panel ID="mainPanel" runat="server" EnableViewState="false" />
        <asp:Literal ID="webappmischtml" runat="server" />
        <asp:Literal ID="webappmiscdivisions" runat="server" />
        <asp:Literal ID="webappscripts" runat="server" />
        <asp:Literal ID="submitProtectContainer" runat="server" />
        <asp:Literal ID="windowLayoutContainer" runat="server" />
    </form>
</body>
</html>
