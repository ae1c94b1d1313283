Public Class WebForm1
    Inherits System.Web.UI.Page

    Protected WithEvents lstFiles As System.Web.UI.WebControls.ListBox
    Protected WithEvents filUpload As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents litError As System.Web.UI.WebControls.Literal
    Protected WithEvents butUpload As System.Web.UI.WebControls.Button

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
        litError.Text = ""
    End Sub

    Private Sub butUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butUpload.Click
        Dim strFileName As String = filUpload.PostedFile.FileName

        Dim staFileName() As String = strFileName.Split("\"c, "/"c)

        Try
            If filUpload.PostedFile.ContentLength = 0 Then Throw New System.IO.FileNotFoundException
            'A page, handler or settings file would be run or read by the server, so it is refused
            If Array.IndexOf(New String() {".aspx", ".ashx", ".asmx", ".svc", ".asax", ".config"}, System.IO.Path.GetExtension(staFileName(staFileName.GetUpperBound(0))).ToLower()) >= 0 Then Throw New System.UnauthorizedAccessException("Files of this type can't be uploaded.")

            'Here we'll save the file
            filUpload.PostedFile.SaveAs(Request.MapPath(Request.ApplicationPath) & "\" & staFileName(staFileName.GetUpperBound(0)))
            lstFiles.Items.Add(staFileName(staFileName.GetUpperBound(0)))
            lstFiles.SelectedIndex = 0

        Catch fileError As System.IO.FileNotFoundException
            litError.Text = "<p>The file does not exist.</p>"
        Catch webError As Net.WebException
            litError.Text = "<p>An Internet error occurred while uploading the file.</p>"
        Catch generalError As Exception
            litError.Text = "<p>The following error occurred:</p>" & generalError.Message & "<br>"
        End Try
    End Sub

End Class
