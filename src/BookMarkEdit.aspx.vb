''' <summary>
''' Edits one bookmark in two phases that share the ID through the hidden BookMarkID field. On the
''' first request, the ID from the query or form is stored in that field and the row is loaded into
''' the three inputs, or a not-found message is shown. On postback, the hidden ID and the edited
''' inputs are read and checked for a name clash with other rows. Then the row is updated and the
''' browser goes to BookMarkList.aspx, or Label1 shows the failure. The database manager must
''' already be in session under "DBDemo" for either phase.
''' </summary>
Public Class BookMarkEdit
    Inherits System.Web.UI.Page
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents BookMarkID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents BookMarkName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents BookMarkDesc As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents BookMarkText As System.Web.UI.HtmlControls.HtmlInputText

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

    '获取该类的参数
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '将数据库中的配置信息读取
        DBAobj = Session("DBDemo")
        Dim sqlQuery As System.Data.SqlClient.SqlCommand
        Dim rs0 As System.Data.SqlClient.SqlDataReader
        Dim action As Object
        action = False

        '从数据库中读取字段信息
        Dim sqlStr As Object
        If IsPostBack Then '进行保存操作
            Dim BookMarkIDtmp As Object
            Dim BookMarkNametmp As Object
            Dim BookMarkDesctmp As Object
            Dim BookMarkTexttmp As Object
            ' On postback the values come from the server controls, and the hidden field returns
            ' the ID that was written into it on the first load.
            BookMarkIDtmp = Me.BookMarkID.Value.ToString()
            BookMarkNametmp = Me.BookMarkName.Value.ToString
            BookMarkDesctmp = Me.BookMarkDesc.Value.ToString
            BookMarkTexttmp = Me.BookMarkText.Value.ToString
            '存到数据库中
            sqlStr = "select BookMarkName from BookMarks where BookMarkID <> @BookMarkID and BookMarkName=@BookMarkName"
            ' The BookMarkID <> test excludes the row being edited, so saving it under its
            ' unchanged name is not a clash. For example, editing ID 5 named "Home" fails only if
            ' some other ID is also named "Home".
            sqlQuery = New System.Data.SqlClient.SqlCommand(sqlStr, DBAobj.Connection)
            sqlQuery.Parameters.Add("@BookMarkID", SqlDbType.Int).Value = BookMarkIDtmp
            sqlQuery.Parameters.Add("@BookMarkName", SqlDbType.NVarChar).Value = BookMarkNametmp
            ' Closed in both branches before the update, since the connection can hold only one
            ' open reader at a time.
            rs0 = sqlQuery.ExecuteReader()
            If rs0.Read() Then '数据库中存在（添加则存在，修改时存在不是ID相同的项为存在）
                rs0.Close()
                Label1.Text = "保存失败，数据库中已存在相同的标签"
                action = False
            Else '添加或修改
                rs0.Close()
                sqlStr = "Update BookMarks Set BookMarkName = @BookMarkName,BookMarkDesc = @BookMarkDesc,BookMarkText=@BookMarkText where BookMarkID=@BookMarkID"
                Dim cmd As New System.Data.SqlClient.SqlCommand(sqlStr, DBAobj.Connection)   '修改时update
                cmd.Parameters.Add("@BookMarkName", SqlDbType.NVarChar).Value = BookMarkNametmp
                cmd.Parameters.Add("@BookMarkDesc", SqlDbType.NVarChar).Value = BookMarkDesctmp
                cmd.Parameters.Add("@BookMarkText", SqlDbType.NVarChar).Value = BookMarkTexttmp
                ' SqlClient binds parameters by name, so adding @BookMarkID last does not matter
                ' for the query text.
                cmd.Parameters.Add("@BookMarkID", SqlDbType.Int).Value = BookMarkIDtmp
                ' An ID matching no row updates nothing, yet action is still set to True and the
                ' redirect follows.
                cmd.ExecuteNonQuery()
                action = True
            End If
            If action Then '添加成功则跳转到列表
                Response.Redirect("BookMarkList.aspx")
            End If
        Else '初始化数据
            ' The request's ID is copied into the hidden field so that the later postback can send
            ' it back; if BookMarkID is absent, ToString throws.
            Me.BookMarkID.Value = Request("BookMarkID").ToString()
            Dim bookmarktmp As Object
            bookmarktmp = Me.BookMarkID.Value.ToString()
            sqlStr = "select * from BookMarks where BookMarkID = @BookMarkID"
            sqlQuery = New System.Data.SqlClient.SqlCommand(sqlStr, DBAobj.Connection)
            sqlQuery.Parameters.Add("@BookMarkID", SqlDbType.Int).Value = bookmarktmp
            rs0 = sqlQuery.ExecuteReader()
            ' Only the first matching row is used. A DBNull column turns into an empty string
            ' through ToString, so an empty description shows as a blank input.
            If rs0.Read() Then
                Me.BookMarkName.Value = rs0("BookMarkName").ToString()
                Me.BookMarkDesc.Value = rs0("BookMarkDesc").ToString()
                Me.BookMarkText.Value = rs0("BookMarkText").ToString()
                rs0.Close()
                action = False '这是保存处理，不是跳转
            Else '数据库中不存在该标签
                ' When no row exists, the inputs stay empty and only Label1 explains why; a save
                ' from this state checks and updates against the same missing ID.
                rs0.Close()
                Label1.Text = "数据库中不存在该标签。"
                action = False
            End If
            If action Then '添加成功则跳转到列表
                Response.Redirect("BookMarkList.aspx")
            End If
        End If
    End Sub

End Class
