' Shows the message that the page which sent the user here gives in the query string.
Public Class ErrorForm
    Inherits System.Web.UI.Page

    Protected WithEvents lblMessage As HtmlControls.HtmlGenericControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblMessage.InnerText = Request("Message")
    End Sub
End Class
