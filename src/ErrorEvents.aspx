<%@ Page Codebehind="Errors.aspx.vb" AutoEventWireup="false" Inherits="vbErrorSnippet.Errors" %>
<html>
<head><title>Error events</title></head>
<body>
<form runat="server">
<h1>Error events</h1>
<asp:Literal id="litError" runat="server" />
<p>Name: <asp:TextBox id="txtName" runat="server" />
<asp:RequiredFieldValidator id="vldtxtName" runat="server" ControlToValidate="txtName" ErrorMessage="Please enter a name." /></p>
<asp:Button id="butThrowException" runat="server" Text="Throw Exception" />
<asp:Button id="butServerError" runat="server" Text="Server Error" />
</form>
</body>
</html>
