<%@ Page Codebehind="WebForm1.aspx.vb" AutoEventWireup="false" Inherits="vbErrorSnippet.WebForm1" %>
<html>
<head><title>Upload a file</title></head>
<body>
<form runat="server" enctype="multipart/form-data">
<h1>Upload a file</h1>
<input type="file" id="filUpload" runat="server">
<asp:Button id="butUpload" runat="server" Text="Upload" />
<asp:Literal id="litError" runat="server" />
<p><asp:ListBox id="lstFiles" runat="server" /></p>
</form>
</body>
</html>
