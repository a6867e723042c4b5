<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in, which is not part of this project: it sets the session's user and
     hospital from the address (UserCode, HoCode) and goes on to ReturnUrl. The start copies it into the site. --%>
<script runat="server">
    Sub Page_Load()
        Session("UserCode") = Request.QueryString("UserCode")
        Session("HoCode") = Request.QueryString("HoCode")
        Response.Redirect(Request.QueryString("ReturnUrl"))
    End Sub
</script>
