Imports System.Net

''' <summary>
''' Exercises the signature list and the add and edit forms, which upload a mark file as multipart
''' data. Each test seeds rows with Browser.Sql, posts forms through Browser.PostBack, and reads
''' back concatenated columns to check several fields in one assertion.
''' </summary>
Public Class SignatureTests
    ''' <summary>
    ''' Bytes uploaded as the mark file and compared back through the stored body's hex.
    ''' </summary>
    Private Shared ReadOnly Gif As Byte() = Convert.FromBase64String("R0lGODlhAQABAIAAAP///wAAACH5BAAAAAAALAAAAAABAAEAAAICRAEAOw==")

    Private Shared Function AddSignature(markName As String) As String
        ' Seeded rows have no mark body and MarkSize 0, so later checks can tell an uploaded file
        ' from the seed.
        Browser.Sql("insert into Signature (UserName,PassWord,MarkName,MarkType,MarkSize) values ('张三','pw',@p0,'.gif',0)", markName)
        Return Browser.Sql("select SignatureID from Signature where MarkName=@p0", markName)
    End Function

    <Fact>
    Public Sub ListShowsSignaturesNewestFirst()
        Dim older = Browser.Unique("旧章"), newer = Browser.Unique("新章")
        AddSignature(older)
        Dim id = AddSignature(newer)
        Dim page = New Browser().GetPage("SignatureList.aspx")
        Assert.InRange(page.IndexOf(newer), 0, page.IndexOf(older))
        Assert.Contains("location.href='SignatureEditFrm.aspx?SignatureID=" & id & "'", page)
        Assert.Contains("href=""SignatureAddFrm.aspx""", page)
    End Sub

    <Fact>
    Public Sub AddStoresTheMarkFileAndRefusesAMarkNameThatIsThere()
        Dim user As New Browser, markName = Browser.Unique("公章")
        Dim fields = {{"UserName", "王五"}, {"PassWord", "密码"}, {"MarkName", markName}}
        ' The lower bound has five seconds of slack, so a MarkDate stored a moment earlier than
        ' this reading still passes.
        Dim before = DateTime.Now.AddSeconds(-5)
        Assert.EndsWith("/SignatureList.aspx", Browser.Location(user.PostBack("SignatureAddFrm.aspx", user.GetPage("SignatureAddFrm.aspx"), fields, Gif)))
        ' Convert.ToHexString and SQLite's hex() both give uppercase hex, so this matches only if
        ' the upload was stored byte for byte, with its size and type.
        Assert.Equal("王五|密码|.gif|" & Gif.Length & "|" & Convert.ToHexString(Gif), Browser.Sql(
            "select UserName||'|'||PassWord||'|'||MarkType||'|'||MarkSize||'|'||hex(MarkBody) from Signature where MarkName=@p0", markName))
        Assert.InRange(DateTime.Parse(Browser.Sql("select MarkDate from Signature where MarkName=@p0", markName)), before, DateTime.Now)
        Dim again = user.PostBack("SignatureAddFrm.aspx", user.GetPage("SignatureAddFrm.aspx"), fields, Gif)
        ' A duplicate MarkName re-renders the form with 200 instead of redirecting, and the count
        ' proves nothing was added.
        Assert.Equal(HttpStatusCode.OK, again.StatusCode)
        Assert.Equal("1", Browser.Sql("select count(*) from Signature where MarkName=@p0", markName))
    End Sub

    <Fact>
    Public Sub EditShowsAndSavesTheSignatureWithANewFile()
        Dim user As New Browser, id = AddSignature(Browser.Unique("原章")), renamed = Browser.Unique("改章")
        Dim page = user.GetPage("SignatureEditFrm.aspx?SignatureID=" & id)
        Assert.Contains("value=""张三""", page)
        ' The stored password must not be echoed into the edit form.
        Assert.DoesNotContain("value=""pw""", page)
        ' Submit1 is the button that saves; the delete test sends Button1 instead.
        Dim fields = {{"SignatureID", id}, {"UserName", "赵六"}, {"PassWord", "新密码"}, {"MarkName", renamed}, {"Submit1", "保存"}}
        Assert.EndsWith("/SignatureList.aspx", Browser.Location(user.PostBack("SignatureEditFrm.aspx", page, fields, Gif)))
        Assert.Equal("赵六|" & renamed & "|" & Gif.Length & "|" & Convert.ToHexString(Gif), Browser.Sql(
            "select UserName||'|'||MarkName||'|'||MarkSize||'|'||hex(MarkBody) from Signature where SignatureID=@p0", id))
        ' Saved again with no new file and the password left empty: the mark and the password stay
        fields = {{"SignatureID", id}, {"UserName", "赵六"}, {"PassWord", ""}, {"MarkName", renamed & "再改"}, {"Submit1", "保存"}}
        ' The empty array makes PostBack send a MarkFile part with an empty filename, as a form
        ' with no file chosen does.
        Assert.EndsWith("/SignatureList.aspx", Browser.Location(user.PostBack("SignatureEditFrm.aspx", user.GetPage("SignatureEditFrm.aspx?SignatureID=" & id), fields, {})))
        ' The password from the first save and the uploaded mark stay, while only the name
        ' changes.
        Assert.Equal("新密码|" & renamed & "再改|.gif|" & Gif.Length & "|" & Convert.ToHexString(Gif), Browser.Sql(
            "select PassWord||'|'||MarkName||'|'||MarkType||'|'||MarkSize||'|'||hex(MarkBody) from Signature where SignatureID=@p0", id))
    End Sub

    <Fact>
    Public Sub EditRefusesAnotherSignaturesMarkName()
        Dim user As New Browser, taken = Browser.Unique("已有章"), markName = Browser.Unique("本章")
        AddSignature(taken)
        Dim id = AddSignature(markName)
        Dim fields = {{"SignatureID", id}, {"UserName", "张三"}, {"PassWord", "pw"}, {"MarkName", taken}, {"Submit1", "保存"}}
        Dim response = user.PostBack("SignatureEditFrm.aspx", user.GetPage("SignatureEditFrm.aspx?SignatureID=" & id), fields, Gif)
        Assert.Contains("标签名称重复！", response.Content.ReadAsStringAsync().Result)
        Assert.Equal(markName, Browser.Sql("select MarkName from Signature where SignatureID=@p0", id))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSignature()
        Dim user As New Browser, id = AddSignature(Browser.Unique("删章"))
        ' Button1 selects deletion, so the other fields may be empty and no file part is sent.
        Dim fields = {{"SignatureID", id}, {"UserName", ""}, {"PassWord", ""}, {"MarkName", ""}, {"Button1", "删除"}}
        Assert.EndsWith("/SignatureList.aspx", Browser.Location(user.PostBack("SignatureEditFrm.aspx", user.GetPage("SignatureEditFrm.aspx?SignatureID=" & id), fields)))
        Assert.Equal("0", Browser.Sql("select count(*) from Signature where SignatureID=@p0", id))
    End Sub
End Class
