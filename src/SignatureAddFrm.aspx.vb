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
''' Saves an uploaded signature file and its owner details into the Signature table on postback,
''' then redirects to SignatureList.aspx. It only inserts when no row already has the same MarkName.
''' </summary>
Public Class SignatureAddFrm : Inherits System.Web.UI.Page

    ''' <summary>
    ''' The untyped fields hold Object values copied from the posted form. Every field is filled
    ''' only inside the postback branch of Page_Load.
    ''' </summary>
    Public mUserName
    Public mPassWord
    Public mMarkName
    Public mMarkBody() As Byte
    Public mMarkSize
    Public mMarkType
    Public mMarkDate As System.DateTime
    Private DBAobj As iDBManage2000
    Protected WithEvents PassWord As HTMLControls.HtmlInputText
    Protected WithEvents MarkFile As HTMLControls.HtmlInputFile
    Protected WithEvents UserName As HTMLControls.HtmlInputText
    Protected WithEvents MarkName As HTMLControls.HtmlInputText

#Region " Web 窗体设计器生成的代码 "

    'ÐèÒªÕâ¸ö¶¨Òå
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: ø±æ‰≈‰î”˜ª™êÅÕ¯“≥µƒ…„”∞£¨±‰ªª”¶”√”⁄Ãÿ∂®Õ¯“≥–Èƒ‚ µ¿˝ºÏ—È∑Ω∑®
        InitializeComponent()
    End Sub
#End Region

    ''' <summary>
    ''' Returns the text from the last dot to the end, dot included, or "" when the name is empty or
    ''' has no dot. For "sign.v1.gif", LastIndexOf gives 7, length 11 gives intLen 4, so the result
    ''' is ".gif".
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
    ''' <summary>
    ''' A first GET does nothing here; all reading, checking and inserting happens on postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '在此处放置初始化页的用户代码
        Dim SqlCmd As SqlCommand
        Dim SqlCmdRead As SqlDataReader
        Dim StrSql As String
        Dim mReturn = False
        DBAobj = Session("DBDemo")
        If Page.IsPostBack Then
            mUserName = UserName.Value
            mPassWord = PassWord.Value

            mMarkName = MarkName.Value
            ' ReDim to ContentLength-1 makes an array of exactly ContentLength bytes. A
            ' zero-length upload gives ReDim(-1), which is an empty array.
            ReDim mMarkBody(MarkFile.PostedFile.ContentLength - 1)
            MarkFile.PostedFile.InputStream.Read(mMarkBody, 0, MarkFile.PostedFile.ContentLength)

            mMarkSize = MarkFile.PostedFile.ContentLength
            ' The type is the extension taken from the client's file name. The insert sends it as
            ' VarChar(8).
            mMarkType = ExtName(MarkFile.PostedFile.FileName)
            mMarkDate = System.DateTime.Now

            ' Duplicate check: mReturn becomes True only when no existing row has this MarkName.
            StrSql = "select MarkName from Signature where MarkName=@MarkName"
            SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)
            SqlCmd.Parameters.AddWithValue("@MarkName", mMarkName)
            SqlCmdRead = SqlCmd.ExecuteReader
            If SqlCmdRead.Read Then
                mReturn = False
            Else
                mReturn = True
            End If
            ' Closed before the insert, since the second command uses the same connection.
            SqlCmdRead.Close()

            ' When the name is taken, nothing is written and the page simply renders again; no
            ' message is set here.
            If mReturn Then
                StrSql = "insert into Signature " _
                        + "(UserName,PassWord,MarkName,MarkType,MarkBody,MarkSize,MarkDate) " _
                        + "values " _
                        + "(@UserName,@PassWord,@MarkName,@MarkType,@MarkBody,@MarkSize,@MarkDate)"


                SqlCmd = New SqlCommand(StrSql, DBAobj.Connection)

                ' The declared VarChar sizes (16, 32, 64, 8) bound what is sent for each text
                ' value. MarkBody goes as Image, so the whole byte array is sent.
                SqlCmd.Parameters.Add(New SqlParameter("@UserName", SqlDbType.VarChar, 16))
                SqlCmd.Parameters("@UserName").Value = mUserName
                SqlCmd.Parameters.Add(New SqlParameter("@PassWord", SqlDbType.VarChar, 32))
                SqlCmd.Parameters("@PassWord").Value = mPassWord
                SqlCmd.Parameters.Add(New SqlParameter("@MarkName", SqlDbType.VarChar, 64))
                SqlCmd.Parameters("@MarkName").Value = mMarkName
                SqlCmd.Parameters.Add(New SqlParameter("@MarkBody", SqlDbType.Image))
                SqlCmd.Parameters("@MarkBody").Value = mMarkBody
                SqlCmd.Parameters.Add(New SqlParameter("@MarkSize", SqlDbType.Int))
                SqlCmd.Parameters("@MarkSize").Value = mMarkSize
                SqlCmd.Parameters.Add(New SqlParameter("@MarkType", SqlDbType.VarChar, 8))
                SqlCmd.Parameters("@MarkType").Value = mMarkType
                SqlCmd.Parameters.Add(New SqlParameter("@MarkDate", SqlDbType.DateTime))
                SqlCmd.Parameters("@MarkDate").Value = mMarkDate

                SqlCmd.ExecuteNonQuery()
                ' Redirect ends the response, so a successful insert never renders this page
                ' again.
                Response.Redirect("SignatureList.aspx")
            End If
        End If
    End Sub

End Class
