<%@ Page Language="VB" %>

<!DOCTYPE html>
<html>
<head>
    <title>Error</title>
</head>
<body>
    <h1><%: Request.QueryString("Message") %></h1>
</body>
</html>
