<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.BookMarkAdd" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>增加标签</title>
</head>
<body>
<form method="post" runat="server">
标签名称：<input type="text" name="BookMarkName"><br>
标签说明：<input type="text" name="BookMarkDesc"><br>
标签内容：<input type="text" name="BookMarkText"><br>
<input type="submit" value="保存">
<asp:Label id="Label1" runat="server" />
</form>
</body>
</html>
