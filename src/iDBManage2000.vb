Option Explicit On
Imports System.Data.SqlClient
Public Class iDBManage2000

    Public Connection As SqlConnection   '//声明一个连接链

    ''' <summary>
    ''' Creates a new SqlConnection for the DBDemo catalog on localhost, opens it and keeps it in
    ''' Connection.
    ''' </summary>
    Public Function Open()
        Dim Cs As String
        Cs = "data source=localhost;initial catalog=DBDemo;password=YOUR_PASSWORD;persist security info=True;user id=dbdemo;workstation id=SERVER;packet size=4096"
        Connection = New SqlConnection(Cs)
        Connection.Open()
    End Function

    ''' <summary>
    ''' Requires a prior Open, since Connection is Nothing until then.
    ''' </summary>
    Public Function Close()
        Connection.Close()
    End Function

    ''' <summary>
    ''' Current local time as text, 24-hour, e.g. "yyyy-MM-dd HH:mm:ss".
    ''' </summary>
    Public Function GetDateTime()
        GetDateTime = Now().ToString("yyyy-MM-dd HH:mm:ss")
    End Function

End Class
