Option Explicit On
Imports System.Data.SqlClient
Public Class TemplateSave
    Inherits System.Web.UI.Page
    Public mRecordID = ""
    Public mFileName = ""
    Public mDescript = ""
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

	''' <summary>
	''' Updates FileName and Descript of the row with the posted RecordID. The redirect happens only
	''' when no SqlException occurs; on one, the exception text is written to the page instead. An
	''' update that matches no row still counts as success, since the affected row count is not
	''' checked.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		Dim mTag = False

		DBAobj = Session("DBDemo")
		mRecordID = Request.Form("RecordID")
		mFileName = Request.Form("FileName")
		mDescript = Request.Form("Descript")

		Dim mCmd As SqlCommand
		Dim mSQL = "Update Template Set " & "FileName = @FileName,Descript = @Descript Where RecordID=@RecordID"
		mCmd = New SqlCommand(mSQL, DBAobj.Connection)
		mCmd.Parameters.AddWithValue("@FileName", mFileName & "")
		mCmd.Parameters.AddWithValue("@Descript", mDescript & "")
		mCmd.Parameters.AddWithValue("@RecordID", mRecordID & "")
		Try
			mCmd.ExecuteNonQuery()
			mTag = True
		Catch err As SqlException
			Response.Write(err.ToString())
			mTag = False
		End Try
		If mTag Then Response.Redirect("TemplateList.aspx")
	End Sub
End Class
