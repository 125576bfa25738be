Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.UI

Public Class DocumentList
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the session's database wrapper; Page_Load fills it, and GetTemplateList and
    ''' GetTableContent both run commands on its Connection, so they only work after Page_Load has
    ''' run.
    ''' </summary>
    Dim DBAobj As iDBManage2000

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
	''' The "DBDemo" session entry is created and opened by Global.Session_Start, so each browser
	''' session reuses one open connection across pages.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'在此处放置用户代码以初始化页面
		DBAobj = Session("DBDemo")

	End Sub

	''' <summary>
	''' Builds an HTML select named after ObjType. Its first option has an empty value and means no
	''' template. After it comes one option per Template row whose FileType equals FileType, so
	''' ".doc" lists only .doc templates.
	''' </summary>
	Function GetTemplateList(ByVal ObjType, ByVal FileType)
		Dim mStr As String = "<select name=" & ObjType & ">"
		mStr = mStr & "<option value=''>------不用模版------</option>"
		Dim mSql As String = "select RecordID,Descript from Template where FileType=@FileType"
		Dim mCmd As New SqlCommand(mSql, DBAobj.Connection)
		' Appending "" turns a Nothing argument into an empty string, so the parameter always
		' carries a string.
		mCmd.Parameters.AddWithValue("@FileType", FileType & "")
		' The reader is on the shared session connection, and a SqlConnection allows one open
		' reader at a time by default. The Close below must run before any other command uses that
		' connection.
		Dim mRd As SqlDataReader = mCmd.ExecuteReader()
		Do While mRd.Read
			mStr = mStr & "<option value='" & Server.HtmlEncode(mRd("RecordID").ToString) & "'>" & Server.HtmlEncode(mRd("Descript").ToString) & "</option>"
		Loop
		mRd.Close()
		mStr = mStr & "</select>"
		Return mStr
	End Function

	''' <summary>
	''' Returns only the table rows, newest DocumentID first. Each row holds five HTML-encoded cells
	''' and four action buttons. A table with no documents yields "".
	''' </summary>
	Function GetTableContent()
		Dim mStr = ""
		Dim mSql = "select * from Document order by DocumentID desc"
		Dim mCmd As New SqlCommand(mSql, DBAobj.Connection)
		Dim mRd As SqlDataReader = mCmd.ExecuteReader()
		Do While mRd.Read
			mStr = mStr & "<tr>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("DocumentID").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("Subject").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("Author").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("FileType").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle>" & Server.HtmlEncode(mRd("FileDate").ToString) & "&nbsp</td>"
			mStr = mStr & "<td class=TDStyle nowrap>"
			' The view button passes EditType=0. The UserName is read from the client element
			' named username when the button is clicked, not when the page is built.
			mStr = mStr & "<input type=button onclick=" & ControlChars.Quote & "javascript:location.href='" & "DocumentEdit.aspx?RecordID=" & mRd("RecordID").ToString & "&EditType=0&UserName='+username.value" & ControlChars.Quote & " value=" & ControlChars.Quote & "查看" & ControlChars.Quote & ">"
			mStr = mStr & "<input type=button "
			' Rows whose Status is exactly "EDIT" get the edit and review buttons disabled. The
			' view button stays enabled for every row.
			If mRd("Status").ToString.Equals("EDIT") Then mStr = mStr & " disabled "
			mStr = mStr & "onclick=" & ControlChars.Quote & "javascript:location.href='" & "DocumentEdit.aspx?RecordID=" & mRd("RecordID").ToString & "&EditType=2&UserName='+username.value" & ControlChars.Quote & " value=" & ControlChars.Quote & "批改" & ControlChars.Quote & ">"
			mStr = mStr & "<input type=button "
			If mRd("Status").ToString.Equals("EDIT") Then mStr = mStr & " disabled "
			mStr = mStr & "onclick=" & ControlChars.Quote & "javascript:location.href='" & "DocumentEdit.aspx?RecordID=" & mRd("RecordID").ToString & "&EditType=3&UserName='+username.value" & ControlChars.Quote & " value=" & ControlChars.Quote & "审核" & ControlChars.Quote & ">"
			mStr = mStr & "<input type=button "
			' The HTML button is disabled when HTMLPath is empty. Otherwise it opens that path in
			' a new window.
			If mRd("HTMLPath").ToString.Equals("") Then mStr = mStr & " disabled "
			mStr = mStr & "onclick=" & ControlChars.Quote & "javascript:window.open('" & mRd("HTMLPath").ToString & "')" & ControlChars.Quote & " value=" & ControlChars.Quote & "HTML" & ControlChars.Quote & ">"
			mStr = mStr & "</td>"
			mStr = mStr & "</tr>"
		Loop
		mRd.Close()
		Return mStr
	End Function

End Class
