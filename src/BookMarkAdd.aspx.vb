''' <summary>
''' Shows a form for a new bookmark and handles its submission. A first request only loads the
''' database manager from session. A postback reads the name, description and text fields and looks
''' for a row in BookMarks with the same name. If one exists, a failure message is shown in Label1.
''' Otherwise the three values are inserted and the browser is redirected to BookMarkList.aspx.
''' </summary>
Public Class BookMarkAdd
    Inherits System.Web.UI.Page
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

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
        Dim sqlQuery As System.Data.SqlClient.SqlCommand
        Dim rs0 As System.Data.SqlClient.SqlDataReader
        Dim action As Object
        action = False
        ' Read again on every request; both commands below use its Connection, so the session must
        ' hold this object before the form is posted.
        DBAobj = Session("DBDemo")
        '从数据库中读取字段信息

        If IsPostBack Then
            Dim BookMarkNametmp As Object
            Dim BookMarkDesctmp As Object
            Dim BookMarkTexttmp As Object

            ' Request.Form gives Nothing for a field that was not posted, so ToString throws if
            ' any of the three inputs is missing from the form.
            BookMarkNametmp = Request.Form("BookMarkName").ToString()
            BookMarkDesctmp = Request.Form("BookMarkDesc").ToString
            BookMarkTexttmp = Request.Form("BookMarkText").ToString
            '存到数据库中
            Dim sqlStr As Object
            sqlStr = "select BookMarkName from BookMarks where BookMarkName=@BookMarkName"
            sqlQuery = New System.Data.SqlClient.SqlCommand(sqlStr, DBAobj.Connection)
            sqlQuery.Parameters.Add("@BookMarkName", SqlDbType.NVarChar).Value = BookMarkNametmp
            ' The reader is closed in both branches before anything else runs on the same
            ' connection, because SqlClient allows only one open reader per connection unless
            ' multiple active result sets are enabled.
            rs0 = sqlQuery.ExecuteReader()
            ' Any returned row means the name is taken; posting "Home" while "Home" is stored
            ' shows the message and re-renders the form with no insert.
            If rs0.Read() Then '数据库中存在
                rs0.Close()
                Label1.Text = "保存失败，数据库中已存在相同的标签"
                action = False
            Else '不存在则添加
                rs0.Close()
                sqlStr = "Insert Into BookMarks (BookMarkName,BookMarkDesc,BookMarkText) values (@BookMarkName,@BookMarkDesc,@BookMarkText)"
                Dim cmd As New System.Data.SqlClient.SqlCommand(sqlStr, DBAobj.Connection)
                cmd.Parameters.Add("@BookMarkName", SqlDbType.NVarChar).Value = BookMarkNametmp
                cmd.Parameters.Add("@BookMarkDesc", SqlDbType.NVarChar).Value = BookMarkDesctmp
                cmd.Parameters.Add("@BookMarkText", SqlDbType.NVarChar).Value = BookMarkTexttmp
                cmd.ExecuteNonQuery()
                action = True
            End If
            ' The redirect happens only after a successful insert, so a duplicate name keeps the
            ' user on this page with Label1 set.
            If action Then '添加成功则跳转到列表
                Response.Redirect("BookMarkList.aspx")
            End If
        End If
    End Sub

End Class
