<%@ Page Language="C#" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head><title>Register</title></head>
<body>
<p>Sign in, or register with the site, to add and find articles.</p>
<p><a href="../../../Login.aspx">Sign in</a></p>
</body>
</html>
