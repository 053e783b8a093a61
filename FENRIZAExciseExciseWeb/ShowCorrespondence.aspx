<%@ Page Language="C#" AutoEventWireup="false" Theme="" Inherits="FENRIZA.Excise.ExciseWeb.ShowCorrespondence" %>
