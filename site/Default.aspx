<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="refresh" content="0;url=User/formatView.aspx" />
    <title>Label formats</title>
</head>
<body><a href="User/formatView.aspx">Label formats</a></body>
</html>
