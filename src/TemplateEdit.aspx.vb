Option Explicit On
Imports System.Data.SqlClient
Public Class TemplateEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Public page fields that Page_Load fills from the request and the matching Template row.
    ''' </summary>
    Public mFileName
    Public mFileDate
    Public mDescript
    Public mDisabled
    Public mHttpUrl
    Public mScriptName
    Public mServerName
    Public mClientName
    Public mServerUrl
    Public mClientUrl
    Public mRecordID
    Public mTemplate
    Public mFileType
    Public mEditType
    Public mUserName

    Public DBAobj As iDBManage2000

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

        DBAobj = Session("DBDemo")
        '-----------------------------------------------------------------------
        mDisabled = ""
        '-----------------------------------------------------------------------
        '得到URL路径
        mScriptName = "Template/TemplateEdit.aspx"
        mServerName = "OfficeServer.aspx"
        mClientName = "iWebOffice2003.ocx#version=1,0,0,0"
        mHttpUrl = "http://" & Request.ServerVariables("HTTP_HOST") & Request.ServerVariables("SCRIPT_NAME")
        mHttpUrl = mHttpUrl.Substring(0, mHttpUrl.Length - mScriptName.Length)
        mServerUrl = mHttpUrl & mServerName
        mClientUrl = mHttpUrl & mClientName
        '-----------------------------------------------------------------------
        '接参数
        mRecordID = Request.QueryString("RecordID")
        mTemplate = Request.QueryString("Template")
        mFileType = Request.QueryString("FileType")
        mEditType = Request.QueryString("EditType")
        mUserName = Request.QueryString("UserName")
        '-----------------------------------------------------------------------
        '如果参数为空
        If mRecordID = "" Then mRecordID = ""
        ' Missing parameters fall back to EditType "1", FileType ".doc" and a demo user name.
        If mEditType = "" Then mEditType = "1"
        If mFileType = "" Then mFileType = ".doc"
        If mUserName = "" Then mUserName = "演示用户"
        ' The user name is kept in session so later requests in the same session can read it.
        Session("UserName") = mUserName
        If mTemplate = "" Then mTemplate = ""
        '-----------------------------------------------------------------------
        Dim mCmd As SqlCommand
        Dim mSQL As String = "Select * From Template Where RecordID=@RecordID"
        mCmd = New SqlCommand(mSQL, DBAobj.Connection)
        mCmd.Parameters.AddWithValue("@RecordID", mRecordID & "")
        Dim mRd As SqlDataReader = mCmd.ExecuteReader()
        ' An existing row supplies RecordID, FileName, FileType and Descript. Otherwise a new id
        ' is made from the current local time as 14 digits (yyyyMMddHHmmss), and the requested or
        ' default FileType is kept.
        If mRd.Read Then
            mRecordID = mRd("RecordID").ToString
            mFileName = mRd("FileName").ToString
            mFileType = mRd("FileType").ToString
            mDescript = mRd("Descript").ToString
        Else
            mRecordID = Now().ToString("yyyyMMddHHmmss")
            mFileName = ""
            mFileType = mFileType
            mDescript = ""
        End If
        mRd.Close()
        '-----------------------------------------------------------------------
        If mEditType.CompareTo("0") = 0 Then mDisabled = "disabled" Else mDisabled = ""
        '-----------------------------------------------------------------------
        mFileName = mRecordID & mFileType
        '-----------------------------------------------------------------------
    End Sub

End Class
