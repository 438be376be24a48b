<%@ Page Language="C#" AutoEventWireup="false" Inherits="LanroRex.WebApp.Report" EnableViewState="false" %>
<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Report</title>
</head>
<body>
    <form id="frmReport" runat="server">
    </form>
</body>
</html>
