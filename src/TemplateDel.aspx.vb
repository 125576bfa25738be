Option Explicit On
Imports System.Data.SqlClient
Public Class TemplateDel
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

	''' <summary>
	''' Deletes the Template row whose RecordID matches the request, then sends the browser back to
	''' the list. Confirmation happens only client-side in the list page's ConfirmDel call.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'在此处放置用户代码以初始化页面
		DBAobj = Session("DBDemo")

		Dim mID, mSQL
		' Request(...) searches the query string, then form, cookies and server variables, so the
		' id works from either a link or a post.
		mID = Request("RecordID").ToString
		Dim mCmd As SqlCommand
		mSQL = "Delete from Template where RecordID = @RecordID"
		mCmd = New SqlCommand(mSQL, DBAobj.Connection)
		mCmd.Parameters.AddWithValue("@RecordID", mID)
		mCmd.ExecuteNonQuery()

		Response.Redirect("TemplateList.aspx")

	End Sub

End Class
