Option Explicit On
Imports System.Data.SqlClient
Public Class TemplateList
	Inherits System.Web.UI.Page
	Public DBAobj As iDBManage2000

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: Web 窗体设计器要求该方法调用
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'在此处放置用户代码以初始化页面
		DBAobj = Session("DBDemo")

	End Sub

	''' <summary>
	''' Returns one table row per template, newest TemplateID first, each ending in CRLF. mStr
	''' starts as Nothing, so an empty table returns Nothing rather than "".
	''' </summary>
	Function GetTemplateList()
		Dim mStr As String
		Dim mSql As String = "Select RecordID,FileType,FileName,Descript From Template order by TemplateID desc"
		Dim mCmd As New SqlCommand(mSql, DBAobj.Connection)
		Dim mRd As SqlDataReader = mCmd.ExecuteReader()
		Do While mRd.Read
			mStr = mStr & "<tr>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("RecordID").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("FileName").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("FileType").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("Descript").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle width=148 nowrap>"
			' The edit button sends URL-encoded RecordID and FileType, which TemplateEdit reads
			' from the query string. The existing row then overrides FileType there.
			mStr = mStr & "<input type=button onclick=javascript:location.href=" & "'TemplateEdit.aspx?RecordID=" & Server.UrlEncode(mRd("RecordID").ToString) & "&FileType=" & Server.UrlEncode(mRd("FileType").ToString) & "' name='Edit' value=' 修 改 '>"
			' Deletion goes through the client-side ConfirmDel with the TemplateDel URL, because
			' TemplateDel deletes as soon as it is requested.
			mStr = mStr & "<input type=button onclick=javascript:ConfirmDel('TemplateDel.aspx?" & "RecordID=" & Server.UrlEncode(mRd("RecordID").ToString) & "') name='Del' value=' 删 除 '>"
			mStr = mStr & "</td>"
			mStr = mStr & "</tr>" & vbCrLf
		Loop
		mRd.Close()
		Return mStr
	End Function

End Class
