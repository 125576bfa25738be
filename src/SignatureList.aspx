<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.SignatureList" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>签章列表</title>
</head>
<body>
<a href="SignatureAddFrm.aspx">增加签章</a>
<table border="1">
<tr><td>编号</td><td>用户名</td><td>签章名称</td><td>签章类型</td><td>操作</td></tr>
<%= GetSignatureList() %>
</table>
</body>
</html>
