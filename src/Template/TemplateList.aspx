<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.TemplateList" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>模版列表</title>
<script type="text/javascript">
function ConfirmDel(url) { if (confirm("确定要删除吗？")) location.href = url; }
</script>
</head>
<body>
<table border="1">
<tr><td>编号</td><td>文件名称</td><td>文件类型</td><td>模版说明</td><td>操作</td></tr>
<%= GetTemplateList() %>
</table>
</body>
</html>
