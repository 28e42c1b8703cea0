' Lists payee batches for the default year that have check flag '1' and a voucher number, and lets
' the user mark each as remitted or not remitted with a remittance date. Page_Load fills the
' fee-kind dropdown, locking it when a kind arrives in objParamBox, and presets the month.
' btnList_Click sends the filters through LoadGridData and binds the result. RowDataBound enables
' or disables each row's select checkbox. btnSave_Click walks the grid rows and, inside one
' transaction, calls UpdateRemitData only for rows whose transfer checkbox changed since binding,
' then commits and rebinds.
Imports MySessionTools.SessionManager
Imports System.Web.UI.WebControls

Partial Class FrmRemitDate
    Inherits MyCoreTools.MyBasePage

    Private Sub FrmRemitDate_Init(sender As Object, e As EventArgs) Handles Me.Init
        ' These flags are set during Init, before Load runs.
        Me.CheckAuthentication = True
        Me.CheckSession = True
        Me.AddMetaNoCache = True
    End Sub

    Private Sub FrmRemitDate_InitComplete(sender As Object, e As EventArgs) Handles Me.InitComplete 'Page回發時，Init 後載入繫結，處理因Binding後所致的問題

    End Sub

    Private Sub FrmRemitDate_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsPostBack = False Then
            LoadDDLAceKind()
            ' Appending "" turns a missing key (Nothing) into an empty string, so an absent kind
            ' leaves the dropdown editable.
            If objParamBox.Item("aceKind") & "" <> "" Then
                ddlAceKind.SelectedValue = objParamBox.Item("aceKind") & ""
                ddlAceKind.Enabled = False
            End If
            ' Default_Month must match one of ddlMonth's item values, or assigning SelectedValue
            ' raises an error.
            ddlMonth.SelectedValue = Default_Month
        End If
    End Sub

    Private Sub FrmRemitDate_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub

    Private Sub FrmRemitDate_PreRenderComplete(sender As Object, e As EventArgs) Handles Me.PreRenderComplete

    End Sub

    Private Function LoadGridData() As DataTable
        Dim strSqlWhere As String = ""
        Dim strSql As String
        Dim dbPmsList As New MyDBTools.DBBaseTool.ParameterCollection

        With dbPmsList
            .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceYear", Default_Year, SqlDbType.SmallInt))
            If ddlMonth.SelectedValue <> "0" Then
                strSqlWhere &= " And [月份]=@parAceMonth " & vbCrLf
                .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceMonth", ddlMonth.SelectedValue, SqlDbType.SmallInt))
            End If
            If tbAceWordNum.Text.Trim <> "" Then
                strSqlWhere &= " And [批號]=@parAceWordNum " & vbCrLf
                .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceWordNum", tbAceWordNum.Text.Trim, SqlDbType.VarChar))
            End If
            If ddlAceKind.SelectedValue <> "" Then
                strSqlWhere &= " And [費用種類代碼]=@parAceKind " & vbCrLf
                .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceKind", ddlAceKind.SelectedValue, SqlDbType.VarChar))
            End If
            strSqlWhere &= " And [檢核旗標]='1' " & vbCrLf '因為只有檢核成功，才可進行匯款更新作業
            ' IsNull treats a null voucher number as empty, so the Case keeps only rows with a
            ' non-empty voucher number.
            strSqlWhere &= " And (Case When IsNull([傳票號碼],'')<> '' Then '1' Else '0' End)='1' " & vbCrLf '已開立傳票的資料，才能進行匯款更新作業
            ' "Where 1=1" lets every appended condition start with And. EnableRemit maps a null
            ' check flag to '0'. DISTINCT collapses identical rows returned by the table function.
            strSql = " Select DISTINCT
       [年度], [系統號], [月份], [開始日期]
       , [批號], [備註]
       , [資料數量], [應付總金額], [傳票號碼], [檢核旗標]
       , IsNull([檢核旗標], '0') As [EnableRemit]
       , [是否審核], [是否匯款], [匯款日期] 
       , [是否入帳], [入帳日期] 
   FROM dbo.fn_GetActPayeeDataDT(@parAceYear) 
   Where 1=1 
       " & strSqlWhere & "   Order By [批號] Desc "

            Return MyDBTools.DBSQLTool.GetDBTable(strSql, dbPmsList)
        End With
    End Function

    Private Sub BindGridData()
        Dim dtGrid As DataTable = LoadGridData()
        With GridView1
            .DataSource = dtGrid
            .DataBind()
        End With
        ' Called after DataBind so it acts on the bound result, including an empty one.
        MyWebTools.GridViewTool.EmptyGridShowHeader(GridView1)
    End Sub

    Private Sub GridView1_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            '1.若請款已開立傳票，則不可檢核，故須設定不可勾選
            '2.若請款傳票編號尚未有號碼，則須設定不可勾選
            '3.若請款資料為檢核且未開立傳票號碼，才設定為可勾選
            If objParamBox.Item("aceCheckFlag") = "1" Then
                If MyWebTools.ObjCtrlTool.GetCtrlVal(e.Row, "LBdgAceVoucherFlag") = "是" Then
                    MyWebTools.ObjCtrlTool.SetCtrlEnabled(e.Row, "CBdgSelect", False)
                    MyWebTools.ObjCtrlTool.SetCtrlToolTip(e.Row, "CBdgSelect", "已開立傳票，故無法取銷資料檢核。")
                Else
                    MyWebTools.ObjCtrlTool.SetCtrlEnabled(e.Row, "CBdgSelect", True)
                End If
            Else
                If MyWebTools.ObjCtrlTool.GetCtrlVal(e.Row, "ctl_AcePassFlag") <> "1" Then
                    MyWebTools.ObjCtrlTool.SetCtrlEnabled(e.Row, "CBdgSelect", False)
                    MyWebTools.ObjCtrlTool.SetCtrlToolTip(e.Row, "CBdgSelect", "會計尚未審核，故無法進行資料檢核。")
                Else
                    MyWebTools.ObjCtrlTool.SetCtrlEnabled(e.Row, "CBdgSelect", True)
                End If
            End If
        End If
    End Sub

    Protected Sub GridView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GridView1.SelectedIndexChanged

    End Sub

    Private Sub LoadDDLAceKind()
        Dim strSqlWhere As String = " And pekLevel =1" 'PayeeKind的層級要為第一層者
        ' The filter text is appended to the DAL's query, limiting the list to first-level kinds.
        Dim dtTable As DataTable = DB.ActPayee.DAT.DAL.CodActPayeeKind.GetSelectDataForDDL(strSql:=strSqlWhere)
        MyWebTools.DDLTools.BindData(ddlAceKind, dtTable, "......")

    End Sub

    Protected Sub btnList_Click(sender As Object, e As EventArgs) Handles btnList.Click
        BindGridData()
    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim intAceYear As Integer = 0 '請款日期的年度
        Dim intAceNo As Integer = 0
        Dim cbAceRemit As CheckBox
        Dim sqlCn As SqlClient.SqlConnection = Nothing
        Dim sqlCm As SqlClient.SqlCommand = Nothing
        Dim sqlTran As SqlClient.SqlTransaction = Nothing
        ' The three variables start as Nothing and must come back filled, because the loop and
        ' Commit use sqlCn and sqlTran.
        Dim bolStartTrans As Boolean = MyDBTools.DBSQLTool.CheckConnection(sqlCm, sqlTran, sqlCn)

        Try
            With GridView1
                For Each gvr As GridViewRow In .Rows
                    '1.由GridView 項次，取得該筆已檢核未開立傳票編號的年月號，及是否已開立傳票及是否已Check勾選框
                    'NOTE: 已開立傳票的資料，不可進行檢核，故會設定不可執行檢核
                    '2.使用Check控制項ToolTip屬性，存放原EnableCheck狀態(0/1)，及以text屬性放置執行Check後之資料數量
                    cbAceRemit = CType(MyWebTools.ObjCtrlTool.FindCtrl(gvr, "ctl_AceTransferFlag"), CheckBox)
                    If cbAceRemit IsNot Nothing Then
                        ' The ToolTip holds the state at bind time ("0" or "1"), so rows whose
                        ' checkbox is unchanged are skipped. For example, ToolTip "0" and checked
                        ' gives "1" ≠ 0, and the row is updated to flag "1".
                        If Val(cbAceRemit.ToolTip) <> IIf(cbAceRemit.Checked = True, "1", "0") Then
                            intAceYear = MyWebTools.ObjCtrlTool.GetCtrlVal(gvr, "LBdgAceYear")
                            ' The batch number is read from the label's ToolTip, not its text. A
                            ' year or number of 0 skips the row.
                            intAceNo = MyWebTools.ObjCtrlTool.GetCtrlToolTip(gvr, "LBdgAceWordNum")
                            If intAceYear > 0 AndAlso intAceNo > 0 Then
                                If cbAceRemit.ToolTip <> IIf(cbAceRemit.Checked, "1", "0") Then
                                    UpdateRemitData(intAceYear, intAceNo, IIf(cbAceRemit.Checked, "1", "0"), MyWebTools.ObjCtrlTool.GetCtrlVal(gvr, "ctl_AceTransferDate"), sqlCn, sqlTran)
                                End If
                            End If
                        End If
                    End If
                Next
                ' All row updates commit together. An exception inside the loop reaches Catch
                ' before this line, so no row is saved.
                sqlTran.Commit()
                MyWebTools.WebMsgBox.Show("作業完成。")
                BindGridData()

            End With
        Catch ex As Exception
            ' After Commit, the transaction's Connection is Nothing. An error raised later, for
            ' example in BindGridData, therefore skips Rollback.
            If sqlTran.Connection IsNot Nothing Then sqlTran.Rollback() '--已 Commit 的交易不再 Rollback
            MyWebTools.WebMsgBox.Show(ex.Message)
        Finally
            ' Runs on both success and failure, so the connection is always released.
            MyDBTools.DBSQLTool.CloseCn(sqlCn, sqlCm, sqlTran)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the transfer flag and date on the single actPayeeMain row keyed by year and number. It
    ''' runs inside the caller's connection and transaction, so it commits or rolls back with the
    ''' other rows.
    ''' </summary>
    Private Sub UpdateRemitData(ByVal parAceYear As Integer, ByVal parAceNo As Integer,
                                ByVal parAceTransferFlag As String, ByVal parAceTransferDate As String,
                                Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing,
                                 Optional ByVal parSqlTrans As SqlClient.SqlTransaction = Nothing)
        Dim strSql As New Text.StringBuilder

        If parAceTransferFlag = "1" Then
            ' The entered date is converted to a western date. If that yields "", today is used.
            ' For example, flag "1" with a blank date stores today. Any flag other than "1" clears
            ' the date.
            parAceTransferDate = MyExtensionsTools.ExtenDate.ToMyWesternDate(parAceTransferDate, MyEnumTools.EnumDate.DateSplitSymbol.None)
            If parAceTransferDate = "" Then
                parAceTransferDate = Now.Date.ToString("yyyy/MM/dd")           '若為匯款狀態為'1'，則匯款日為預設系統日
            End If
        Else                                        '若傳過來匯款狀態值不是'1'，則我們設匯款日為空白值
            parAceTransferDate = ""
        End If

        With strSql
            .Append(vbCrLf)
            .Append(" UPDATE actPayeeMain Set " & vbCrLf)
            .Append("       aceTransferFlag =@parAceTransferFlag  " & vbCrLf)
            .Append("       , aceTransferDate =@parAceTransferDate " & vbCrLf)
            .Append("   Where 1=1 And actPayeeMain.aceYear=@parAceYear" & vbCrLf)
            .Append(" And actPayeeMain.aceNo=@parAceNo " & vbCrLf)
        End With

        Dim dbPmsList As New MyDBTools.DBBaseTool.ParameterCollection
        With dbPmsList
            .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
            .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
            .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceTransferFlag", parAceTransferFlag, SqlDbType.VarChar))
            ' An empty date is sent as SqlDateTime.Null, so a cleared remittance date is stored as
            ' NULL, not as an empty value.
            .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceTransferDate", IIf(parAceTransferDate <> "", parAceTransferDate, SqlTypes.SqlDateTime.Null), SqlDbType.DateTime))
            Call MyDBTools.DBSQLTool.GetDBExec(strSql.ToString, dbPmsList, parSqlCn, parSqlTrans)
        End With

    End Sub

End Class
