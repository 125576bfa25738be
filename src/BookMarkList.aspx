<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.BookMarkList" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>标签列表</title>
<script type="text/javascript">
function ConfirmDel(url) { if (confirm("确定要删除吗？")) location.href = url; }
</script>
</head>
<body>
<a href="BookMarkAdd.aspx">增加标签</a>
<table border="1">
<tr><td>编号</td><td>标签名称</td><td>标签说明</td><td>标签内容</td><td>操作</td></tr>
<%= GetBookMarkList() %>
</table>
</body>
</html>
