Imports Xunit

''' <summary>The jobs of FrmActPayee, the batch page, through the running site; each uses its own month.</summary>
Public Class BatchPageTests
    ''' <summary>
    ''' Each test signs in for its own month (here 1) and the tests run one at a time, so the counts
    ''' below see only this test's batches.
    ''' </summary>
    <Fact>
    Public Sub ListFiltersPagesAndSortsTheBatchesOfTheYear()
        Dim objBrowser As New Browser(1)
        ' Load takes Url from the request behind the last response, so this checks where the
        ' sign-in post finally lands.
        Assert.Equal("/FrmActPayee.aspx", objBrowser.Url.AbsolutePath)
        For I As Integer = 1 To 11
            ' Numbers run L01 to L11; the day is I Mod 9 + 1, so L08 gets day 9 and L09 wraps to
            ' day 1.
            AddBatch(objBrowser, "L" & I.ToString("00"), "115/01/0" & (I Mod 9 + 1))
        Next
        objBrowser.Open("FrmActPayee.aspx")
        ' Eleven are counted but only ten rows show, so the grid pages by ten; before any sort,
        ' L11 is on top.
        Assert.Equal("11", objBrowser.Text("LBRecordCnt"))
        Assert.Equal(10, GridWordNums(objBrowser).Count)
        Assert.Equal("L11", GridWordNums(objBrowser)(0))

        ' A function, not an element, because each postback replaces Document and an element held
        ' from before would belong to the old page.
        Dim objSort = Function() objBrowser.Document.QuerySelectorAll("#DataGrid1 a").First(Function(a) a.TextContent.StartsWith("批號"))
        ' The first header click sorts ascending and marks the header with ▲; the second click
        ' sorts descending with ▼.
        objBrowser.PostBack(LinkTarget(objSort()))
        Assert.Equal("批號▲", objSort().TextContent)
        Assert.Equal("L01", GridWordNums(objBrowser)(0))
        objBrowser.PostBack(LinkTarget(objSort()))
        Assert.Equal("批號▼", objSort().TextContent)
        Assert.Equal("L11", GridWordNums(objBrowser)(0))

        Dim ToPage2 = Function() objBrowser.PostBack(LinkTarget(objBrowser.Document.QuerySelectorAll("#DataGrid1 a").First(Function(a) a.TextContent = "2")))
        ' The pager shows the current page as a span and the other pages as links.
        Dim CurrentPage = Function() objBrowser.Document.QuerySelector("#DataGrid1 td > span").TextContent
        ToPage2()
        ' In descending order the eleventh row, L01, is alone on page 2.
        Assert.Equal({"L01"}, GridWordNums(objBrowser))

        ' A filter chosen on page 2 shows the first page.
        objBrowser.PostBack("DDLSortPassFlag", parFields:=Fields("DDLSortPassFlag", "0"))
        ' With pass flag 0 all eleven are still counted, and the grid returns to page 1.
        Assert.Equal("11", objBrowser.Text("LBRecordCnt"))
        Assert.Equal("1", CurrentPage())
        ToPage2()
        objBrowser.PostBack("DDLSortMonth", parFields:=Fields("DDLSortMonth", "0"))
        Assert.Equal("1", CurrentPage())
        objBrowser.PostBack("DDLSortMonth", parFields:=Fields("DDLSortMonth", "2"))
        ' No test adds batches in month 2, so the count is 0.
        Assert.Equal("0", objBrowser.Text("LBRecordCnt"))
        ' Month 1 with pass flag 1 matches none of the eleven, as nothing here was approved.
        objBrowser.PostBack("DDLSortPassFlag", parFields:=Fields("DDLSortMonth", "1", "DDLSortPassFlag", "1"))
        Assert.Equal("0", objBrowser.Text("LBRecordCnt"))
    End Sub

    <Fact>
    Public Sub FindsABatchByItsNumber()
        ' F-OTHER makes the search choose between two batches.
        Dim objBrowser As Browser = AddBatch(New Browser(4), "F-FIND", "115/04/02")
        AddBatch(objBrowser, "F-OTHER", "115/04/03")
        objBrowser.PostBack("TBSearchSql", parFields:=Fields("TBSearchSql", "F-FIND"))
        Assert.Equal("F-FIND", objBrowser.Text(MainField & "AceWordNum"))
        objBrowser.PostBack("TBSearchSql", parFields:=Fields("TBSearchSql", "F-NONE"))
        ' Alerts collects each alert call in the returned markup, JSON-decoding its quoted text.
        Assert.Equal({"找不到該筆資料"}, objBrowser.Alerts())
    End Sub

    <Fact>
    Public Sub SearchesWithTheFieldsOfFrmSearch()
        Dim objBrowser As Browser = AddBatch(New Browser(5), "Q-1", "115/05/02")
        AddBatch(objBrowser, "W-1", "115/05/03")
        ' Only Q-1 is listed and loaded; W-1 is left out.
        objBrowser.Submit(Fields("ctl_WhereSql", "aceWordNum=Q-"), "BtnSearch")
        Assert.Equal({"Q-1"}, GridWordNums(objBrowser))
        Assert.Equal("Q-1", objBrowser.Text(MainField & "AceWordNum"))
    End Sub

    <Fact>
    Public Sub AddsABatchWithItsDetailsCountAndMoney()
        ' Details of 1000 and 2500 give a count of 2 and money of 3500.
        Dim objBrowser As Browser = AddBatch(New Browser(3), "T-ADD", "115/03/05", "E001=1000", "E002=2500")
        Assert.Empty(objBrowser.Alerts())
        Assert.Equal("T-ADD", objBrowser.Text(MainField & "AceWordNum"))
        Assert.Equal("2", objBrowser.Text(MainField & "AceDataCnt"))
        Assert.Equal("3500", objBrowser.Text(MainField & "AceMoney"))
        Assert.Equal("115/03/05", objBrowser.Text(MainField & "AceSDate"))
        Assert.Equal("臺灣銀行", objBrowser.Row(DtlGrid, "E001").Children(6).TextContent)
        Assert.Equal("中華郵政", objBrowser.Row(DtlGrid, "E002").Children(6).TextContent)
    End Sub

    <Fact>
    Public Sub EditsABatchAndItsDetailsAndCancelKeepsItAsStored()
        Dim objBrowser As Browser = SelectBatch(AddBatch(New Browser(6), "E-EDIT", "115/06/01", "E001=1000"), "E-EDIT")
        objBrowser.Submit(parButton:="BtnEdit")
        ' While editing, the month list is disabled, and Submit leaves disabled fields out of the
        ' post.
        Assert.True(objBrowser.Document.GetElementById("DDLSortMonth").HasAttribute("disabled"))
        ' OpenedUrl takes the query from the first quoted argument of the row's edit-link onclick.
        Dim strEditUrl As String = OpenedUrl(objBrowser, Browser.IdIn(objBrowser.Row(DtlGrid, "E001"), "ctl_EditLink"))
        ' A table name that is not a plain word is not put into SQL: the window reads the usual buffer.
        Assert.Equal("E001", objBrowser.Popup("FrmActPayeeDtlEdit.aspx?" & strEditUrl.Replace("tablename=", "tablename=x'--")).Text("UCActPayeeDtlEdit1_ctl_acnEmpCode"))
        ' No button is clicked here; the opener is just posted back. The row now reads E002 at
        ' 1500, so the saved money is 1500, not 2500.
        SaveDetail(objBrowser, strEditUrl, "E002", "1500")
        objBrowser.Submit(Fields(MainField & "AceMemo", "改過"), "BtnSave")
        Assert.Equal("改過", objBrowser.Text(MainField & "AceMemo"))
        Assert.Equal("1500", objBrowser.Text(MainField & "AceMoney"))
        Assert.NotNull(objBrowser.Row(DtlGrid, "E002"))

        ' Edit, change the memo, then cancel: reopening the page shows the memo stored by the
        ' earlier Save.
        objBrowser.Submit(parButton:="BtnEdit").Submit(Fields(MainField & "AceMemo", "不存"), "BtnCancel")
        Assert.Equal("改過", objBrowser.Open("FrmActPayee.aspx").Text(MainField & "AceMemo"))
    End Sub

    <Fact>
    Public Sub DeletesABatchWithItsDetails()
        Dim objBrowser As Browser = SelectBatch(AddBatch(New Browser(7), "D-DEL", "115/07/01", "E001=1000"), "D-DEL")
        objBrowser.Submit(parButton:="BtnDelete")
        Assert.DoesNotContain("D-DEL", GridWordNums(objBrowser))
    End Sub

    <Fact>
    Public Sub ApprovesInMod2AndAnApprovedBatchCannotBeEditedElsewhere()
        ' The batch is added in one session and approved in a second sign-in of the same month,
        ' through mod=2.
        AddBatch(New Browser(8), "P-PASS", "115/08/01", "E001=1000")
        Dim objBrowser As Browser = SelectBatch(New Browser(8).Open("FrmActPayee.aspx?mod=2"), "P-PASS")
        ' Ticking the pass box with an empty date fills in today.
        objBrowser.PostBack("ctl_AcePassFlag", parFields:=Fields("ctl_AcePassFlag", "on", "ctl_AcePassDate", ""))
        ' The year less 1911, then /MM/dd.
        Dim strToday As String = (Today.Year - 1911) & Today.ToString("/MM/dd")
        Assert.Equal(strToday, objBrowser.Text("ctl_AcePassDate"))
        ' The title that holds │ ends with the signed-in user.
        Assert.EndsWith("│tester", objBrowser.Document.QuerySelector("[title*='│']").GetAttribute("title"))

        SelectBatch(objBrowser.Open("FrmActPayee.aspx"), "P-PASS")
        Assert.True(objBrowser.Document.GetElementById("BtnEdit").HasAttribute("disabled"))
        Assert.True(objBrowser.Document.GetElementById("BtnDelete").HasAttribute("disabled"))

        ' Nothing drops the box from the post, as an unticked box does; the date clears and Edit
        ' is enabled again.
        SelectBatch(objBrowser.Open("FrmActPayee.aspx?mod=2"), "P-PASS").PostBack("ctl_AcePassFlag", parFields:=Fields("ctl_AcePassFlag", Nothing))
        Assert.Equal("", objBrowser.Text("ctl_AcePassDate"))
        Assert.False(objBrowser.Document.GetElementById("BtnEdit").HasAttribute("disabled"))
        ' When the box is ticked with a given date, that date is kept.
        objBrowser.Open("FrmActPayee.aspx?mod=2").PostBack("ctl_AcePassFlag", parFields:=Fields("ctl_AcePassFlag", "on", "ctl_AcePassDate", "115/08/15"))
        Assert.Equal("115/08/15", objBrowser.Text("ctl_AcePassDate"))
    End Sub

    <Fact>
    Public Sub RejectsDetailsThenTheNextSaveStoresAnAddedBatch()
        Dim objBrowser As Browser = SelectBatch(AddBatch(New Browser(9), "R-REJ", "115/09/01", "E001=1000", "E002=2500"), "R-REJ")
        objBrowser.Submit(parButton:="btnDetailPass")
        ' Rejecting E002 and saving leaves one detail, the 1000 of the 3500, and the batch
        ' approved.
        objBrowser.Submit(Fields(Browser.IdIn(objBrowser.Row(DtlGrid, "E002"), "ctl_AcnRejectFlag"), "on"), "BtnSave")
        Assert.Equal("1", objBrowser.Text(MainField & "AceDataCnt"))
        Assert.Equal("1000", objBrowser.Text(MainField & "AceMoney"))
        Assert.True(objBrowser.Document.GetElementById("ctl_AcePassFlag").HasAttribute("checked"))
        Assert.True(objBrowser.Document.GetElementById(Browser.IdIn(objBrowser.Row(DtlGrid, "E002"), "ctl_AcnRejectFlag")).HasAttribute("checked"))

        ' The pass path is over: an added batch is stored by the next Save.
        FillBatch(objBrowser, "R-NEXT", "115/09/02", "E001=300")
        Assert.Contains("R-NEXT", GridWordNums(objBrowser))
        Assert.Equal("300", objBrowser.Text(MainField & "AceMoney"))

        ' With no batch listed (a month without batches) there is none to reject.
        objBrowser.Open("FrmActPayee.aspx?mod=2").PostBack("DDLSortMonth", parFields:=Fields("DDLSortMonth", "2"))
        ' With nothing selected, the button only alerts.
        Assert.Equal({"請點選一筆資料。"}, objBrowser.Submit(parButton:="btnDetailPass").Alerts())
    End Sub
End Class
