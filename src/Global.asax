<%@ Application Codebehind="Global.asax.vb" Inherits="vbErrorSnippet.Global" %>
