Imports Xunit

Imports System.Text.RegularExpressions

''' <summary>The steps through the pages that several tests take, as a user takes them.</summary>
Public Module Site
    Public Const MainField As String = "ucUCActPayeeMain_ctl_"
    Public Const DtlGrid As String = "ucUCActPayeeDtl_gvDtl"

    ''' <summary>Fields by id: pairs of id and value.</summary>
    Public Function Fields(ParamArray parPairs() As String) As Dictionary(Of String, String)
        Dim colFields As New Dictionary(Of String, String)
        For I As Integer = 0 To parPairs.Length - 1 Step 2
            colFields(parPairs(I)) = parPairs(I + 1)
        Next
        Return colFields
    End Function

    ''' <summary>The address that an element's onclick opens in a window (fnOpenActPayeeDtl('…') and the like).</summary>
    Public Function OpenedUrl(ByVal parBrowser As Browser, ByVal parId As String) As String
        Return Regex.Match(parBrowser.Document.GetElementById(parId).GetAttribute("onclick"), "\('([^']*)'").Groups(1).Value
    End Function

    ''' <summary>The __doPostBack target of a link.</summary>
    Public Function LinkTarget(ByVal parLink As AngleSharp.Dom.IElement) As String
        Return Regex.Match(parLink.GetAttribute("href"), "__doPostBack\('([^']*)'").Groups(1).Value
    End Function

    ''' <summary>Saves a detail row in FrmActPayeeDtlEdit opened with parQuery, then runs the opener's postback of parButton.</summary>
    Public Sub SaveDetail(ByVal parBrowser As Browser, ByVal parQuery As String, ByVal parEmpCode As String, ByVal parMoney As String, Optional ByVal parButton As String = Nothing)
        Dim objWindow As Browser = parBrowser.Popup("FrmActPayeeDtlEdit.aspx?" & parQuery).Submit(
            Fields("UCActPayeeDtlEdit1_ctl_acnEmpCode", parEmpCode, "UCActPayeeDtlEdit1_ctl_acnMoney", parMoney), "UCActPayeeDtlEdit1_btnSave")
        Assert.Contains("window.close()", objWindow.Document.DocumentElement.OuterHtml)
        parBrowser.Submit(parButton:=parButton)
    End Sub

    ''' <summary>
    ''' On FrmActPayee: BtnAdd, a detail row for each "employee=money" (btnAddDtl), the batch's fields
    ''' and Save; the browser stays on the page that Save returns.
    ''' </summary>
    Public Function FillBatch(ByVal parBrowser As Browser, ByVal parWordNum As String, ByVal parSDate As String, ParamArray parDetails() As String) As Browser
        parBrowser.Submit(parButton:="BtnAdd")
        For Each strDetail As String In parDetails
            SaveDetail(parBrowser, OpenedUrl(parBrowser, "btnAddDtl"), strDetail.Split("="c)(0), strDetail.Split("="c)(1), "btnAddDtl")
        Next
        Return parBrowser.Submit(Fields(MainField & "AceWordNum", parWordNum, MainField & "AceSDate", parSDate, MainField & "AceEDate", parSDate,
                                        MainField & "AceKind", "01", MainField & "AceMemo", "測試"), "BtnSave")
    End Function

    ''' <summary>Opens FrmActPayee (with parQuery) and adds a batch there, as FillBatch.</summary>
    Public Function AddBatch(ByVal parBrowser As Browser, ByVal parWordNum As String, ByVal parSDate As String, ParamArray parDetails() As String) As Browser
        parBrowser.Open("FrmActPayee.aspx")
        Return FillBatch(parBrowser, parWordNum, parSDate, parDetails)
    End Function

    ''' <summary>Selects the batch parWordNum in the grid of FrmActPayee (its select link; the selected row shows V).</summary>
    Public Function SelectBatch(ByVal parBrowser As Browser, ByVal parWordNum As String) As Browser
        Dim objLink = parBrowser.Row("DataGrid1", parWordNum).QuerySelector("a")
        Return If(objLink Is Nothing, parBrowser, parBrowser.PostBack(LinkTarget(objLink)))
    End Function

    ''' <summary>The batch numbers in the grid of FrmActPayee, top to bottom.</summary>
    Public Function GridWordNums(ByVal parBrowser As Browser) As List(Of String)
        Return parBrowser.Document.GetElementById("DataGrid1").QuerySelectorAll("tr").Where(Function(r) r.QuerySelector("[id*='ctl_AceNo']") IsNot Nothing).
            Select(Function(r) r.Children(3).TextContent.Trim).ToList()
    End Function
End Module
