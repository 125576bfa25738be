Imports System.Text.RegularExpressions

''' <summary>
''' Exercises the template list, edit, save and delete pages under Template/. AddTemplate seeds a
''' row directly, and the tests check how the pages encode RecordID and FileType into URLs and HTML,
''' plus the editor control's addresses built from SITE_URL.
''' </summary>
Public Class TemplateTests
    ''' <summary>
    ''' FileName is built in SQL as RecordID followed by the file type, e.g. "T" plus eight hex
    ''' digits then ".doc"; the RecordID is returned for use in URLs and checks.
    ''' </summary>
    Private Shared Function AddTemplate(descript As String, Optional fileType As String = ".doc") As String
        Dim recordID = Browser.Unique("T")
        Browser.Sql("insert into Template (RecordID,FileName,FileType,Descript) values (@p0,@p0||@p1,@p1,@p2)", recordID, fileType, descript)
        Return recordID
    End Function

    <Fact>
    Public Sub ListShowsTemplatesNewestFirstWithTheirActions()
        ' The ".a b" type checks that the list URL-encodes a space as "+".
        Dim older = AddTemplate("旧模版"), newer = AddTemplate("新模版", ".xls"), spaced = AddTemplate("空格", ".a b")
        Dim page = New Browser().GetPage("Template/TemplateList.aspx")
        Assert.InRange(page.IndexOf(newer), 0, page.IndexOf(older))
        Assert.Contains("location.href='TemplateEdit.aspx?RecordID=" & newer & "&FileType=.xls'", page)
        Assert.Contains("ConfirmDel('TemplateDel.aspx?RecordID=" & newer & "')", page)
        Assert.Contains("location.href='TemplateEdit.aspx?RecordID=" & spaced & "&FileType=.a+b'", page)
        Assert.Contains("function ConfirmDel(url)", page)
    End Sub

    <Fact>
    Public Sub EditShowsTheTemplateAndHandsTheEditorItsAddresses()
        Dim recordID = AddTemplate("公文模版")
        Dim site = Environment.GetEnvironmentVariable("SITE_URL")
        Dim page = New Browser().GetPage("Template/TemplateEdit.aspx?RecordID=" & recordID)
        Assert.Contains("name=""FileName"" value=""" & recordID & ".doc"" >", page)
        Assert.Contains("name=""Descript"" value=""公文模版""", page)
        Assert.Matches("codebase=""" & site & "\w+\.ocx", page)
        Assert.Contains("<param name=""ServerUrl"" value=""" & site & "OfficeServer.aspx"">", page)
        Assert.Contains("<param name=""RecordID"" value=""" & recordID & """>", page)
        ' A FileType containing a double quote must come out HTML-encoded as &quot; inside the
        ' param value.
        Dim quoted = New Browser().GetPage("Template/TemplateEdit.aspx?RecordID=" & AddTemplate("引号", ".d""c"))
        Assert.Contains("<param name=""FileType"" value="".d&quot;c"">", quoted)
    End Sub

    <Fact>
    Public Sub EditOfAnUnknownRecordGivesANewOneAndEditTypeZeroIsReadOnly()
        Dim page = New Browser().GetPage("Template/TemplateEdit.aspx?RecordID=none&EditType=0")
        ' An unknown RecordID must yield a fresh 14-digit one; if none matches, the capture is
        ' empty and the next check looks for value=".doc" and fails.
        Dim recordID = Regex.Match(page, "name=""RecordID"" value=""(\d{14})""").Groups(1).Value
        ' EditType=0 must disable both the file name field and the save button.
        Assert.Contains("name=""FileName"" value=""" & recordID & ".doc"" disabled>", page)
        Assert.Contains("<input type=""submit"" value=""保存"" disabled>", page)
        Assert.Contains("<param name=""FileType"" value="".doc"">", page)
    End Sub

    <Fact>
    Public Sub SaveUpdatesTheTemplateAndTheListShowsIt()
        Dim recordID = AddTemplate("旧说明"), user As New Browser
        ' The save page is posted directly as a plain form, with no hidden page state, and must
        ' still redirect to the list.
        Dim response = user.Post("Template/TemplateSave.aspx", {New KeyValuePair(Of String, String)("RecordID", recordID),
            New KeyValuePair(Of String, String)("FileName", recordID & ".doc"), New KeyValuePair(Of String, String)("Descript", "新说明" & recordID)})
        Assert.EndsWith("/Template/TemplateList.aspx", Browser.Location(response))
        ' The description carries the RecordID, so the list check cannot match another test's row.
        Assert.Contains("新说明" & recordID, user.GetPage("Template/TemplateList.aspx"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheTemplate()
        Dim recordID = AddTemplate("删除")
        Assert.EndsWith("/Template/TemplateList.aspx", Browser.Location(New Browser().Fetch("Template/TemplateDel.aspx?RecordID=" & recordID)))
        Assert.Equal("0", Browser.Sql("select count(*) from Template where RecordID=@p0", recordID))
    End Sub
End Class
