Public Class ReturnImage
    Inherits System.Web.UI.Page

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

        Dim GraphName As String

        GraphName = Request("Name").ToString

        Response.ClearContent()
        ' No graph in the session, as after it expired: the image is not found
        If Session(GraphName) Is Nothing Then
            Response.StatusCode = 404
            Return
        End If
        Response.ContentType = Session(GraphName & "Type").ToString
        Response.BinaryWrite(Session(GraphName))

    End Sub

End Class
