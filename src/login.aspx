<%@ Page Language="vb" AutoEventWireup="false" Inherits="Login" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Sign in</title></head>
<body>
<form id="form1" runat="server">
  <p>User <asp:TextBox ID="txtUser" runat="server" /></p>
  <p>Password <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
  <asp:Button ID="btnLogin" runat="server" Text="Sign in" />
  <asp:Label ID="msgLogin" runat="server" ForeColor="Red" />
</form>
</body>
</html>
