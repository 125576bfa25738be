Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
''' <summary>
''' Lists every signature as HTML rows, each with an Edit button. GetSignatureList uses the
''' connection that Page_Load takes from session.
''' </summary>
Public Class SignatureList : Inherits System.Web.UI.Page

	''' <summary>
	''' Filled from the session key "DBDemo" in Page_Load. GetSignatureList must be called after
	''' Page_Load, or it dereferences Nothing.
	''' </summary>
	Private DBAobj As iDBManage2000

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
		'在此处放置初始化页的用户代码
		DBAobj = Session("DBDemo")
	End Sub
	''' <summary>
	''' Builds rows newest first by descending SignatureID; it returns "" for an empty table. Each
	''' row ends with vbCrLf. MarkBody is read by select * but never shown.
	''' </summary>
	Function GetSignatureList()
		Dim StrHTML
		StrHTML = ""
		Dim SqlCmd As SqlCommand
		Dim SqlCmdRead As SqlDataReader
		Dim StrSql As String
		StrSql = "select * from Signature order by SignatureID desc"
        SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)
		SqlCmdRead = SqlCmd.ExecuteReader
		Do While SqlCmdRead.Read()
			' 显示用户记录集合
			StrHTML = StrHTML + "<tr>"
			' The ID is written raw; the user, name and type cells are HTML-encoded.
			StrHTML = StrHTML + "<td class=TDStyle>" + SqlCmdRead("SignatureID").ToString() + "&nbsp</td>"
			StrHTML = StrHTML + "<td class=TDStyle>" + HttpUtility.HtmlEncode(SqlCmdRead("UserName").ToString()) + "&nbsp</td>"
			StrHTML = StrHTML + "<td class=TDStyle>" + HttpUtility.HtmlEncode(SqlCmdRead("MarkName").ToString()) + "&nbsp</td>"
			StrHTML = StrHTML + "<td class=TDStyle>" + HttpUtility.HtmlEncode(SqlCmdRead("MarkType").ToString()) + "&nbsp</td>"
			StrHTML = StrHTML + "<td class=TDStyle width=148 nowrap>"
			' For SignatureID 12 the button goes to SignatureEditFrm.aspx?SignatureID=12, which
			' that page reads on its first load.
			StrHTML = StrHTML + "<input type=button onclick=javascript:location.href='SignatureEditFrm.aspx?SignatureID=" + SqlCmdRead("SignatureID").ToString() + "' name='Edit' value=' 修 改 '>"
			StrHTML = StrHTML + "</td>"
			StrHTML = StrHTML + "</tr>" + vbCrLf
		Loop
		' Closed so the shared connection is free for the next command.
		SqlCmdRead.Close()
		Return StrHTML
	End Function
End Class
