<%@ Page Codebehind="ErrorDisplay.aspx.vb" AutoEventWireup="false" Inherits="vbErrorSnippet.ErrorDisplay" %>
<html>
<head><title>Server error</title></head>
<body>
<h1>Server error</h1>
<p><asp:Label id="lblError" runat="server" /></p>
</body>
</html>
