<%@ Control Language="C#" AutoEventWireup="true" CodeFile="SelectLanguage.ascx.cs" Inherits="SelectLanguage" %>
<asp:DropDownList ID="ddlLanguages" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlLanguages_SelectedIndexChanged" />
