Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
''' <summary>
''' Edits or deletes one Signature row. Its SignatureID travels from the query string into a hidden
''' field, and comes back from that field on every postback.
''' </summary>
Public Class SignatureEditFrm : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set by Page_Load on every request. Page_Load runs before the ServerClick handlers, so both
    ''' Submit1 and Button1 can rely on it.
    ''' </summary>
    Public mSignatureID As String

    Public DBAobj As iDBManage2000
    Protected WithEvents UserName As HTMLControls.HtmlInputText
    Protected WithEvents Status As Label
    Protected WithEvents PassWord As HTMLControls.HtmlInputText
    Protected WithEvents SignatureID As HTMLControls.HtmlInputHidden
#Region " Web 窗体设计器生成的代码 "

    'ÐèÒªÕâ¸ö¶¨Òå
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Submit1 As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents MarkName As HTMLControls.HtmlInputText
    Protected WithEvents Button1 As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents MarkFile As HTMLControls.HtmlInputFile
#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '¸Ã¿Ø¼þ¿½±´Ò³ÃæÉÏÖ®¼ÇÒ³µÄÉãÓ°£¬±ä»»ÎªÌá½»Ó¦ÓÃÓÚÐéÄâÊÂ¼þ¼Ç¼µÄÉãÓ°
        ' CODEGEN: ±àÒëÆ÷00:Web ´°ÏÝÉè¼ÆÆ÷ÒªÇó´Ë·½·¨
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Same extension rule as the add page: from the last dot to the end, or "" when there is no
    ''' dot.
    ''' </summary>
    Function ExtName(ByVal FileName)
        Dim strExtRet As String
        Dim strTmp As String
        Dim intLoc, intLen As Integer

        strExtRet = ""

        strTmp = FileName

        If strTmp <> "" Then
            intLoc = strTmp.LastIndexOf(".")
            If intLoc >= 0 Then
                intLen = strTmp.Length - intLoc
                strExtRet = strTmp.Substring(intLoc, intLen)
            End If
        End If

        Return (strExtRet)
    End Function
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码
        Dim SqlCmd As SqlCommand
        Dim SqlCmdRead As SqlDataReader
        Dim StrSql As String

        DBAobj = Session("DBDemo")

        ' 如果第一次显示窗体，显示修示的数据
        If IsPostBack Then
            ' On postback the ID comes from the hidden field. On first load it comes from the
            ' request, and if SignatureID is absent, Request returns Nothing and ToString throws.
            mSignatureID = SignatureID.Value
        Else
            mSignatureID = Request("SignatureID").ToString()
            StrSql = "select SignatureID,UserName,PassWord,MarkName from Signature where SignatureID = @SignatureID"
            SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)
            SqlCmd.Parameters.AddWithValue("@SignatureID", mSignatureID)
            SqlCmdRead = SqlCmd.ExecuteReader
            ' If no row matches, every field, the hidden ID included, stays empty, so later
            ' postbacks work with an empty ID.
            If SqlCmdRead.Read Then
                SignatureID.Value = SqlCmdRead("SignatureID").ToString()
                UserName.Value = SqlCmdRead("UserName").ToString()
                ' The stored password is written back into the text input, so an unchanged submit
                ' resends it.
                PassWord.Value = SqlCmdRead("PassWord").ToString()
                MarkName.Value = SqlCmdRead("MarkName").ToString()
            End If
            SqlCmdRead.Close()
        End If
    End Sub

    Private Sub Submit1_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Submit1.ServerClick
        Dim UserNameV
        Dim PassWordV
        Dim MarkNameV
        Dim MarkSizeV
        Dim MarkTypeV
        Dim MarkDateV As System.DateTime
        Dim MarkBodyV() As Byte

        Dim SqlCmd As SqlCommand
        Dim SqlCmdRead As SqlDataReader
        Dim StrSql As String
        Dim mReturn = False

        UserNameV = UserName.Value
        PassWordV = PassWord.Value
        MarkNameV = MarkName.Value
        ' When no file is chosen, ContentLength is 0, the buffer is empty and MarkSizeV is 0. This
        ' is what makes the update keep the stored file.
        ReDim MarkBodyV(MarkFile.PostedFile.ContentLength - 1)
        MarkFile.PostedFile.InputStream.Read(MarkBodyV, 0, MarkFile.PostedFile.ContentLength)

        MarkSizeV = MarkFile.PostedFile.ContentLength
        MarkTypeV = ExtName(MarkFile.PostedFile.FileName)
        MarkDateV = System.DateTime.Now

        ' Excludes this row, so saving with its own unchanged name is not counted as a duplicate.
        StrSql = "select MarkName from Signature where SignatureID<>@SignatureID and MarkName=@MarkName"
        SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)
        SqlCmd.Parameters.AddWithValue("@SignatureID", mSignatureID)
        SqlCmd.Parameters.AddWithValue("@MarkName", MarkNameV)
        SqlCmdRead = SqlCmd.ExecuteReader

        If SqlCmdRead.Read Then
            mReturn = False
        Else
            mReturn = True
        End If
        SqlCmdRead.Close()

        If mReturn Then
            ' Columns are added only when they have new data: the password only when the box is
            ' non-empty, and type, body and size only when a file was uploaded. MarkDate is always
            ' set. With an empty password and no file, the text becomes "update Signature set
            ' UserName=@UserName,MarkName=@MarkName,MarkDate=@MarkDate  WHERE
            ' SignatureID=@SignatureID".
            StrSql = "update Signature " _
                    + "set UserName=@UserName," _
                    + IIf(PassWordV = "", "", "PassWord=@PassWord,") _
                    + "MarkName=@MarkName," _
                    + IIf(MarkSizeV > 0, "MarkType=@MarkType," _
                    + "MarkBody=@MarkBody," _
                    + "MarkSize=@MarkSize,", "") _
                    + "MarkDate=@MarkDate " _
                    + " WHERE SignatureID=@SignatureID"

            SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)

            ' All parameters are added whatever clauses were built, so the parameter list does not
            ' depend on the IIf choices above.
            SqlCmd.Parameters.Add(New SqlParameter("@UserName", SqlDbType.VarChar, 16))
            SqlCmd.Parameters("@UserName").Value = UserNameV
            SqlCmd.Parameters.Add(New SqlParameter("@PassWord", SqlDbType.VarChar, 32))
            SqlCmd.Parameters("@PassWord").Value = PassWordV
            SqlCmd.Parameters.Add(New SqlParameter("@MarkName", SqlDbType.VarChar, 64))
            SqlCmd.Parameters("@MarkName").Value = MarkNameV
            SqlCmd.Parameters.Add(New SqlParameter("@MarkBody", SqlDbType.Image))
            SqlCmd.Parameters("@MarkBody").Value = MarkBodyV
            SqlCmd.Parameters.Add(New SqlParameter("@MarkSize", SqlDbType.Int))
            SqlCmd.Parameters("@MarkSize").Value = MarkSizeV
            SqlCmd.Parameters.Add(New SqlParameter("@MarkType", SqlDbType.VarChar, 8))
            SqlCmd.Parameters("@MarkType").Value = MarkTypeV
            SqlCmd.Parameters.Add(New SqlParameter("@MarkDate", SqlDbType.DateTime))
            SqlCmd.Parameters("@MarkDate").Value = MarkDateV
            SqlCmd.Parameters.AddWithValue("@SignatureID", mSignatureID)

            SqlCmd.ExecuteNonQuery()
            Response.Redirect("SignatureList.aspx")
        Else
            ' Shown when another row already uses the name ("tag name duplicate"); nothing is
            ' updated and the form renders again with the posted values.
            Status.Text = "标签名称重复！"
        End If

    End Sub

    ''' <summary>
    ''' Deletes the row whose ID Page_Load read from the hidden field, with no confirmation step
    ''' here, then returns to the list.
    ''' </summary>
    Private Sub Button1_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.ServerClick
        Dim SqlCmd As SqlCommand
        Dim StrSql As String

        StrSql = "Delete  from Signature where SignatureID=@SignatureID"

        SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)
        SqlCmd.Parameters.AddWithValue("@SignatureID", mSignatureID)
        SqlCmd.ExecuteNonQuery()
        Response.Redirect("SignatureList.aspx")
    End Sub

End Class
