' Stand-in for the larger program's sign-in service, not a real sign-in: it puts the user code and hospital code
' that are posted into the session, as that sign-in does, and opens the page.
Public Class SignIn
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.HttpMethod = "POST" Then
            Session("UserCode") = Request.Form("UserCode")
            Session("HoCode") = Request.Form("HoCode")
            Response.Redirect("~/FA_DiscountCategoryMarking.aspx")
        End If
    End Sub
End Class
