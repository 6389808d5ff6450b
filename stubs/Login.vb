' Stand-in for the hospital system's sign-in page (~/Login.aspx), not the real one:
' it signs in whoever asks, with the UserCode and HoCode of the query, and returns to ReturnUrl.
Namespace ASP
    Public Class login_aspx
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            Session("UserCode") = Request("UserCode")
            Session("HoCode") = Request("HoCode")
            Response.Redirect(Request("ReturnUrl"))
        End Sub
    End Class
End Namespace
