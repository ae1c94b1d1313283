<%@ Page Codebehind="PageNotFound.aspx.vb" AutoEventWireup="false" Inherits="vbErrorSnippet.PageNotFound" %>
<html>
<head><title>Page not found</title></head>
<body>
<h1>Page not found</h1>
<p><asp:Label id="lblError" runat="server" /></p>
</body>
</html>
