<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.BookMarkEdit" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>修改标签</title>
</head>
<body>
<form method="post" runat="server">
<input type="hidden" id="BookMarkID" runat="server">
标签名称：<input type="text" id="BookMarkName" runat="server"><br>
标签说明：<input type="text" id="BookMarkDesc" runat="server"><br>
标签内容：<input type="text" id="BookMarkText" runat="server"><br>
<input type="submit" value="保存">
<asp:Label id="Label1" runat="server" />
</form>
</body>
</html>
