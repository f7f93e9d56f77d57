<%-- Stand-in for the sign-in screen of the larger program, for trying the page by hand:
     signin.aspx?login=NAME signs in as NAME and opens the page. --%>
<%@ Page Language="VB" %>
<script runat="server">
    Sub Page_Load()
        FormsAuthentication.SetAuthCookie(Request.QueryString("login"), False)
        Response.Redirect("step1cont.aspx")
    End Sub
</script>
