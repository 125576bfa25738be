''' <summary>
''' Exercises the bookmark list, add, edit and delete pages through Browser. Rows are seeded
''' straight into the site's database with Browser.Sql, and each test then checks the rendered page,
''' the redirect after a save, or the stored row. Names come from Browser.Unique, so tests can share
''' one database without matching each other's rows.
''' </summary>
Public Class BookMarkTests
    ''' <summary>
    ''' Inserts with an empty description and then reads the ID back by name, so the name must be
    ''' unique or the lookup could return another row's ID. The ID comes back as text, ready to be
    ''' put into URLs.
    ''' </summary>
    Private Shared Function AddBookMark(name As String, Optional text As String = "") As String
        Browser.Sql("insert into BookMarks (BookMarkName,BookMarkDesc,BookMarkText) values (@p0,'',@p1)", name, text)
        Return Browser.Sql("select BookMarkID from BookMarks where BookMarkName=@p0", name)
    End Function

    <Fact>
    Public Sub ListShowsBookmarksNewestFirstWithTheirActions()
        Dim older = Browser.Unique("旧"), newer = Browser.Unique("新")
        AddBookMark(older)
        Dim id = AddBookMark(newer)
        Dim page = New Browser().GetPage("BookMarkList.aspx")
        ' The newer name's index must lie between 0 and the older name's index, so it must be
        ' present and listed first; if the older name were missing, IndexOf would give -1 and the
        ' range could not hold.
        Assert.InRange(page.IndexOf(newer), 0, page.IndexOf(older))
        Assert.Contains("location.href='BookMarkEdit.aspx?BookMarkID=" & id & "'", page)
        Assert.Contains("ConfirmDel('BookMarkDel.aspx?BookMarkID=" & id & "')", page)
        Assert.Contains("function ConfirmDel(url)", page)
        Assert.Contains("href=""BookMarkAdd.aspx""", page)
    End Sub

    <Fact>
    Public Sub AddStoresANewNameAndRefusesOneThatIsThere()
        Dim user As New Browser, name = Browser.Unique("标签")
        Dim fields = {{"BookMarkName", name}, {"BookMarkDesc", "说明"}, {"BookMarkText", "正文"}}
        ' Location also asserts a 302 status, so a save that re-renders the form instead of
        ' redirecting fails here.
        Assert.EndsWith("/BookMarkList.aspx", Browser.Location(user.PostBack("BookMarkAdd.aspx", user.GetPage("BookMarkAdd.aspx"), fields)))
        Assert.Equal("正文", Browser.Sql("select BookMarkText from BookMarks where BookMarkName=@p0", name))
        ' A fresh GET supplies current hidden state for the repeat post; the duplicate must come
        ' back as a page carrying the message, not as a redirect, and the count check then proves
        ' no second row was written.
        Dim again = user.PostBack("BookMarkAdd.aspx", user.GetPage("BookMarkAdd.aspx"), fields)
        Assert.Contains("保存失败，数据库中已存在相同的标签", again.Content.ReadAsStringAsync().Result)
        Assert.Equal("1", Browser.Sql("select count(*) from BookMarks where BookMarkName=@p0", name))
    End Sub

    <Fact>
    Public Sub EditShowsAndSavesTheBookmark()
        Dim user As New Browser, name = Browser.Unique("原名"), renamed = Browser.Unique("新名")
        Dim id = AddBookMark(name, "原正文")
        Dim page = user.GetPage("BookMarkEdit.aspx?BookMarkID=" & id)
        Assert.Contains("value=""" & name & """", page)
        Assert.Contains("value=""原正文""", page)
        Dim response = user.PostBack("BookMarkEdit.aspx", page, {{"BookMarkID", id}, {"BookMarkName", renamed}, {"BookMarkDesc", "新说明"}, {"BookMarkText", "新正文"}})
        Assert.EndsWith("/BookMarkList.aspx", Browser.Location(response))
        Assert.Equal("新正文", Browser.Sql("select BookMarkText from BookMarks where BookMarkName=@p0", renamed))
    End Sub

    <Fact>
    Public Sub EditRefusesAnotherBookmarksNameAndAnUnknownID()
        Dim user As New Browser, taken = Browser.Unique("已有"), name = Browser.Unique("本身")
        AddBookMark(taken)
        Dim id = AddBookMark(name)
        Dim page = user.GetPage("BookMarkEdit.aspx?BookMarkID=" & id)
        Dim response = user.PostBack("BookMarkEdit.aspx", page, {{"BookMarkID", id}, {"BookMarkName", taken}, {"BookMarkDesc", ""}, {"BookMarkText", ""}})
        Assert.Contains("保存失败，数据库中已存在相同的标签", response.Content.ReadAsStringAsync().Result)
        Assert.Equal(name, Browser.Sql("select BookMarkName from BookMarks where BookMarkID=@p0", id))
        ' -1 is expected to match no bookmark, so the edit page must show its not-found message
        ' with a 200 status rather than fail.
        Assert.Contains("数据库中不存在该标签。", user.GetPage("BookMarkEdit.aspx?BookMarkID=-1"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheBookmark()
        Dim id = AddBookMark(Browser.Unique("删"))
        ' Deleting is a plain GET that must redirect back to the list.
        Assert.EndsWith("/BookMarkList.aspx", Browser.Location(New Browser().Fetch("BookMarkDel.aspx?BookMarkID=" & id)))
        Assert.Equal("0", Browser.Sql("select count(*) from BookMarks where BookMarkID=@p0", id))
    End Sub
End Class
