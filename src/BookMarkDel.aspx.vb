''' <summary>
''' Deletes the BookMarks row whose BookMarkID arrives with the request, then redirects to
''' BookMarkList.aspx. There is no postback check, so any request carrying an ID performs the
''' delete.
''' </summary>
Public Class BookMarkDel
    Inherits System.Web.UI.Page
    '此变量中为数据库管理类
    Public DBAobj As iDBManage2000
#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '可以通过调用 InitializeComponent 初始化比较送组件
        InitializeComponent()
    End Sub
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '将数据库中的配置信息读取
        DBAobj = Session("DBDemo")

        Dim bookmarktmp As Object
        '获取删除项的ID
        bookmarktmp = Request("BookMarkID").ToString()
        '进行删除操作
        Dim sqlStr As Object
        Dim sqlQuery As System.Data.SqlClient.SqlCommand
        sqlStr = "Delete from BookMarks where BookMarkID = @BookMarkID"
        sqlQuery = New System.Data.SqlClient.SqlCommand(sqlStr, DBAobj.Connection)
        ' The ID string is bound as an Int parameter, so a non-numeric value fails when the
        ' command executes. An ID that matches no row deletes nothing and still redirects.
        sqlQuery.Parameters.Add("@BookMarkID", SqlDbType.Int).Value = bookmarktmp
        sqlQuery.ExecuteNonQuery()
        Response.Redirect("BookMarkList.aspx")
    End Sub

End Class
