Imports Xunit

''' <summary>The jobs of FrmRemitDataCheck, FrmVoucherNo and FrmRemitDate (months 10 and 12).</summary>
Public Class RemitTests
    ''' <summary>Adds a batch and approves it in FrmActPayee.aspx?mod=2.</summary>
    Private Shared Sub AddApprovedBatch(ByVal parBrowser As Browser, ByVal parWordNum As String, ByVal parSDate As String)
        ' Each batch gets one detail of 1000 for E001.
        AddBatch(parBrowser, parWordNum, parSDate, "E001=1000")
        ' Reopened in mod=2 and selected, the batch has its pass box ticked by that box's
        ' postback.
        SelectBatch(parBrowser.Open("FrmActPayee.aspx?mod=2"), parWordNum).PostBack("ctl_AcePassFlag", parFields:=Fields("ctl_AcePassFlag", "on"))
    End Sub

    ''' <summary>Lists parPage (its filters as given), ticks the row of each batch of parTicked and clicks parButton.</summary>
    Private Shared Function TickAndClick(ByVal parBrowser As Browser, ByVal parPage As String, ByVal parButton As String, ByVal parFields As Dictionary(Of String, String), ParamArray parTicked() As String) As Browser
        ' Listing first puts the rows in GridView1; the same filters are posted again with the
        ' button, so the boxes belong to the grid that was listed.
        parBrowser.Open(parPage).Submit(parFields, "btnList")
        ' A copy, so the caller's dictionary is not changed and Nothing becomes an empty set.
        Dim colFields As New Dictionary(Of String, String)(If(parFields, New Dictionary(Of String, String)))
        For Each strWordNum As String In parTicked
            colFields(Browser.IdIn(parBrowser.Row("GridView1", strWordNum), "CBdgSelect")) = "on"
        Next
        Return parBrowser.Submit(colFields, parButton)
    End Function

    Private Shared Function Listed(ByVal parBrowser As Browser, ByVal parPage As String, ByVal parFields As Dictionary(Of String, String)) As List(Of String)
        ' The batch numbers shown in the listed grid, top to bottom.
        Return parBrowser.Open(parPage).Submit(parFields, "btnList").Document.QuerySelectorAll("#GridView1 [id*='LBdgAceWordNum']").Select(Function(e) e.TextContent).ToList()
    End Function

    Private Shared Function SelectBox(ByVal parBrowser As Browser, ByVal parWordNum As String) As AngleSharp.Dom.IElement
        ' The select box of a batch's row, read for its disabled state and its parent cell's
        ' title.
        Return parBrowser.Document.GetElementById(Browser.IdIn(parBrowser.Row("GridView1", parWordNum), "CBdgSelect"))
    End Function

    <Fact>
    Public Sub ChecksApprovedBatchesAndCancelsTheCheck()
        Dim objBrowser As New Browser(10)
        AddApprovedBatch(objBrowser, "C-OK", "115/10/01")
        ' C-NO is added but not approved.
        AddBatch(objBrowser, "C-NO", "115/10/02")
        objBrowser.Open("FrmRemitDataCheck.aspx").Submit(parButton:="btnList")
        ' The unapproved batch's box is disabled, and its cell's title gives the reason.
        Assert.True(SelectBox(objBrowser, "C-NO").HasAttribute("disabled"))
        Assert.Equal("會計尚未審核，故無法進行資料檢核。", SelectBox(objBrowser, "C-NO").ParentElement.GetAttribute("title"))

        Assert.Equal({"作業完成。"}, TickAndClick(objBrowser, "FrmRemitDataCheck.aspx", "btnCheckData", Nothing, "C-OK").Alerts())
        ' After the check, C-OK is listed under lock flag 1 and the unapproved C-NO is not.
        Assert.Contains("C-OK", Listed(objBrowser, "FrmRemitDataCheck.aspx", Fields("ddlLockFlag", "1")))
        Assert.DoesNotContain("C-NO", Listed(objBrowser, "FrmRemitDataCheck.aspx", Fields("ddlLockFlag", "1")))

        ' The query opens the page in cancel mode, where the lock-flag list is disabled;
        ' afterwards C-OK moves from flag 1 to flag 0.
        Assert.True(TickAndClick(objBrowser, "FrmRemitDataCheck.aspx?showCancelBtn=1&aceCheckFlag=1", "btnCancelCheck", Nothing, "C-OK").Document.GetElementById("ddlLockFlag").HasAttribute("disabled"))
        Assert.DoesNotContain("C-OK", Listed(objBrowser, "FrmRemitDataCheck.aspx", Fields("ddlLockFlag", "1")))
        Assert.Contains("C-OK", Listed(objBrowser, "FrmRemitDataCheck.aspx", Fields("ddlLockFlag", "0")))
    End Sub

    <Fact>
    Public Sub StoresVoucherNumbersOfApprovedBatches()
        ' Month 12 is used only by this test.
        Dim objBrowser As New Browser(12)
        AddApprovedBatch(objBrowser, "V-OK", "115/12/01")
        AddBatch(objBrowser, "V-NO", "115/12/02")
        ' V-NO, which is not approved, is absent from the voucher page.
        Assert.DoesNotContain("V-NO", Listed(objBrowser, "FrmVoucherNo.aspx", Fields("ddlAceKind", "01")))

        objBrowser.Open("FrmVoucherNo.aspx").Submit(Fields("ddlAceKind", "01"), "btnList")
        ' The id of V-OK's voucher text box is taken from one listing and used again after later
        ' listings, which give the row the same id.
        Dim strVoucher As String = Browser.IdIn(objBrowser.Row("GridView1", "V-OK"), "TBdgVoucherNo")
        Assert.Equal({"作業完成。"}, TickAndClick(objBrowser, "FrmVoucherNo.aspx", "btnSave", Fields("ddlAceKind", "01", strVoucher, "VN-001"), "V-OK").Alerts())
        ' Listing again shows the stored number.
        Assert.Equal("VN-001", objBrowser.Open("FrmVoucherNo.aspx").Submit(Fields("ddlAceKind", "01"), "btnList").Text(strVoucher))

        ' With a voucher, V-OK counts under voucher flag 1 of the check page and not under 0.
        Assert.Contains("V-OK", Listed(objBrowser, "FrmRemitDataCheck.aspx", Fields("ddlVoucherFlag", "1")))
        Assert.DoesNotContain("V-OK", Listed(objBrowser, "FrmRemitDataCheck.aspx", Fields("ddlVoucherFlag", "0")))
        ' A checked batch with a voucher can no longer be unchecked.
        TickAndClick(objBrowser, "FrmRemitDataCheck.aspx", "btnCheckData", Nothing, "V-OK")
        objBrowser.Open("FrmRemitDataCheck.aspx?showCancelBtn=1&aceCheckFlag=1").Submit(parButton:="btnList")
        Assert.Equal("已開立傳票，故無法取銷資料檢核。", SelectBox(objBrowser, "V-OK").ParentElement.GetAttribute("title"))
    End Sub

    <Fact>
    Public Sub StoresTheRemittanceFlagAndDateOfCheckedBatchesWithAVoucher()
        ' Month 10 is shared with the check test, so the remit-date list below is filtered to M-
        ' batches.
        Dim objBrowser As New Browser(10)
        AddApprovedBatch(objBrowser, "M-1", "115/10/05")
        AddApprovedBatch(objBrowser, "M-2", "115/10/06")
        TickAndClick(objBrowser, "FrmRemitDataCheck.aspx", "btnCheckData", Nothing, "M-1", "M-2")
        objBrowser.Open("FrmVoucherNo.aspx").Submit(Fields("ddlAceKind", "01"), "btnList")
        ' Both batches are checked, but only M-1 gets a voucher.
        TickAndClick(objBrowser, "FrmVoucherNo.aspx", "btnSave", Fields("ddlAceKind", "01", Browser.IdIn(objBrowser.Row("GridView1", "M-1"), "TBdgVoucherNo"), "VN-M1"), "M-1")
        ' Only M-1 is listed, the one batch here that is both checked and given a voucher.
        Assert.Equal({"M-1"}, Listed(objBrowser, "FrmRemitDate.aspx", Nothing).Where(Function(s) s.StartsWith("M-")))

        Dim Remit = Function(strTicked As String, strDate As String) As Browser
                        ' Each call lists the page afresh and posts M-1's remit box and date with
                        ' Save; Nothing leaves the box unticked.
                        Dim objRow = objBrowser.Open("FrmRemitDate.aspx").Submit(parButton:="btnList").Row("GridView1", "M-1")
                        Return objBrowser.Submit(Fields(Browser.IdIn(objRow, "ctl_AceTransferFlag"), strTicked, Browser.IdIn(objRow, "ctl_AceTransferDate"), strDate), "btnSave")
                    End Function
        Dim RemitDate = Function() objBrowser.Text(Browser.IdIn(objBrowser.Row("GridView1", "M-1"), "ctl_AceTransferDate"))
        Remit("on", "1150105")
        ' A ticked box with a date stores that date.
        Assert.Equal("1150105", RemitDate())
        Remit(Nothing, "1150105")
        ' Unticking clears the date.
        Assert.Equal("", RemitDate())
        Remit("on", "")
        ' When the box is ticked with no date, today is stored as the year less 1911 followed by
        ' MMdd, with no slashes.
        Assert.Equal((Today.Year - 1911) & Today.ToString("MMdd"), RemitDate())
    End Sub
End Class
