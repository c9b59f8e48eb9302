<%@ Page Title="Welcome" Language="C#" AutoEventWireup="true" CodeBehind="Default.aspx.cs" Inherits="WebApp._Default" %>

<!DOCTYPE html>
<html>
<head runat="server">
    <title></title>
</head>
<body>
    <form id="form1" runat="server">
        <h1>Hello web</h1>
        <p>A page to try the localization on.</p>
        <asp:Label ID="lblHello" runat="server" Text="Hello there"></asp:Label>
        <asp:Button ID="btnGo" runat="server" Text="Go" ToolTip="Press to go" OnClick="btnGo_Click" />
    </form>
</body>
</html>
