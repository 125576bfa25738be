<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.SignatureEditFrm" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>修改签章</title>
</head>
<body>
<form method="post" enctype="multipart/form-data" runat="server">
<input type="hidden" id="SignatureID" runat="server">
用户名：<input type="text" id="UserName" runat="server"><br>
密码：<input type="password" id="PassWord" runat="server"><br>
签章名称：<input type="text" id="MarkName" runat="server"><br>
签章文件：<input type="file" id="MarkFile" runat="server"><br>
<input type="submit" id="Submit1" value="保存" runat="server">
<input type="submit" id="Button1" value="删除" runat="server">
<asp:Label id="Status" runat="server" />
</form>
</body>
</html>
