<%@ Application Language="C#" Inherits="LanroRex.WebApp.Global_asax" %>
