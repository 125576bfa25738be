''' <summary>
''' Seeds documents and templates directly and checks what DocumentList.aspx renders: ordering,
''' which action buttons each document's status enables, and which templates the new-document form
''' offers.
''' </summary>
Public Class DocumentTests
    <Fact>
    Public Sub ListShowsDocumentsNewestFirstWithTheActionsTheirStatusAllows()
        Dim reviewed = Browser.Unique("D"), editing = Browser.Unique("D")
        ' The EDIT row has the later FileDate and is expected first; its HTMLPath is empty, which
        ' should give the disabled view button checked below.
        Browser.Sql("insert into Document (RecordID,Subject,Author,FileType,FileDate,Status,HTMLPath) values " &
                    "(@p0,'通知','张三','.doc','2026-12-01 09:30:00','READ','HTML/a.htm'),(@p1,'报告','李四','.doc','2026-12-02 10:00:00','EDIT','')", reviewed, editing)
        Dim page = New Browser().GetPage("DocumentList.aspx")
        Assert.InRange(page.IndexOf(editing), 0, page.IndexOf(reviewed))
        ' An EDIT document gets an enabled EditType=0 button and a disabled EditType=3 one, while
        ' the READ document gets an enabled EditType=2 button.
        Assert.Contains("onclick=""javascript:location.href='DocumentEdit.aspx?RecordID=" & editing & "&EditType=0&UserName='+username.value""", page)
        Assert.Contains(" disabled onclick=""javascript:location.href='DocumentEdit.aspx?RecordID=" & editing & "&EditType=3&", page)
        Assert.Contains("<input type=button onclick=""javascript:location.href='DocumentEdit.aspx?RecordID=" & reviewed & "&EditType=2&", page)
        Assert.Contains(" disabled onclick=""javascript:window.open('')""", page)
        Assert.Contains("window.open('HTML/a.htm')", page)
        Assert.Contains("id=""username""", page)
    End Sub

    <Fact>
    Public Sub TheNewDocumentFormOffersOnlyWordTemplates()
        Dim word = Browser.Unique("W"), sheet = Browser.Unique("X")
        Browser.Sql("insert into Template (RecordID,FileName,FileType,Descript) values (@p0,'','.doc','文字'),(@p1,'','.xls','表格')", word, sheet)
        Dim page = New Browser().GetPage("DocumentList.aspx")
        Assert.Contains("<form method=""get"" action=""DocumentEdit.aspx"">", page)
        Assert.Contains("<select name=Template><option value=''>------不用模版------</option>", page)
        Assert.Contains("<option value='" & word & "'>文字</option>", page)
        ' The .xls template's ID must not appear anywhere on the page, not just be absent from the
        ' select.
        Assert.DoesNotContain(sheet, page)
        Assert.Contains("name=""FileType"" value="".doc""", page)
    End Sub
End Class
