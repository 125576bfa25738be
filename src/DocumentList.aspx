<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.DocumentList" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>文档列表</title>
</head>
<body>
<form method="get" action="DocumentEdit.aspx">
用户名：<input type="text" id="username" name="UserName" value="演示用户">
模版：<%= GetTemplateList("Template", ".doc") %>
<input type="hidden" name="FileType" value=".doc">
<input type="submit" value="新建文档">
</form>
<table border="1">
<tr><td>编号</td><td>主题</td><td>作者</td><td>类型</td><td>日期</td><td>操作</td></tr>
<%= GetTableContent() %>
</table>
</body>
</html>
