<%@ Page Language="VB" %>
<%-- Stand-in for the hospital program's sign-in, which is not rebuilt: it sets Session("UserCode") and Session("HoCode")
     from the form, as the real sign-in does, and opens the Bulk Sale page in a window of its own. It checks no password. --%>
<script runat="server">
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Request.HttpMethod = "POST" Then
            Session("UserCode") = Request.Form("UserCode")
            Session("HoCode") = Request.Form("HoCode")
            Response.Redirect("../src/BloodBankBulkSale.aspx")
        End If
    End Sub
</script>
<html>
<head><title>Sign in (stand-in)</title></head>
<body>
    <form method="post" target="_blank">
        User <input type="text" name="UserCode" value="admin" />
        Hospital <input type="text" name="HoCode" value="H01" />
        <input type="submit" value="Sign in" />
    </form>
</body>
</html>
