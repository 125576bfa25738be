Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
''' <summary>
''' Renders the BookMarks table as HTML table rows. Page_Load must run before GetBookMarkList,
''' because GetBookMarkList uses the connection that Page_Load takes from session.
''' </summary>
Public Class BookMarkList : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Taken from the session key "DBDemo" on every load. Only its Connection is used, and nothing
    ''' here opens it, so it must already be open when ExecuteReader runs. If the session entry is
    ''' missing, this stays Nothing and GetBookMarkList throws on DBAobj.Connection.
    ''' </summary>
    Public DBAobj As iDBManage2000

#Region " Web 窗体设计器生成的代码 "

    'ÐèÒªÕâ¸ö¶¨Òå
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '¸Ã¿Ø¼þ¿½±´Ò³ÃæÉÏÖ®¼ÇÒ³µÄÉãÓ°£¬±ä»»ÎªÌá½»Ó¦ÓÃÓÚÐéÄâÊÂ¼þ¼Ç¼µÄÉãÓ°
        ' CODEGEN: ±àÒëÆ÷00:Web ´°ÏÝÉè¼ÆÆ÷ÒªÇó´Ë·½·¨
        InitializeComponent()
    End Sub
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码
        DBAobj = Session("DBDemo")
    End Sub

    ''' <summary>
    ''' Returns one &lt;tr&gt; per bookmark, newest first because of the descending BookMarkID
    ''' order, or an empty string when the table has no rows. The result is untyped, so callers get
    ''' an Object holding a String.
    ''' </summary>
    Function GetBookMarkList()
        Dim StrHTML
        Dim SqlCmd As SqlCommand
        Dim SqlCmdRead As SqlDataReader
        Dim StrSql As String
        StrHTML = ""

        StrSql = "select * from BookMarks order by BookMarkID desc"
        SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)
        SqlCmdRead = SqlCmd.ExecuteReader
        Do While SqlCmdRead.Read()
            ' ÏÔÊ¾Óúƒß¼Ç¼¼¯ºÏ
            StrHTML = StrHTML + "<tr>"
            ' Only the ID goes out unencoded; name, description and text are HTML-encoded. The
            ' trailing &nbsp keeps a cell visible when its value is empty.
            StrHTML = StrHTML + "<td class=TDStyle>" + SqlCmdRead("BookMarkID").ToString() + "&nbsp</td>"
            StrHTML = StrHTML + "<td class=TDStyle>" + HttpUtility.HtmlEncode(SqlCmdRead("BookMarkName").ToString()) + "&nbsp</td>"
            StrHTML = StrHTML + "<td class=TDStyle>" + HttpUtility.HtmlEncode(SqlCmdRead("BookMarkDesc").ToString()) + "&nbsp</td>"
            StrHTML = StrHTML + "<td class=TDStyle>" + HttpUtility.HtmlEncode(SqlCmdRead("BookMarkText").ToString()) + "&nbsp</td>"
            StrHTML = StrHTML + "<td class=TDStyle width=148 nowrap>"
            ' For BookMarkID 7 the Edit button goes to BookMarkEdit.aspx?BookMarkID=7, and Delete
            ' passes BookMarkDel.aspx?BookMarkID=7 to the page's ConfirmDel script.
            StrHTML = StrHTML + "<input type=button onclick=javascript:location.href='BookMarkEdit.aspx?BookMarkID=" + SqlCmdRead("BookMarkID").ToString() + "' name='Edit' value=' 修 改 '>"
            StrHTML = StrHTML + "<input type=button onclick=javascript:ConfirmDel('BookMarkDel.aspx?BookMarkID=" + SqlCmdRead("BookMarkID").ToString() + "') name='Del' value=' 删 除 '>"
            StrHTML = StrHTML + "</td>"
            StrHTML = StrHTML + "</tr>"

        Loop
        ' The reader must be closed before any other command runs on the same shared connection.
        SqlCmdRead.Close()

        Return StrHTML
    End Function

End Class
