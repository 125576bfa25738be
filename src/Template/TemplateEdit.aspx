<%@ Page Language="vb" AutoEventWireup="false" Inherits="iWebOffice.ocx.vb.net.TemplateEdit" %>
<html>
<head>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<title>模版编辑</title>
</head>
<body>
<form method="post" action="TemplateSave.aspx">
编号：<input type="text" name="RecordID" value="<%= Server.HtmlEncode(mRecordID) %>" readonly><br>
文件名称：<input type="text" name="FileName" value="<%= Server.HtmlEncode(mFileName) %>" <%= mDisabled %>><br>
文件类型：<%= Server.HtmlEncode(mFileType) %><br>
模版说明：<input type="text" name="Descript" value="<%= Server.HtmlEncode(mDescript) %>" <%= mDisabled %>><br>
<input type="submit" value="保存" <%= mDisabled %>>
</form>
<object id="WebOffice" width="100%" height="500" codebase="<%= mClientUrl %>">
<param name="ServerUrl" value="<%= mServerUrl %>">
<param name="RecordID" value="<%= Server.HtmlEncode(mRecordID) %>">
<param name="Template" value="<%= Server.HtmlEncode(mTemplate) %>">
<param name="FileName" value="<%= Server.HtmlEncode(mFileName) %>">
<param name="FileType" value="<%= Server.HtmlEncode(mFileType) %>">
<param name="EditType" value="<%= Server.HtmlEncode(mEditType) %>">
<param name="UserName" value="<%= Server.HtmlEncode(mUserName) %>">
</object>
</body>
</html>
