Public Class Errors
    Inherits System.Web.UI.Page

    Protected WithEvents vldtxtName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    Protected WithEvents butThrowException As System.Web.UI.WebControls.Button
    Protected WithEvents litError As System.Web.UI.WebControls.Literal
    Protected WithEvents butServerError As System.Web.UI.WebControls.Button

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("Error") <> Nothing And Session("Error") <> "" Then
            litError.Text = "<p>The following error occurred:</p>" & Session("Error") & "<br>"
            Session("Error") = ""
        End If
    End Sub
    Private Sub Page_Error(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Error
        Dim ErrorException As System.Exception = Server.GetLastError
        Session("Error") = ErrorException.Message
        Server.ClearError()
        Response.Redirect("ErrorEvents.aspx")
    End Sub

    Private Sub butThrowException_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butThrowException.Click
        Throw New System.IO.FileNotFoundException()
    End Sub

    Private Sub butServerError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butServerError.Click
        vldtxtName.ControlToValidate = "xtName"
    End Sub
End Class
