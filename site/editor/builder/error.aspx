<%@ Page Language="C#" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head>
    <title>Not signed in</title>
    <meta charset="utf-8" />
</head>
<body style="font-family:tahoma,arial; font-size:12px">
    <p>You are not signed in, or your session has ended.</p>
    <p><a href="../../signin.aspx">Sign in</a></p>
</body>
</html>
