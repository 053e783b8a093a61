<%@ WebHandler Language="C#" Class="FENRIZA.Excise.ExciseWeb.FileHandler" %>
