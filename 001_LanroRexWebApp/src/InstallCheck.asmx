<%@ WebService Language="C#" Class="LanroRex.WebApp.InstallCheck" %>
