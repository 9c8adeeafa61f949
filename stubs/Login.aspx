<%@ Page Language="vb" %>
<%-- Stand-in for the sign-in of the larger program: it puts a user code and a store counter into the
     session and goes on to the rate editing page. The start command serves it at /Login.aspx. --%>
<script runat="server">
    Protected Sub btnSignIn_Click(sender As Object, e As EventArgs)
        Session("UserCode") = txtUserCode.Text
        Session("StoreCounter") = txtStoreCounter.Text
        Response.Redirect("~/StoreRateEditing.aspx")
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        User code <asp:TextBox ID="txtUserCode" runat="server" />
        Store counter <asp:TextBox ID="txtStoreCounter" runat="server" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" OnClick="btnSignIn_Click" />
    </form>
</body>
</html>
