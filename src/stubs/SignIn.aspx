<%-- Stand-in for the larger program's sign-in service: it keeps the user code and hospital code that it is given. --%>
<%@ Page AutoEventWireup="false" CodeBehind="SignIn.aspx.vb" Inherits="SignIn" %>
<!DOCTYPE html>
<html>
<head><title>Sign in (stand-in)</title></head>
<body>
    <form method="post">
        User code <input name="UserCode" /> Hospital code <input name="HoCode" />
        <input type="submit" value="Sign in" />
    </form>
</body>
</html>
