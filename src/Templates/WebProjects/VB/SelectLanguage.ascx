<%@ Control Language="VB" AutoEventWireup="false" CodeFile="SelectLanguage.ascx.vb" Inherits="SelectLanguage" %>
<asp:DropDownList ID="ddlLanguages" runat="server" AutoPostBack="true" />
