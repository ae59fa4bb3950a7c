<%@ Page Language="VB" %>
<%-- Stand-in for the larger program's sign-in: takes the session values from its form, checks nothing. --%>
<script runat="server">
    Protected Sub btnSignIn_Click(sender As Object, e As EventArgs)
        Session("HoCode") = txtHoCode.Text
        Session("UserCode") = txtUserCode.Text
        Session("UserName") = txtUserName.Text
        Session("LbCode") = txtLbCode.Text
        Dim returnUrl As String = Request.QueryString("ReturnUrl")
        Response.Redirect(If(String.IsNullOrEmpty(returnUrl) OrElse Not returnUrl.StartsWith("/"), "TestResultSearch.aspx", returnUrl))
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="SignInForm" runat="server">
        <h2>Sign in</h2>
        <p>Hospital <asp:TextBox ID="txtHoCode" runat="server" /></p>
        <p>User code <asp:TextBox ID="txtUserCode" runat="server" /></p>
        <p>User name <asp:TextBox ID="txtUserName" runat="server" /></p>
        <p>Lab outlet <asp:TextBox ID="txtLbCode" runat="server" /></p>
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" OnClick="btnSignIn_Click" />
    </form>
</body>
</html>
