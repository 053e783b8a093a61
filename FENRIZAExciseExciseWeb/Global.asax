<%@ Application Language="C#" Inherits="FENRIZA.Excise.ExciseWeb.Global_asax" %>
