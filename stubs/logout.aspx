<%-- Stand-in for the application's sign-in page, which is not part of this project.
     GET signs the visitor out and shows a form; POST issues the Forms ticket for the staff number
     given, after which the application's pages are opened with that StaffID and its StaffRoleID. --%>
<%@ Page Language="C#" %>
<script runat="server">
    protected void Page_Load(object sender, EventArgs e)
    {
        string user = Request.Form["user"];
        if (Request.HttpMethod == "POST" && !String.IsNullOrEmpty(user))
        {
            FormsAuthentication.SetAuthCookie(user, false);
            signedIn.Text = "Signed in as " + Server.HtmlEncode(user);
        }
        else
            FormsAuthentication.SignOut();
    }
</script>
<!DOCTYPE html>
<html><body>
<asp:Literal ID="signedIn" runat="server" />
<form method="post">Sign in as staff number <input name="user" /> <button type="submit">Sign in</button></form>
</body></html>
