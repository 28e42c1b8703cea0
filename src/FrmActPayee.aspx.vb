Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports MySessionTools
Imports MyWebTools
Imports MyCoreTools
Imports MyTools
Imports MyDBTools
Imports MyExtensionsTools
Imports MyEnumTools

Imports DB.ActPayee.DAT
Imports DB.ActPayee.DAT.DataModule



''' <summary>FrmActPayee</summary>
Partial Public Class FrmActPayee
    Inherits MyBasePage
    ''' <summary>
    ''' Read from the session on every Load, so it is never stale between postbacks. LoadGrid1Data
    ''' and AccPassProcess use it as the year, and SetAllCtrlVariable passes it to both user
    ''' controls as their AceYear.
    ''' </summary>
    Private intDefYear As Integer   '--頁面開啟時的預設年度
    Private intDefMonth As Integer  '--頁面開啟時的預設月份
    ''' <summary>
    ''' Rebinding is deferred. BindGrid1Data and MoveToCurrentData only set DataSource and raise
    ''' this flag, and PreRender calls DataBind once and clears it. Several handlers in one request
    ''' can therefore change the source while the grid is bound only once.
    ''' </summary>
    Private BindFlag As Boolean = False '是否有需要重新GRID DataBind,2009/12/04 CHANGE
    Private strAceWordNum As String '--傳票號碼
    Private strLoadAddMe As String = "" '--暫時儲存起來是為了SHOW新增的那筆資料
    Private intAddAceYear As Integer '--暫時儲存起來是為了SHOW新增的那筆資料年度 
    ''' <summary>
    ''' A non-zero value, set by BtnSave_Click after a successful save, tells PreRender to find this
    ''' record with MoveToCurrentData and select it. The value lasts only for the current request,
    ''' because a new page instance starts it at 0.
    ''' </summary>
    Private intAddAceNo As Integer '--暫時儲存起來是為了SHOW新增的那筆資料號碼
    Dim objUCActPayeeMain As UC.UCActPayeeMain '----user control
    Dim objUCActPayeeDtl As UC.UCActPayeeDtl '----user control

    '-----------------------------------------------------------------------
    Private Sub FrmActPayee_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Me.CheckAuthentication = True
        Me.CheckSession = True
        Me.AddMetaNoCache = True
    End Sub

    '-----------------------------------------------------------------------
    Private Sub FrmActPayee_InitComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.InitComplete
        '  ' Put user code to initialize the page here
    End Sub

    '-----------------------------------------------------------------------
    Private Sub FrmActPayee_PreInit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreInit

    End Sub
    '-----------------------------------------------------------------------
    Protected Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
        ' The default year and month are reloaded on every request, including postbacks, because
        ' the fields do not survive between requests.
        intDefYear = MySessionTools.SessionManager.Default_Year
        intDefMonth = MySessionTools.SessionManager.Default_Month
        ' The typed references to the two user controls are rebuilt on each Load.
        ' SetAllCtrlVariable and the save, delete and pass paths all go through them.
        objUCActPayeeMain = DirectCast(ucUCActPayeeMain, UC.UCActPayeeMain)
        objUCActPayeeDtl = DirectCast(ucUCActPayeeDtl, UC.UCActPayeeDtl)
        '--Page Load 事件
        If (Not Page.IsPostBack) Then
            ' The month is set by index, not by value. The default month becomes the list
            ' position, and LoadGrid1Data then filters on the selected value when it is greater
            ' than 0.
            DDLSortMonth.SelectedIndex = intDefMonth '設定預設月份
            '----設定一些BUTTON ON CLICK邏輯----    

            BtnDelete.Attributes.Add("onclick", "if(confirm('是否確定刪除本筆資料?')) return confirm('確定要永久刪除本筆資料?'); else return false;")
            ' The search button opens a client dialog first. Its result comes back in
            ' ctl_WhereSql, which BtnSearch_Click and LoadGrid1Data read on the postback.
            BtnSearch.Attributes.Add("onclick", "fnCallSearchDialog();")
            ' The postback reference is added after DisableAfterSubmit so that the save postback
            ' is raised explicitly by script once that function has run.
            BtnSave.Attributes.Add("onclick", "DisableAfterSubmit();" & GetPostBackEventReference(BtnSave) & ";") '--

            '----設定一些BUTTON STATUS
            BtnSaveStatus() '----設定一些BUTTON STATUS

            '-----GRID BINDDATA------------
            BindGrid1Data() ' --GRID BINDDATA
        End If

        '-----另外存起來的一些值-----   
        SetAllCtrlVariable()
    End Sub
    '-----------------------------------------------------------------------
    Private Sub FrmActPayee_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Consumes the deferred bind requested by BindGrid1Data or MoveToCurrentData earlier in
        ' this request. The later branches depend on Items being filled from that bind.
        If (BindFlag = True) Then
            DataGrid1.DataBind()
            BindFlag = False
        End If


        ' The Search branch reloads with the filters set in BtnSearch_Click and binds at once. It
        ' does not wait for BindFlag, because it needs Items right away to pick the first match.
        If Me.PageAction = PageAction.Search Then   '查詢
            BindGrid1Data()
            Me.PageAction = PageAction.None    '執行完載入後,要重置回None
            DataGrid1.DataBind()
            If DataGrid1.Items.Count > 0 Then
                CheckGrid1IndexValide()
                Dim intAceYear As Integer = 0, intAceNo As Integer = 0
                ' Reads the year and number of the selected row, after the index has been clamped
                ' to the rows now on the page.
                GetGridPKVal(intAceYear, intAceNo)
                GetCurrentData(intAceNo)
                DataGrid1.Items(DataGrid1.SelectedIndex).Cells(0).Text = "V" '登入時以第一筆記錄為顯示資料
            Else
                '若是找不到資料就清空一些資料
                TxtClear()
            End If
        ElseIf Me.PageAction <> PageAction.Insert AndAlso Me.PageAction <> PageAction.Update Then
            If DataGrid1.Items.Count > 0 Then
                CheckGrid1IndexValide()
                ' A non-zero intAddAceNo means BtnSave_Click has just saved a record in this
                ' request. The grid is moved to that record instead of keeping the old selection.
                If (intAddAceNo <> 0) Then '看看是不是新增狀況
                    MoveToCurrentData(intAddAceNo)
                    ' MoveToCurrentData only sets DataSource, SelectedIndex and CurrentPageIndex.
                    ' Because the BindFlag check above has already run, it must be bound here for
                    ' the new page and selection to show.
                    DataGrid1.DataBind() '--BindFlag 已在上面處理過,新增的那筆要在這裡重新繫結才會被選到
                    intAddAceNo = 0
                Else
                    Dim intAceYear As Integer = 0, intAceNo As Integer = 0
                    GetGridPKVal(intAceYear, intAceNo)
                    GetCurrentData(intAceNo)
                End If
                ' The selected row's first cell is overwritten with "V" as the on-screen marker.
                ' It is done after every bind, because binding rebuilds the cells.
                DataGrid1.Items(DataGrid1.SelectedIndex).Cells(0).Text = "V" '登入時以第一筆記錄為顯示資料
            Else
                '若是找不到資料就清空一些資料
                TxtClear()
            End If
            ' Leaving the action at None lets the next plain postback take this reload branch
            ' again.
            Me.PageAction = PageAction.None    '執行完載入後,要重置回None
        Else
            ' During Insert or Update only the selection marker is redrawn. The user controls keep
            ' the record being edited.
            If DataGrid1.Items.Count > 0 Then
                CheckGrid1IndexValide()
                DataGrid1.Items(DataGrid1.SelectedIndex).Cells(0).Text = "V" '登入時以第一筆記錄為顯示資料
            End If
        End If

        '----- 
        SetAllCtrlVariable()
    End Sub
    '-----------------------------------------------------------------------------	
    Private Sub FrmActPayee_PreRenderComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRenderComplete
        ' Button states are recalculated only in browse state. In Insert and Update the states set
        ' by BtnAddStatus stay as they are.
        If Me.PageAction <> PageAction.Insert AndAlso Me.PageAction <> PageAction.Update Then
            ' Outside mode "2", an approved record (pass flag checked) locks Edit and Delete, and
            ' detail pass is always turned off. In mode "2" the states from BtnSaveStatus are
            ' kept.
            If objParamBox("mod") <> "2" Then
                If ctl_AcePassFlag.Checked Then
                    BtnEdit.Enabled = False
                    BtnDelete.Enabled = False
                Else
                    BtnEdit.Enabled = True
                    BtnDelete.Enabled = True
                End If
                btnDetailPass.Enabled = False
            End If

            ' Print is not touched while a detail pass is running, because btnDetailPass_Click has
            ' already disabled it.
            If Me.PageAction <> PageAction.Pass Then     'KEY
                If DataGrid1.Items.Count = 0 Then
                    BtnPrint.Disabled = True
                Else
                    BtnPrint.Disabled = False
                End If
            End If
        End If


        ' One query string is shared by the print, add-detail and two import dialogs. They all get
        ' the same year, record number, word number, temporary table name and session key that the
        ' server uses to find the temporary detail rows.
        Dim URL As String = ""
        URL += "workstatus=add"
        URL += "&aceYear=" & MySessionTools.SessionManager.Default_Year & "&aceNo=" & objUCActPayeeMain.AceNo & "&acewordnum=" & objUCActPayeeMain.AceWordNum & "&tablename=" & ctl_TableName.Value & "&SessionID=" & TBSessionID.Value
        BtnPrint.Attributes.Add("onclick", "fnCallReportMenu('" & URL & "');")
        btnAddDtl.Attributes.Add("onclick", "javascript:fnOpenActPayeeDtl('" & URL & "' );") '傳遞目前的集合,新增
        btnExcelImport.Attributes.Add("onclick", "javascript:fnOpenExcelImport('" & URL & "');")
        btnATDImport.Attributes.Add("onclick", "javascript:fnOpenATDImport('" & URL & "');")

        '------------------* End *------------------
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub GetGridPKVal(ByRef parAceYear As Integer, ByRef parAceNo As Integer)
        ' The outputs are zeroed first, so callers get 0/0 when the grid has no rows.
        parAceYear = 0
        parAceNo = 0
        CheckGrid1IndexValide()
        If DataGrid1.Items.Count > 0 Then
            ' Both keys are read from controls in the selected grid row. CInt throws if a
            ' control's value is not numeric.
            parAceYear = CInt(ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "ctl_AceYear")) '年度    
            parAceNo = CInt(ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "ctl_AceNo")) '編號 
        End If
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub BindGrid1Data()
        '----EDGRID-DATA--
        Dim SourceDt As DataTable = LoadGrid1Data(0) ' Load Data
        ' The count shown is for the whole filtered result, not for the current grid page.
        LBRecordCnt.Text = SourceDt.Rows.Count
        DataGrid1.DataSource = SourceDt
        BindFlag = True
        '----EDGRID-END---
    End Sub
    '-----------------------------------------------------------------------------
    Private Function LoadGrid1Data(Optional ByVal parAceNo As Integer = -1, Optional ByVal parAceWordNum As String = Nothing, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing) As DataTable

        ' Collects extra conditions, each beginning with "And". They are added after any search
        ' clauses in parWhereTxt and passed to GetSelectDT together with their parameters.
        Dim strSQL As String = ""


        Dim colParameter As New DBBaseTool.ParameterCollection
        '-----ADDSQL-----------------
        If parAceWordNum <> Nothing Then
            strSQL += " And aceWordNum=@parAceWordNum "
            colParameter.Add(actPayeeMain.TableDBParameter.aceWordNum(parAceWordNum))
        End If
        '--acePassFlag
        If DDLSortPassFlag.SelectedValue <> Nothing Then
            ' ISNULL makes unapproved rows with a null flag match the '0' filter value.
            strSQL += " AND ISNULL(acePassFlag,'0') =@parAcePassFlag"
            colParameter.Add(actPayeeMain.TableDBParameter.acePassFlag(InformationSecurityDefense.Defense_XSS.XSSHtmlEncode(DDLSortPassFlag.SelectedValue, 0)))
        End If
        '--acePassFlag-END

        If DDLSortMonth.SelectedValue > 0 Then
            ' Filters on the month of aceSDate only. The year is limited separately through the
            ' intDefYear argument.
            strSQL += " AND Month(aceSDate) =@parMonth"
            colParameter.Add(DBSQLTool.GetSqlParameter("@parMonth", InformationSecurityDefense.Defense_XSS.XSSHtmlEncode(DDLSortMonth.SelectedValue, 0), SqlDbType.SmallInt))
        End If

        ' Concatenating with "" turns a missing parameter into an empty string, so the aceKind
        ' filter is added only when the page parameter has a value.
        If (objParamBox("aceKind") & "") <> "" Then
            strSQL += " AND IsNull(aceKind, '') =@parAceKind"
            colParameter.Add(DBSQLTool.GetSqlParameter("@parAceKind", objParamBox("aceKind"), SqlDbType.VarChar))
        End If

        '-----ADDSQL-END-------------
        '--FrmSearch 的查詢欄位(欄位=值&…),值以參數帶入
        Dim colSearch As Specialized.NameValueCollection = System.Web.HttpUtility.ParseQueryString(ctl_WhereSql.Value)
        ' ctl_WhereSql is parsed as name=value pairs, and only these two names are used. For
        ' example "aceMemo=rent" adds " And aceMemo Like @parSearchaceMemo" with the value
        ' "%rent%", a contains match.
        For Each strField As String In {"aceWordNum", "aceMemo"}
            If colSearch(strField) <> Nothing Then
                parWhereTxt += " And " & strField & " Like @parSearch" & strField
                colParameter.Add(DBSQLTool.GetSqlParameter("@parSearch" & strField, "%" & InformationSecurityDefense.Defense_XSS.XSSHtmlEncode(colSearch(strField), 0) & "%", SqlDbType.NVarChar))
            End If
        Next
        ' The search clauses come first, then the fixed filters. Every piece starts with And, so
        ' the data layer receives one chain of conditions.
        parWhereTxt += strSQL

        ' Sort order comes from the argument first, then from the grid's column sort in
        ' ctl_OrderSql, and finally defaults to word number descending, newest first.
        If ((parOrderTxt & "") = "") Then parOrderTxt = ctl_OrderSql.Value
        If ((parOrderTxt & "") = "") Then parOrderTxt = " aceWordNum Desc "
        ' The year is fixed to intDefYear, and the record-number argument is 0, so every record of
        ' the year that matches the conditions is returned.
        Dim SourceDT As DataTable = DB.ActPayee.DAT.DAL.ActPayeeMain.GetSelectDT(intDefYear, 0, Nothing, parWhereTxt, parOrderTxt, colParameter, Nothing, Nothing, Nothing)
        Return SourceDT
    End Function
    '-----------------------------------------------------------------------------
    Private Sub DataGrid1_ItemCreated(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles DataGrid1.ItemCreated
        If (e.Item.ItemType = ListItemType.Pager) Then
            ' The pager row has one cell. Giving it a colspan of 10 stretches it across the data
            ' columns.
            CType(e.Item.Controls(0), TableCell).Attributes.Add("colspan", 10)
        End If
    End Sub
    '-----------------------------------------------------------------------------
    Protected Sub DataGrid1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemDataBound
        'Execute the following logic for Items and Alternating Items. 亦即資料Row
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
            ''---傳票號碼,日期, 顯示CELL
            Dim lbctl_AceSDate As Label = CType(ObjCtrlTool.FindCtrl(e.Item, "ctl_AceSDate"), Label)
            ' The stored date is HTML-decoded first, because the label text may arrive encoded,
            ' and is then rewritten by ExtenDate.ToMyChineseDate with a slash separator. Rows
            ' without the label are skipped.
            If Not lbctl_AceSDate Is Nothing Then lbctl_AceSDate.Text = ExtenDate.ToMyChineseDate(Server.HtmlDecode(lbctl_AceSDate.Text), EnumDate.DateSplitSymbol.Slash)
            '----傳票號碼,日期, 顯示CELL-END---------
        End If
    End Sub
    '-----------------------------------------------------------------------------
    Protected Sub DataGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid1.SelectedIndexChanged
    End Sub
    '-----------------------------------------------------------------------------
    Protected Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged
        ' Paging is ignored while editing or searching, so the selection under edit cannot move to
        ' another record.
        If Me.PageAction <> PageAction.Update AndAlso Me.PageAction <> PageAction.Insert AndAlso Me.PageAction <> PageAction.Search Then
            BindGrid1Data()
            DataGrid1.DataBind()
            ' The requested page is clamped to the last page. For example, with PageCount 3 and
            ' NewPageIndex 5, CurrentPageIndex becomes 2.
            If DataGrid1.PageCount - 1 >= e.NewPageIndex Then
                DataGrid1.CurrentPageIndex = e.NewPageIndex
            Else
                DataGrid1.CurrentPageIndex = DataGrid1.PageCount - 1
            End If
        End If
    End Sub
    '*******************************************************************************
    Private Sub DataGrid1_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DataGrid1.SortCommand
        Dim strSortExpression As String, strASCDESC As String, I As Integer
        '----排序---
        If ctl_OrderSql.Value = "" Then
            strSortExpression = e.SortExpression & " ASC"
            strASCDESC = "▲"
        Else
            ' IndexOf is a plain substring test on the stored order text. A sort expression that
            ' appears inside another column's text also counts as the current column.
            If ctl_OrderSql.Value.IndexOf(e.SortExpression) >= 0 Then
                If ctl_OrderSql.Value.IndexOf("ASC") > 0 Then
                    strSortExpression = e.SortExpression & " DESC"
                    strASCDESC = "▼"
                Else
                    strSortExpression = e.SortExpression & " ASC"
                    strASCDESC = "▲"
                End If
            Else
                strSortExpression = e.SortExpression & " ASC"
                strASCDESC = "▲"
            End If
        End If
        '--先把所有的ASC,DESC全部拿掉----
        For I = 0 To DataGrid1.Columns.Count - 1
            DataGrid1.Columns(I).HeaderText = Replace(DataGrid1.Columns(I).HeaderText, "▼", "")
            DataGrid1.Columns(I).HeaderText = Replace(DataGrid1.Columns(I).HeaderText, "▲", "")
            If DataGrid1.Columns(I).SortExpression = e.SortExpression Then
                DataGrid1.Columns(I).HeaderText += strASCDESC
            End If
        Next
        '----排序-END--- 
        ctl_OrderSql.Value = strSortExpression
        BindGrid1Data()
    End Sub
    '--------------------------------------------------------------------------------------------------------
    Private Sub GetCurrentIndex()
        ' The page and row in use when editing starts are saved in ViewState.
        ViewState("intPageNo") = DataGrid1.CurrentPageIndex
        ViewState("intRecNo") = DataGrid1.SelectedIndex
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub ClearGrid1Index()
        With Me.DataGrid1
            ' Going back to the first page with no selection lets CheckGrid1IndexValide pick row 0
            ' in PreRender after the rebind.
            .CurrentPageIndex = 0
            .SelectedIndex = -1
        End With
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub DisableGrid1LinkBtn()
        With Me.DataGrid1
            Dim I As Integer
            Dim bStatus As Boolean = False
            '-------------
            If Me.PageAction <> PageAction.Insert AndAlso Me.PageAction <> PageAction.Update AndAlso Me.PageAction <> PageAction.Search Then
                bStatus = True
            Else
                bStatus = False
            End If
            '-------------
            For I = 0 To .Items.Count - 1
                ' Assumes the first control of each row's first cell is a LinkButton. Any other
                ' control type would make the cast throw.
                CType(.Items(I).Cells(0).Controls(0), LinkButton).Enabled = bStatus
            Next
        End With
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub DisableGrid1Caption(ByVal parStatus As Boolean, Optional ByVal parBColIndex As Integer = 1)
        Dim I As Integer
        With Me.DataGrid1
            ' Walks the cells of the grid table's second row, starting at parBColIndex, and
            ' disables each cell's first control as a LinkButton. Cells where that cast fails are
            ' skipped by the empty Catch.
            With .Controls(0).Controls(1)
                For I = parBColIndex To .Controls.Count - 1
                    Try
                        CType(.Controls(I).Controls(0), LinkButton).Enabled = False
                    Catch ex As Exception
                    End Try
                Next
            End With
        End With
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub CheckGrid1IndexValide()
        With DataGrid1
            ' Clamps SelectedIndex to the rows on the current page. For example, with 4 items 7
            ' becomes 3 and -1 becomes 0. With 0 items it becomes -1, so callers check Items.Count
            ' before indexing.
            If .SelectedIndex > .Items.Count - 1 Then
                .SelectedIndex = .Items.Count - 1
            ElseIf .SelectedIndex < 0 Then
                .SelectedIndex = 0
            End If
        End With
    End Sub
    '-----------------------------------------------------------------
    Private Sub BtnAddStatus()
        '----設定一些BUTTON STATUS
        BtnAdd.Enabled = False
        ' Edit state: Save and Cancel are on, and everything that would change the record or the
        ' grid selection is off.
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False
        BtnSave.Enabled = True
        BtnCancel.Enabled = True
        BtnSearch.Enabled = False
        BtnPrint.Disabled = True '---KEY
        btnDetailPass.Enabled = False
        BtnPrint.Disabled = True '---KEY

        ' The page may not contain BtnPayDtlData, so it is looked up and disabled only when it
        ' exists.
        Dim btnPayDtlData As HtmlControls.HtmlInputButton = CType(Page.FindControl("BtnPayDtlData"), HtmlControls.HtmlInputButton) '----
        If Not btnPayDtlData Is Nothing Then
            btnPayDtlData.Disabled = True
        End If


        ' Only in mode "2" can the approval flag and date be changed while editing. If
        ' Get_AutoPassByModify is set, the flag is pre-checked when editing starts.
        If objParamBox.Get_Mode = "2" Then  '修改
            ctl_AcePassFlag.Enabled = True
            If objParamBox.Get_AutoPassByModify = True Then ctl_AcePassFlag.Checked = True
            ctl_AcePassDate.Enabled = True
        ElseIf objParamBox.Get_Mode = "3" Then  '審查
            ctl_AcePassFlag.Enabled = False
            ctl_AcePassDate.Enabled = False
        ElseIf objParamBox.Get_Mode = "5" Then  '繳款書
            ctl_AcePassFlag.Enabled = False
            ctl_AcePassDate.Enabled = False
        Else
            ctl_AcePassFlag.Enabled = False
            ctl_AcePassDate.Enabled = False
        End If
        '---匯入按鈕---
        btnAddDtl.Enabled = True
        ' The detail add and import buttons are available only while a record is being edited.
        btnATDImport.Enabled = True
        btnExcelImport.Enabled = True        

        ' The filters and the quick search are locked so the grid's rows do not change under the
        ' record being edited.
        DDLSortMonth.Enabled = False '---KEY
        DDLSortPassFlag.Enabled = False
        TBSearchSql.Enabled = False '---KEY
        DisableGrid1Caption(False, 2) '---關掉CAPTION

        ' The grid position is saved in ViewState as editing begins.
        GetCurrentIndex()
    End Sub
    '-----------------------------------------------------------------
    Private Sub BtnSaveStatus()
        '----設定一些BUTTON STATUS
        BtnAdd.Enabled = True
        ' Browse state: the reverse of BtnAddStatus. It also ends any detail pass by clearing
        ' ctl_DtlPassFlag and the detail control's DtlPass.
        BtnEdit.Enabled = True
        BtnDelete.Enabled = True
        BtnSave.Enabled = False
        BtnCancel.Enabled = False
        BtnSearch.Enabled = True
        BtnPrint.Disabled = False
        btnDetailPass.Enabled = True
        BtnPrint.Disabled = False '---KEY
        ctl_DtlPassFlag.Value = "" '--明細退件結束
        objUCActPayeeDtl.DtlPass = False

        If objParamBox.Get_Mode = "2" Then  '修改
            ' AutoPostBack is switched on only in mode "2", so clicking the checkbox posts back
            ' and ctl_AcePassFlag_CheckedChanged can save the approval at once.
            ctl_AcePassFlag.Enabled = True '----承辦人審核
            ctl_AcePassFlag.AutoPostBack = True '---KEY***
            ctl_AcePassDate.Enabled = True '----審核日期
        ElseIf objParamBox.Get_Mode = "3" Then  '審查
            ctl_AcePassFlag.Enabled = False
            ctl_AcePassDate.Enabled = False
        ElseIf objParamBox.Get_Mode = "5" Then  '繳款書
            ctl_AcePassFlag.Enabled = False
            ctl_AcePassDate.Enabled = False
        Else
            ctl_AcePassFlag.Enabled = False
            ctl_AcePassDate.Enabled = False
        End If
        '---匯入按鈕---
        btnAddDtl.Enabled = False
        ' The detail add and import buttons are turned off again in browse state, because they
        ' work on the temporary table of a record being edited.
        btnATDImport.Enabled = False
        btnExcelImport.Enabled = False
        DDLSortMonth.Enabled = True '---KEY
        DDLSortPassFlag.Enabled = True '---KEY
        TBSearchSql.Enabled = True

    End Sub
    '-----------------------------------------------------------------
    Private Sub TxtClear(Optional ByVal parReSetFlag As Boolean = False)
    End Sub
    '-----------------------------------------------------------------
    Private Sub ClearMasterData()
    End Sub
    '-----------------------------------------------------------------
    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        ' Create is temporary. SetAllCtrlVariable at the end of this handler clears the user
        ' controls for a new record and then turns Create into Insert, which BtnSave_Click
        ' expects.
        Me.PageAction = PageAction.Create
        ctl_AcePassFlag.Checked = False '--新增的批次尚未審核,不沿用上一筆的審核狀態
        BtnAddStatus()
        ' A new GUID becomes the key for this edit session's Session entry and temporary detail
        ' rows, so data left from an earlier edit is not picked up.
        TBSessionID.Value = System.Guid.NewGuid.ToString() '--清掉前一頁
        CheckTableName()
        ' Both temporary-detail deletes use the table name set just above by CheckTableName, so
        ' they never run against an empty name.
        ActPayeeDtlTemp.DeleteSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁  
        ActPayeeDtlTemp.DeleteUnSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁  
        SetAllCtrlVariable()
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub BtnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEdit.Click
        With Me.DataGrid1
            If .Items.Count > 0 Then  '--有資料才做
                If (.SelectedIndex < 0) Or (.SelectedIndex > .Items.Count - 1) Then
                    MyWebTools.WebMsgBox.Show("請點選一筆資料。")
                Else
                    Dim strErrCheck As String = "OK"
                    If strErrCheck <> "OK" Then '--檢查所選擇的資料是否能修改
                        MyWebTools.WebMsgBox.Show(strErrCheck)
                    Else
                        BtnAddStatus()
                        DisableGrid1LinkBtn()
                        ' The record number is read from the selected row before PageAction
                        ' changes. ToMyInteger is used here, not CInt.
                        Dim intAceNo As Integer = ExtenNum.ToMyInteger((ObjCtrlTool.GetCtrlVal(.Items(.SelectedIndex), "ctl_AceNo")).ToString) '編號 
                        Me.PageAction = PageAction.Modify
                        TBSessionID.Value = System.Guid.NewGuid.ToString() '--清掉前一頁
                        CheckTableName()
                        ActPayeeDtlTemp.DeleteSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁 
                        ActPayeeDtlTemp.DeleteUnSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁  
                        ' The record's saved details are copied into the temporary table. The
                        ' detail control edits that copy, and UpdateEditData writes it back.
                        actPayeeFun.SaveActPayeeDtlToTempTable(ctl_TableName.Value, MySessionTools.SessionManager.Default_Year, intAceNo, Nothing, Nothing) ' --搬資料 
                        SetAllCtrlVariable()
                    End If
                End If
            Else
                MyWebTools.WebMsgBox.Show("請點選一筆資料。")
            End If
        End With
    End Sub
    '----------------------------------------------------------------
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Cancel is neither Insert nor Update, so PreRender takes the reload branch and shows the
        ' selected record again from the database.
        Me.PageAction = PageAction.Cancel
        DisableGrid1LinkBtn()
        BindGrid1Data()
        BtnSaveStatus()
        ' The Session entry keyed by the edit GUID is released before the temporary detail rows
        ' are deleted.
        ClearSession() '---清SESSION
        CheckTableName()
        ActPayeeDtlTemp.DeleteSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁   
        ActPayeeDtlTemp.DeleteUnSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁  
    End Sub
    '---------------------------------------------------------------------
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        CheckTableName()
        ' A value of "1" means btnDetailPass_Click started a detail pass. Save then runs
        ' AccPassProcess with the detail rows, which also marks the record approved, recounts the
        ' totals, and skips the normal save.
        If ctl_DtlPassFlag.Value = "1" Then
            Dim objDT As DataTable = objUCActPayeeDtl.DataSource
            AccPassProcess(objDT)
            ActPayeeFun.UpdteActPayeeMainDataCntAndMoney(MySessionTools.SessionManager.Default_Year, objUCActPayeeMain.AceNo, Nothing, Nothing)
            '--刪除暫存檔
            ActPayeeDtlTemp.DeleteSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁   
            ActPayeeDtlTemp.DeleteUnSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁  
            '---設定一些BUTTON STATUS
            BtnSaveStatus()
            '----設定一些BUTTON STATUS
        Else
            DisableGrid1LinkBtn()
            ' Normal save: the input is checked first, and the record is written only when the
            ' result is "OK"; otherwise the message is shown and edit state stays as it is.
            Dim strErrCheck As String = CheckAllInputData()
            If strErrCheck = "OK" Then '資料OK
                If Me.PageAction = PageAction.Update Then   'KEY
                    ' On "N" the handler exits with the page still in Insert or Update, so the
                    ' user can fix the data and save again. The error was already shown by
                    ' UpdateEditData.
                    If UpdateEditData() = "N" Then Exit Sub
                    strLoadAddMe = objUCActPayeeMain.AceWordNum
                    intAddAceYear = objUCActPayeeMain.AceYear
                    ' The saved number is kept so that PreRender moves the grid to this record
                    ' after rebinding.
                    intAddAceNo = objUCActPayeeMain.AceNo
                ElseIf Me.PageAction = PageAction.Insert Then   'KEY
                    If UpdateAddData() = "N" Then Exit Sub
                    strLoadAddMe = objUCActPayeeMain.AceWordNum
                    intAddAceYear = objUCActPayeeMain.AceYear
                    intAddAceNo = objUCActPayeeMain.AceNo
                    ' After an insert the grid position is reset, because the new record's page is
                    ' not known until MoveToCurrentData finds it.
                    ClearGrid1Index()
                End If
                '--刪除暫存檔
                ActPayeeDtlTemp.DeleteSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁   
                ActPayeeDtlTemp.DeleteUnSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁  
                '--刪除暫存檔
                Me.PageAction = PageAction.Save
                BindGrid1Data()
                '---設定一些BUTTON STATUS
                BtnSaveStatus()
                '----設定一些BUTTON STATUS
                ClearSession() '--清除SESSION
            Else
                MyWebTools.WebMsgBox.Show(strErrCheck) '資料不OK
            End If
        End If
    End Sub
    '---------------------------------------------------------------
    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        With Me.DataGrid1
            If .Items.Count > 0 Then   '--有資料才做
                Dim strErrCheck As String = "OK"
                If strErrCheck <> "OK" Then '--檢查所選擇的資料是否能修改
                    MyWebTools.WebMsgBox.Show(strErrCheck)
                Else
                    UpdateDeleteData()
                    ' Items.Count is still the count of the page before the delete. If the only
                    ' row on a later page is deleted, the grid steps back one page so it does not
                    ' land on an empty page.
                    If .CurrentPageIndex <> 0 And .Items.Count = 1 Then '再查詢一次資料
                        .CurrentPageIndex -= 1
                    End If
                    BindGrid1Data()
                End If
            Else
                MyWebTools.WebMsgBox.Show("無資料可刪除")
            End If
        End With
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        If ctl_WhereSql.Value <> "" Then
            ' When a dialog search is given, the month goes to the first item and the pass filter
            ' to the last item, so those filters do not hide the search results.
            DDLSortMonth.SelectedIndex = 0
            DDLSortPassFlag.SelectedIndex = DDLSortPassFlag.Items.Count - 1
        End If

        ' The reload is done in PreRender's Search branch, which selects the first match and fills
        ' in the approval fields.
        Me.PageAction = PageAction.Search
        ClearGrid1Index()
    End Sub
    '---------------------------------------------------------------
    Protected Sub btnDetailPass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetailPass.Click
        ' Nothing can be passed without a row, because the record number below is read from the
        ' selected grid row.
        If DataGrid1.Items.Count = 0 Then MyWebTools.WebMsgBox.Show("請點選一筆資料。") : Exit Sub '--有資料才做
        ' This flag tells BtnSave_Click to take the detail pass path instead of the normal save.
        ctl_DtlPassFlag.Value = "1"
        BtnAdd.Enabled = False
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False
        BtnPrint.Disabled = True
        BtnSave.Enabled = True
        BtnCancel.Enabled = True
        btnDetailPass.Enabled = False
        ctl_AcePassDate.Enabled = False

        '0 複製資料到暫存檔
        Dim intAceNo As Integer = ExtenNum.ToMyInteger((ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "ctl_AceNo")).ToString) '編號
        CheckTableName()
        TBSessionID.Value = System.Guid.NewGuid.ToString() '--清掉前一頁
        ActPayeeDtlTemp.DeleteSelectData(ctl_TableName.Value, Nothing, Nothing) '--清掉前一頁 
        ' The selected record's details are copied into the temporary table under the new GUID, so
        ' the detail control shows them in pass mode.
        actPayeeFun.SaveActPayeeDtlToTempTable(ctl_TableName.Value, MySessionTools.SessionManager.Default_Year, intAceNo, Nothing, Nothing) ' --搬資料 

        '---------------------------------------------
        objUCActPayeeDtl.DtlPass = True '--KEY 
        objUCActPayeeDtl.EditDtlPassData()
        ' Pass stays in effect until save or cancel. PreRenderComplete leaves Print alone, and
        ' SetAllCtrlVariable calls EditDtlPassData again on every postback.
        Me.PageAction = PageAction.Pass
        SetAllCtrlVariable()
    End Sub
    '-----------------------------------------------------------
    Private Sub CheckTableName()
        ' Blank falls back to a fixed temporary table, so every temporary-detail call has a table
        ' name.
        If ctl_TableName.Value.Trim = "" Then ctl_TableName.Value = "ZTempActPayeeDtl" 'KEY
    End Sub
    '*********************************************
    Private Sub ClearSession()
        ' Clears the Session entry keyed by the edit GUID, then forgets the key. A blank key
        ' clears nothing.
        If Not TBSessionID.Value = "" Then Me.Session(TBSessionID.Value) = Nothing
        TBSessionID.Value = ""
    End Sub
    '-----------------------------------------------------------------------------
    Private Function CheckAllInputData()
        Dim strErrCHK As String = "OK"
        If strErrCHK = "" Then strErrCHK = "OK"
        Return strErrCHK
    End Function
    '-----------------------------------------------------------------------------
    Private Sub UpdateDeleteData()
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim objTrans As SqlTransaction = Nothing
        ' CheckConnection returns True when it opened a new connection and transaction. Only then
        ' does this method commit, roll back and close.
        Dim bolStartTrans As Boolean = DBSQLTool.CheckConnection(objCmd, objTrans, objConn)
        Try
            Dim intAceNo As Integer = ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "ctl_AceNo") '編號 
            '-----------------------------------------------------------------------------------
            objUCActPayeeDtl.DeleteData(objTrans)
            ' Details are deleted before the main record, in the same transaction, so a failure in
            ' either rolls back both.
            objUCActPayeeMain.DeleteData(objTrans)
            '------------------------------------------------------------------------------------
            If bolStartTrans Then objTrans.Commit()
        Catch ex As Exception
            If bolStartTrans Then objTrans.Rollback() : MyWebTools.WebMsgBox.Show(ex.Message)
            ' The exception is rethrown after the rollback, so BtnDelete_Click stops before
            ' rebinding the grid.
            Throw ex
        Finally
            If bolStartTrans Then DBSQLTool.CloseCn(objConn, objCmd, objTrans)
        End Try
    End Sub
    '-----------------------------------------------------------------------------
    Private Function UpdateEditData() As String
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim objTrans As SqlTransaction = Nothing
        Dim bolStartTrans As Boolean = DBSQLTool.CheckConnection(objCmd, objTrans, objConn)
        Dim strRtn As String
        Try
            Dim intAceNo As Integer = ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "ctl_AceNo") '編號 
            '---------------------------------------------
            With objUCActPayeeDtl
                .AceYear = MySessionTools.SessionManager.Default_Year
                ' The detail control is given the number of the selected grid row. The user cannot
                ' change the row during Update, because row selection is disabled.
                .AceNo = intAceNo '--KEY
                '-----------------------------
                .SaveData(objTrans)
            End With
            '----------------------------------------------
            With objUCActPayeeMain
                .AceYear = MySessionTools.SessionManager.Default_Year
                '-----------------------------
                .SaveData(objTrans)
            End With
            '以上都是固定的----------------------------------------------
            ActPayeeFun.UpdteActPayeeMainDataCntAndMoney(MySessionTools.SessionManager.Default_Year, objUCActPayeeMain.AceNo, objConn, objTrans) '更新主檔筆數,金額
            ' The totals and department data are recalculated from the saved details inside the
            ' same transaction, so the main record's count and money match its rows.
            ActPayeeFun.UpdateActPayeeDtlDepartData(MySessionTools.SessionManager.Default_Year, objUCActPayeeMain.AceNo, objConn, objTrans) '更新明細檔的系所別
            ActPayeeFun.UpdteActPayeeMainDataCntAndMoney(MySessionTools.SessionManager.Default_Year, objUCActPayeeMain.AceNo, objConn, objTrans) '更新主檔筆數,金額
            If bolStartTrans Then objTrans.Commit()
            ' The approval flag is written after the commit, through a separate connection that
            ' AccPassProcess opens itself.
            AccPassProcess()
            strRtn = "Y"
        Catch ex As Exception
            If bolStartTrans Then objTrans.Rollback() : MyWebTools.WebMsgBox.Show(ex.Message)
            ' Returns "N" instead of throwing, so BtnSave_Click can stay in edit state.
            strRtn = "N"
        Finally
            If bolStartTrans Then DBSQLTool.CloseCn(objConn, objCmd, objTrans)
        End Try
        Return strRtn
    End Function
    '----------------------------------------------------------------------------
    Private Function UpdateAddData() As String
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim objTrans As SqlTransaction = Nothing
        Dim bolStartTrans As Boolean = DBSQLTool.CheckConnection(objCmd, objTrans, objConn)
        Dim strRtn As String
        Try
            '---------------------------------------------
            With objUCActPayeeDtl
                .AceYear = MySessionTools.SessionManager.Default_Year
                ' The details take the main control's AceNo as it is before the main SaveData
                ' runs.
                .AceNo = objUCActPayeeMain.AceNo '--KEY
                '-----------------------------
                .SaveData(objTrans)
            End With
            '----------------------------------------------
            With objUCActPayeeMain
                '-----------------------------
                .SaveData(objTrans)
            End With
            '以上都是固定的----------------------------------------------
            ActPayeeFun.UpdteActPayeeMainDataCntAndMoney(MySessionTools.SessionManager.Default_Year, objUCActPayeeMain.AceNo, objConn, objTrans) '更新主檔筆數,金額
            ActPayeeFun.UpdateActPayeeDtlDepartData(MySessionTools.SessionManager.Default_Year, objUCActPayeeMain.AceNo, objConn, objTrans) '更新明細檔的系所別
            ' The count and money are recomputed from the saved details, as in UpdateEditData.
            ActPayeeFun.UpdteActPayeeMainDataCntAndMoney(MySessionTools.SessionManager.Default_Year, objUCActPayeeMain.AceNo, objConn, objTrans) '更新主檔筆數,金額
            If bolStartTrans Then objTrans.Commit()
            ' The approval state is saved after the commit, as in UpdateEditData.
            AccPassProcess()
            strRtn = "Y"
        Catch ex As Exception
            If bolStartTrans Then objTrans.Rollback() : MyWebTools.WebMsgBox.Show(ex.Message)
            strRtn = "N"
        Finally
            If bolStartTrans Then DBSQLTool.CloseCn(objConn, objCmd, objTrans)
        End Try
        Return strRtn
    End Function

    '------*****************************************-----
    Private Sub SetAllCtrlVariable()  '將相關參數全部存成主鍵
        Dim intAceYear As Integer = 0
        Dim intAceNo As Integer = 0
        If DataGrid1.Items.Count > 0 Then
            intAceNo = ExtenNum.ToMyInteger((ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "ctl_AceNo")).ToString) '編號
        End If

        ' The key depends on the action. Create uses number 0 for a blank new record, Insert and
        ' Update keep the number already in the main control, and every other action uses the
        ' selected grid row.
        If Me.PageAction = PageAction.Create Then
            intAceYear = MySessionTools.SessionManager.Default_Year
            intAceNo = 0
        ElseIf Me.PageAction = PageAction.Insert OrElse Me.PageAction = PageAction.Update Then
            intAceYear = MySessionTools.SessionManager.Default_Year
            intAceNo = objUCActPayeeMain.AceNo
        Else
            GetGridPKVal(intAceYear, intAceNo)
        End If

        '有主鍵----------------
        '-----UserControl/Detail資料設定
        With objUCActPayeeMain
            '---CopyPage-------
            .PageParamsBox = objParamBox
            .PageAction = Me.PageAction
            '帶入主鍵 
            '----setPKVal
            .AceYear = intDefYear
            ' AceYear is always intDefYear, whatever year was read from the grid.
            .AceNo = intAceNo
            .AceKind = objParamBox("aceKind") & ""
            '----sePKVal-End
            If Me.PageAction = PageAction.Create Then  '若是新增,將值布為0 '設定新增時PK的值
                ' AddData and EditData run only on the request where Create or Modify was set.
                ' Those actions are turned into Insert and Update below, so later postbacks keep
                ' the user's input.
                .AddData()
            ElseIf Me.PageAction = PageAction.Modify Then ' 設定修改時PK的值  雖值設0,但初始化值為null，故需再清空  
                .EditData()
            End If
        End With
        ' ------資料設定
        With objUCActPayeeDtl
            '---CopyPage-------
            .PageParamsBox = objParamBox
            .PageAction = Me.PageAction
            ' 帶入主鍵 
            '----setPKVal
            .AceYear = intDefYear
            ' The detail control gets its number from the main control after the main control's
            ' setup above has run.
            .AceNo = objUCActPayeeMain.AceNo
            ' The GUID and table name point the detail control at this edit session's temporary
            ' rows.
            .SessionID = TBSessionID.Value
            .TableName = ctl_TableName.Value
            '----sePKVal-End
            If Me.PageAction = PageAction.Create Then  '若是新增,將值布為0 '設定新增時PK的值
                .AddData()
            ElseIf Me.PageAction = PageAction.Modify Then ' 設定修改時PK的值  雖值設0,但初始化值為null，故需再清空 
                .EditData()
            ElseIf Me.PageAction = PageAction.Pass Then
                .EditDtlPassData()
            End If
        End With

        '--- 存成主鍵        
        If Me.PageAction = PageAction.Create Then
            ' From now on Insert or Update marks an edit that is in progress, which PreRender,
            ' PreRenderComplete and BtnSave_Click all check.
            Me.PageAction = PageAction.Insert
        ElseIf Me.PageAction = PageAction.Modify Then
            Me.PageAction = PageAction.Update
        End If
    End Sub
    '-----------------------------------------------------------------------------------
    Private Sub GetCurrentData(Optional ByVal parAceNo As Integer = -1, Optional ByVal parAceWordNum As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)
        '-----------------------------------------------------------------------------------
        LoadPassData()

    End Sub
    '---------------------------------------------------------------------------------------------
    Private Sub MoveToCurrentData(Optional ByVal parAceNo As Integer = -1, Optional ByVal parAceWordNum As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing)
        Dim objSourceDt As New DataTable  '---新增項目時運用( 傳輸主明細資料用)
        ' The full filtered result is reloaded so the record can be located across all pages, not
        ' just the current one.
        objSourceDt = LoadGrid1Data(-1)
        Dim intFoundIndex As Integer = -1
        With objSourceDt '----SEARCH DATA---
            If .Rows.Count > 0 Then
                If parAceNo > 0 Then
                    ' The sorted DefaultView is used for the search and, through the table's
                    ' DataSource, for display as well, so the position found matches the grid
                    ' order.
                    objSourceDt.DefaultView.Sort = "aceNo Desc"
                    intFoundIndex = objSourceDt.DefaultView.Find(parAceNo)
                ElseIf parAceWordNum <> Nothing Then
                    objSourceDt.DefaultView.Sort = "aceWordNum Desc "  'aceWordNum
                    intFoundIndex = objSourceDt.DefaultView.Find(parAceWordNum)
                End If
            End If
        End With
        '----SEARCH DATA-END--- 
        If intFoundIndex <= -1 Then '--- NEED MESSAGE
            MyWebTools.WebMsgBox.Show("來源資料被過濾，無法移到該筆資料。")
        Else
            With DataGrid1
                .DataSource = objSourceDt
                ' The position is split into a page and a row. For example, with PageSize 10,
                ' index 23 gives page 2, row 3.
                .SelectedIndex = intFoundIndex Mod DataGrid1.PageSize
                .CurrentPageIndex = intFoundIndex \ DataGrid1.PageSize
                BindFlag = True
            End With
        End If
    End Sub
    '----------------------------------------------------------------------------------------------
    Private Sub ShowGridSelectData(ByVal parRow As DataRow)
    End Sub
    '--------------------------------------------------------------------------------
    Protected Sub TBSearchSql_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBSearchSql.TextChanged
        If Trim(TBSearchSql.Text) <> "" Then
            With Me.DataGrid1 ' --搬資料 第一段 
                ' Looks up an exact word number in the session's default year, so the filter lists
                ' can be set to match before moving to the record.
                Dim strSQL As String = " Select * From actPayeeMain Where aceYear=@parAceYear And aceWordNum=@parAceWordNum "
                Dim colParameter As New DBBaseTool.ParameterCollection
                colParameter.Add(DBSQLTool.GetSqlParameter("@parAceYear", MySessionTools.SessionManager.Default_Year, SqlDbType.SmallInt))
                colParameter.Add(DBSQLTool.GetSqlParameter("@parAceWordNum", TBSearchSql.Text.Trim(), SqlDbType.VarChar))
                Dim objSql As DataTable = DBSQLTool.GetDBTable(strSQL, colParameter)  '--搬資料 第二段  '--搜尋完所要的紀錄資訊後開始搬資料(連同滑鼠停留處資訊)
                If objSql.Rows.Count > 0 Then
                    '-----以下兩行要放最前面，因為改變下面兩DDL時，PAGEINDEXCHANG會自動觸發BindGrid1，若放在下面，會cause INDEX錯誤
                    DDLSortMonth.SelectedValue = IIf(objSql.Rows(0)("aceSDate") & "" <> "", Val(Format(objSql.Rows(0)("aceSDate"), "MM") & ""), 0)
                    DDLSortPassFlag.SelectedValue = Val(objSql.Rows(0)("acePassFlag") & "") '
                    MoveToCurrentData(-1, Trim(TBSearchSql.Text)) '原案號需重載資料 
                Else
                    MyWebTools.WebMsgBox.Show("找不到該筆資料")
                End If
            End With
        End If
        ' The box is always reset to its prompt text, whether or not the search found a record.
        TBSearchSql.Text = "尋找批號"
    End Sub
    '---------------------------------------------------------------------------------------------
    Private Sub LoadPassData()
        '審核FLAG
        '----FOR F9 fidlname in table------------------------
        Dim intAceNo As Integer = 0
        ' Reads the number of the selected grid row. With an empty grid the number stays 0.
        If DataGrid1.Items.Count > 0 Then
            intAceNo = ExtenNum.ToMyInteger((ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "ctl_AceNo")).ToString) '編號
        End If
        '--一定要重載資料，否則無法更新--
        Dim objSourceDt As DataTable = DB.ActPayee.DAT.DAL.ActPayeeMain.GetSelectDT(MySessionTools.SessionManager.Default_Year, intAceNo, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) '-----撈資料 
        If objSourceDt.Rows.Count > 0 Then
            ctl_AcePassDate.Text = ExtenDate.ToMyChineseDate(objSourceDt.Rows(0)("acePassDate").ToString, EnumDate.DateSplitSymbol.Slash)
            ctl_AcePassFlag.Checked = ExtenBoolean.ToMyBoolean(objSourceDt.Rows(0)("acePassFlag").ToString)
            ' The tooltip shows who approved the record and when, as time│user.
            ctl_AcePassFlag.ToolTip = objSourceDt.Rows(0)("acePassDTime") & "│" & objSourceDt.Rows(0)("acePassUser")  ' {日期時間│操作人員} 
        End If
        '---------------------------------------------------
    End Sub
    '--************************************************************************
    Protected Sub ctl_AcePassFlag_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctl_AcePassFlag.CheckedChanged
        ' The change is saved at once only in browse state. While editing, the flag is saved by
        ' AccPassProcess after the record is written.
        If Me.PageAction <> PageAction.Insert AndAlso Me.PageAction <> PageAction.Update Then
            '--顯示審核日期, 更新 
            With ctl_AcePassFlag '審核FLAG
                ' CheckedChanged also fires when another control posts back with a changed box.
                ' The event-target test limits saving to clicks on this checkbox.
                If .Enabled AndAlso (Request.Form("__EVENTTARGET") = .UniqueID) Then '寫法1 ：只能觸發一次，若再點效果就跑不出來
                    AccPassProcess()
                End If
            End With
        End If
    End Sub
    '--************************************************************************
    Private Sub AccPassProcess(Optional ByRef parDT As DataTable = Nothing, Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing)
        ' Callers that pass no connection get a new transaction here, which this method commits or
        ' rolls back itself. Callers that pass one keep control of it.
        Dim bolStartTrans As Boolean = DBSQLTool.CheckConnection(parSqlCm, parSqlTrans, parSqlCn)
        Try
            '----Parameters----
            Dim intAceYear As Integer = intDefYear
            Dim intAceNo As Integer = objUCActPayeeMain.AceNo
            Dim strAcePassDateW As String
            ' The approval time is stamped from the server clock in a fixed format.
            Dim strAcePassNowDT As String = Format(Now(), "yyyy/MM/dd HH:mm:ss") '----
            Dim strAcePassFlag As String = BooleanTool.BooleanToString(ctl_AcePassFlag.Checked)
            If parDT IsNot Nothing Then '---KEY REJECT PROCESS:表明是退件處理(會呼叫這動作只有明細檔)
                DB.ActPayee.DAT.actPayeeFun.UpdateActPayeeDtlAcnRejectFlag(parDT, parSqlCn, parSqlCm, parSqlTrans)
                ' The reject path always marks the main record approved, whatever the checkbox
                ' shows.
                strAcePassFlag = "1"
            End If
            '---KEY REJECT PROCESS-END
            If strAcePassFlag = "1" Then
                ' The date is converted to the Western form, and today is used when the box is
                ' blank. Clearing approval saves an empty date.
                strAcePassDateW = ExtenDate.ToMyWesternDate(ctl_AcePassDate.Text, EnumDate.DateSplitSymbol.Slash) '----
                If strAcePassDateW = "" Then strAcePassDateW = Now.Date.ToShortDateString  '沒有審核日期時以今天為審核日期
            Else
                strAcePassDateW = ""
            End If
            DB.ActPayee.DAT.actPayeeFun.UpdateActPayeeMainAcePassFlag(intAceYear, intAceNo, strAcePassFlag, strAcePassDateW, MySessionTools.SessionManager.Login_UserName, strAcePassNowDT, "", parSqlCn, parSqlCm, parSqlTrans)
            If bolStartTrans Then parSqlTrans.Commit()
        Catch ex As Exception
            ' With its own transaction, the error is shown and rolled back here. With a caller's
            ' transaction, the exception is rethrown so the caller can roll back.
            If bolStartTrans Then
                MyWebTools.WebMsgBox.Show(ex.Message)
                parSqlTrans.Rollback()
            Else
                Throw ex
            End If
        Finally
            If bolStartTrans Then
                parSqlCm.Dispose()
                DBSQLTool.CloseCn(parSqlCn)
            End If
        End Try
    End Sub
    '---------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------
    Private Sub UpdateUCActPayeeMain()
        ' The Session entry under the edit GUID holds the detail rows. When it is missing, the
        ' main control's totals are left unchanged.
        Dim objDT As DataTable = CType(Me.Session(TBSessionID.Value), DataTable)
        If Not objDT Is Nothing Then

            Dim intRowCount As Integer = 0
            Dim doubleAcnMoney As Double = 0
            For Each objRow As DataRow In objDT.Rows
                ' Val reads each amount, and a blank or non-numeric value counts as 0. For
                ' example, "100", "250.5" and "" give 350.5 over 3 rows.
                doubleAcnMoney += Val(objRow("acnMoney") & "")

            Next
            With objUCActPayeeMain
                .aceDataCnt = objDT.Rows.Count
                .aceMoney = doubleAcnMoney
            End With

        End If
    End Sub

    ''' <summary>
    ''' After an Excel import posts back, the main record's count and total are refreshed from the
    ''' Session rows.
    ''' </summary>
    Protected Sub btnExcelImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcelImport.Click
        UpdateUCActPayeeMain()
    End Sub

    ''' <summary>
    ''' Same refresh after detail rows are added through the dialog.
    ''' </summary>
    Protected Sub btnAddDtl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddDtl.Click
        UpdateUCActPayeeMain()
    End Sub

    ''' <summary>
    ''' Same refresh after the ATD import.
    ''' </summary>
    Protected Sub btnATDImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnATDImport.Click
        UpdateUCActPayeeMain()
    End Sub

    Protected Sub DDLSortPassFlag_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLSortPassFlag.SelectedIndexChanged
        ' Changing a filter resets paging and selection. PreRender then binds the new result and
        ' selects row 0.
        ClearGrid1Index()
        BindGrid1Data()
    End Sub

    Protected Sub DDLSortMonth_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDLSortMonth.SelectedIndexChanged
        ' Same reset as the pass filter, for a change of month.
        ClearGrid1Index()
        BindGrid1Data()
    End Sub
    '---------------------------------------------------------------------------------------------
    Private Sub SearchByAceWordNum()

    End Sub

End Class
