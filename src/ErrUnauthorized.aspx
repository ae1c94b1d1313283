<%@ Page Codebehind="ErrUnauthorized.aspx.vb" AutoEventWireup="false" Inherits="vbErrorSnippet.ErrUnauthorized" %>
<html>
<head><title>Not allowed</title></head>
<body>
<h1>Not allowed</h1>
<p>You are not allowed to see the page that you asked for.</p>
</body>
</html>
