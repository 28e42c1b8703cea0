Imports Xunit

''' <summary>The jobs of FrmExcelImport, opened from FrmActPayee's btnExcelImport (month 11).</summary>
Public Class ImportTests
    ''' <summary>
    ''' The workbook is read once from the data folder beside the test binaries and shared by every
    ''' test in the class.
    ''' </summary>
    Private Shared ReadOnly Workbook As Byte() = IO.File.ReadAllBytes(IO.Path.Combine(AppContext.BaseDirectory, "data", "payees.xlsx"))
    ''' <summary>
    ''' The four choices by id; each value is among the options that the import window lists.
    ''' </summary>
    Private Shared ReadOnly Choices As Dictionary(Of String, String) = Fields("DDLPlanName", "115:A1001", "ctl_AcvOutlayCode", "115:5101", "ctl_acnSubKind", "03", "ctl_acnPayKind", "1")

    ''' <summary>Opens FrmExcelImport as btnExcelImport does.</summary>
    Private Shared Function OpenImport(ByVal parBrowser As Browser) As Browser
        ' Popup opens the address in the same session, so the window sees the batch being edited
        ' in this browser.
        Return parBrowser.Popup("FrmExcelImport.aspx?" & OpenedUrl(parBrowser, "btnExcelImport"))
    End Function

    Private Shared Function Upload(ByVal parWindow As Browser, ByVal parFields As Dictionary(Of String, String), ByVal parFileName As String, ByVal parFile As Byte()) As Browser
        ' Posts a multipart form with the file under fuFile; Nothing as fields posts the form as
        ' shown.
        Return parWindow.Submit(parFields, "btnUpload", "fuFile", parFileName, parFile)
    End Function

    <Fact>
    Public Sub ImportsTheSheetAfterTheHighestAcdNoInEdit()
        ' BtnAdd starts an unsaved batch, and one detail for E002 of 100 is added before the
        ' import.
        Dim objBrowser As Browser = New Browser(11).Open("FrmActPayee.aspx").Submit(parButton:="BtnAdd")
        SaveDetail(objBrowser, OpenedUrl(objBrowser, "btnAddDtl"), "E002", "100", "btnAddDtl")
        Dim objWindow As Browser = OpenImport(objBrowser)
        Assert.Equal({"", "115:A1001", "115:A2001"}, objWindow.Document.QuerySelectorAll("#DDLPlanName option").Select(Function(o) o.GetAttribute("value")))
        Assert.Equal({"", "115:5101", "115:5102"}, objWindow.Document.QuerySelectorAll("#ctl_AcvOutlayCode option").Select(Function(o) o.GetAttribute("value")))
        Assert.Equal({"", "03", "04"}, objWindow.Document.QuerySelectorAll("#ctl_acnSubKind option").Select(Function(o) o.GetAttribute("value")))
        Assert.Equal({"", "1", "2", "3"}, objWindow.Document.QuerySelectorAll("#ctl_acnPayKind option").Select(Function(o) o.GetAttribute("value")))

        Upload(objWindow, Choices, "payees.xlsx", Workbook)
        Assert.Equal({"匯入成功，如果不繼續上傳檔案，請關掉本頁面，回到主畫面。"}, objWindow.Alerts())
        Assert.Equal("Sheet1", objWindow.Text("ddl_WorkSheet"))
        Assert.Equal("payees.xlsx 上傳成功", objWindow.Text("Message"))

        ' E002 has two bank accounts: the sheet's row still gives one detail row.
        objBrowser.Submit(parButton:="btnExcelImport")
        ' The sheet alone gives three rows and 3500, so with the E002 of 100 the batch has 4 rows
        ' and 3600.
        Assert.Equal("4", objBrowser.Text(MainField & "AceDataCnt"))
        Assert.Equal("3600", objBrowser.Text(MainField & "AceMoney"))
        Dim objRow = objBrowser.Row(DtlGrid, "E001")
        ' E001 is numbered 2 because the E002 detail added first holds 1; the sheet's rows follow
        ' it.
        Assert.Equal({"2", "E001", "王小明", "會計室", "王小明", "臺灣銀行", "0041234567890", "1000", "0", "一月"}, objRow.Children.Skip(1).Select(Function(c) c.TextContent.Trim))
        Assert.Equal("4", objBrowser.Row(DtlGrid, "E003").Children(1).TextContent)
    End Sub

    <Fact>
    Public Sub SavesTheSelectedRowsForTheBatchAndCloses()
        ' objOther is a second session of month 11 whose batch X-OTHER holds one E001 detail of
        ' 100.
        Dim objOther As Browser = AddBatch(New Browser(11), "X-OTHER", "115/11/03", "E001=100")
        Dim objBrowser As Browser = New Browser(11).Open("FrmActPayee.aspx").Submit(parButton:="BtnAdd")
        ' Meanwhile another user edits a batch of the year: its row in the buffer is not this batch's.
        SelectBatch(objOther, "X-OTHER").Submit(parButton:="BtnEdit")
        ' Upload, then BtnSave in the window; the window.close() in its reply shows that the save
        ' finished and closed it.
        Dim objWindow As Browser = Upload(OpenImport(objBrowser), Choices, "payees.xlsx", Workbook).Submit(parButton:="BtnSave")
        Assert.Contains("window.close()", objWindow.Document.DocumentElement.OuterHtml)
        objBrowser.Submit(parButton:="btnExcelImport")
        ' Only the sheet's three rows and 3500 come back; the other session's edited batch, with
        ' E001 at 100, is not mixed in.
        Assert.Equal("3", objBrowser.Text(MainField & "AceDataCnt"))
        Assert.Equal("3500", objBrowser.Text(MainField & "AceMoney"))
        objBrowser.Submit(Fields(MainField & "AceWordNum", "X-IMP", MainField & "AceSDate", "115/11/01"), "BtnSave")
        Assert.Equal("X-IMP", objBrowser.Text(MainField & "AceWordNum"))
        Assert.Equal("3500", objBrowser.Text(MainField & "AceMoney"))
        ' Children(10) of E002 still reads the text brought in from the sheet.
        Assert.Equal("二月", objBrowser.Row(DtlGrid, "E002").Children(10).TextContent)
    End Sub

    <Fact>
    Public Sub RefusesMissingChoicesOtherFilesAndNoFile()
        Dim objWindow As Browser = OpenImport(New Browser(11).Open("FrmActPayee.aspx").Submit(parButton:="BtnAdd"))
        ' With no choices, each select posts its first, empty option, and the missing choices come
        ' back in one alert, each line ending with vbCrLf.
        Upload(objWindow, Nothing, "payees.xlsx", Workbook)
        Assert.Equal({"請選擇計畫資料。" & vbCrLf & "請選擇用途別資料。" & vbCrLf & "請選擇費用種類。" & vbCrLf}, objWindow.Alerts())
        ' The bytes are the same workbook, so the refusal comes from the .txt name alone.
        Upload(objWindow, Choices, "payees.txt", Workbook)
        Assert.Equal({"上傳檔案類型不符。本單元只能上傳Excel檔案類型。"}, objWindow.Alerts())
        ' An empty name and no bytes post filename="", as a browser does when no file is chosen.
        Upload(objWindow, Choices, "", {})
        Assert.Equal({"您尚未指定上傳檔案。"}, objWindow.Alerts())
    End Sub

    <Fact>
    Public Sub MovesRowsBetweenTheGridsWithTheChosenCodes()
        Dim objBrowser As Browser = AddBatch(New Browser(11), "X-GRID", "115/11/02", "E001=100", "E002=200", "E003=300")
        ' Another user starts a batch of the year meanwhile: the all-buttons of its window leave this batch's rows alone.
        Dim objOtherWindow As Browser = OpenImport(New Browser(11).Open("FrmActPayee.aspx").Submit(parButton:="BtnAdd"))
        ' X-GRID is opened for edit in its own session before the import window is opened from it.
        Dim objWindow As Browser = OpenImport(SelectBatch(objBrowser, "X-GRID").Submit(parButton:="BtnEdit"))
        Dim Ticked = Function(strGrid As String, strEmpCode As String) Fields(Browser.IdIn(objWindow.Row(strGrid, strEmpCode), "ctl_Select"), "on")
        ' E003's box in GridView2 is disabled, so it cannot be ticked.
        Assert.True(objWindow.Document.GetElementById(Browser.IdIn(objWindow.Row("GridView2", "E003"), "ctl_Select")).HasAttribute("disabled"))

        ' Remove moves the ticked E001 from GridView2 back to GridView1.
        objWindow.Submit(Ticked("GridView2", "E001"), "Remove")
        Assert.NotNull(objWindow.Row("GridView1", "E001"))
        Assert.Null(objWindow.Row("GridView2", "E001"))
        ' A copy, since Choices is shared by the class's tests and Add would change it for them.
        Dim colFields As New Dictionary(Of String, String)(Choices)
        For Each objField In Ticked("GridView1", "E001")
            colFields.Add(objField.Key, objField.Value)
        Next
        objWindow.Submit(colFields, "Selected")
        Assert.Null(objWindow.Row("GridView1", "E001"))
        ' Cells 8 to 11 of the moved row show the names of the four chosen codes.
        Assert.Equal({"一般行政", "薪資", "講座鐘點費", "專任人員"}, objWindow.Row("GridView2", "E001").Children.Skip(8).Take(4).Select(Function(c) c.TextContent))

        objWindow.Submit(parButton:="ReMoveAll")
        Assert.Equal(3, objWindow.Document.QuerySelectorAll("#GridView1 [id*='ctl_acnEmpCode']").Length)
        objOtherWindow.Submit(Choices, "SelectedAll")
        ' A plain Submit reloads this window after the other window's SelectedAll; its GridView1
        ' still holds three rows.
        Assert.Equal(3, objWindow.Submit().Document.QuerySelectorAll("#GridView1 [id*='ctl_acnEmpCode']").Length)
        objWindow.Submit(Choices, "SelectedAll")
        Assert.Equal(3, objWindow.Document.QuerySelectorAll("#GridView2 [id*='ctl_acnEmpCode']").Length)
        Assert.Equal("一般行政", objWindow.Row("GridView2", "E002").Children(8).TextContent)
        ' Likewise, the other window's ReMoveAll leaves this window's three selected rows where
        ' they are.
        objOtherWindow.Submit(parButton:="ReMoveAll")
        Assert.Equal(3, objWindow.Submit().Document.QuerySelectorAll("#GridView2 [id*='ctl_acnEmpCode']").Length)
    End Sub
End Class
