Option Explicit On

Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " 组件设计器生成的代码 "

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	'注意: 以下过程是 Web 组件设计器所必需的
	'可以使用 Web 组件设计器修改它。
	'不要使用代码编辑器修改它。
	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
	End Sub

#End Region

	Public Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
		' 在应用程序启动时引发
	End Sub

	''' <summary>
	''' Each new session gets its own iDBManage2000 with an already opened connection, stored under
	''' "DBDemo" where every page's Page_Load looks for it.
	''' </summary>
	Public Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
		' 在会话开始时引发
		Dim DBAobj As New iDBManage2000
		DBAobj.Open()
		Session("DBDemo") = DBAobj

	End Sub

	Public Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
		' 在每个请求开始时引发
	End Sub

	Public Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
		' 试图使用时发生的安全性相关的 Application 事件
	End Sub

	Public Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
		' 在出现错误时引发
	End Sub

	''' <summary>
	''' Closes the connection that Session_Start opened for this session. ASP.NET raises Session_End
	''' only for in-process session state, so other modes leave it to the connection's own cleanup.
	''' </summary>
	Public Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
		' 在会话结束时引发
		Dim DBAobj As iDBManage2000
		DBAobj = Session("DBDemo")
		DBAobj.Close()
	End Sub

	Public Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
		' 在应用程序结束时引发
	End Sub
End Class
