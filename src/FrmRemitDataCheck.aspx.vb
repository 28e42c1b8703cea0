' Lists payable summary batches for the default year and lets the user set the check flag on the
' selected batches or, in cancel mode, clear it. On the first request Page_Load fills the
' expense-kind list and uses values from objParamBox to show one of the two action buttons, and it
' can lock the check-flag and kind filters. btnList_Click binds the grid through BindGridData and
' LoadGridData. RowDataBound then enables or disables each row's selection box from the
' aceCheckFlag parameter and the row's voucher or approval state. Each action handler opens one
' connection and transaction, updates every ticked row, then commits and rebinds, or rolls back
' and shows the error text.
Imports System.Data.SqlClient
Imports System.Text
Imports MyCoreTools.MyBasePage
Imports DB.ActPayee
Imports DB.ActPayee.DAT.DALSQL
Imports DB.ActPayee.DAT
Imports UI.ActPayee.UC.MyUserControl
Imports MyWebScriptTools.WebScriptTool
Imports MyEnumTools


Imports MyDBTools
Imports MyDBTools.DBSQLTool
Imports MyDBTools.DBBaseTool
Imports MyDBTools.DBEngineTool
Imports CryptographyTool.MyCryptographyTool.Cryptography
Imports BL.SetDLLData.Biz
Imports MyCoreTools.SysLogFunc
Imports MyEnumTools.SysLogFuncEnum
Imports MyExtensionsTools.MyDataExtension
Imports MySessionTools.SessionManager


Imports MyWebTools.WebMsgBox
Imports MyWebTools.DDLTools
Imports MyWebTools.GridViewTool
Imports MyWebTools.TextBoxTool
Imports MyWebTools.CheckBoxTool
Imports MyWebTools.LabelTool
Imports MyWebTools.FileUploadTool
Imports MyWebTools.ObjCtrlTool
Imports MyWebTools.TreeViewTool
Imports MyWebTools.RptDownLoadTool
Imports MyWebTools.ClientScriptBlockTool

Partial Class FrmRemitDataCheck
    Inherits MyCoreTools.MyBasePage
    Private Sub FrmRemitDataCheck_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '--- 檢查是否有登入驗證
        Me.CheckAuthentication = True

        '--- 加入Session逾時機制
        Me.CheckSession = True

        '--- 加入防止瀏覽器端使用前一頁緩存的機制
        Me.AddMetaNoCache = True

    End Sub

    Private Sub FrmRemitDataCheck_InitComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitComplete

    End Sub

    Private Sub FrmRemitDataCheck_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

    End Sub


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs only on the first request, so a postback does not reset the user's filter choices.
        If Not Me.IsPostBack Then
            ' The kind list must be filled before the aceKind parameter below can select one of
            ' its items.
            LoadDDLAceKind()

            ' Concatenating with an empty string turns a missing parameter into "", so the test
            ' cannot fail on Nothing. For example, showCancelBtn "1" shows only the cancel button,
            ' while any other value, or none, shows only the check button.
            If Me.objParamBox("showCancelBtn") & "" = "1" Then
                Me.btnCancelCheck.Visible = True
                Me.btnCheckData.Visible = False
            Else
                Me.btnCancelCheck.Visible = False
                Me.btnCheckData.Visible = True
            End If

            ' When the caller passes a check flag, the filter is fixed to that value and the
            ' dropdown is disabled so the user cannot widen the list.
            If Me.objParamBox("aceCheckFlag") & "" <> "" Then
                Me.ddlLockFlag.SelectedValue = Me.objParamBox("aceCheckFlag") & ""
                Me.ddlLockFlag.Enabled = False
            End If

            If Me.objParamBox("aceKind") & "" <> "" Then
                Me.ddlAceKind.SelectedValue = Me.objParamBox("aceKind") & ""
                Me.ddlAceKind.Enabled = False
            End If

            '初始化月份
            Me.ddlMonth.SelectedValue = Default_Month


        End If
    End Sub

    Private Sub FrmRemitDataCheck_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    Private Sub FrmRemitDataCheck_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete

    End Sub


    ''' <summary>
    ''' 查詢彙總檔資料
    ''' </summary>
    Private Function LoadGridData() As DataTable
        ' Collects the optional conditions. Each one adds an "And" clause together with its
        ' parameter, and the "Where 1=1" below lets every clause start with "And".
        Dim s_SqlStr As String = ""
        Dim strQuery As String
        Dim objParams As New ParameterCollection

        ' The year is always applied, from Default_Year, as the argument of the table function
        ' rather than as a Where clause.
        objParams.Add(GetSqlParameter("@parAceYear", Default_Year, SqlDbType.SmallInt))
        '動支月份
        If Me.ddlMonth.SelectedValue <> "0" Then
            s_SqlStr &= " And [月份]=@parAceMonth " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceMonth", Me.ddlMonth.SelectedValue, SqlDbType.SmallInt))
        End If

        '批號
        If Me.tbAceWordNum.Text.Trim() <> "" Then
            s_SqlStr &= " And [批號]=@parAceWordNum " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceWordNum", Me.tbAceWordNum.Text.Trim(), SqlDbType.VarChar))
        End If

        '費用種類代碼
        If Me.ddlAceKind.SelectedValue <> "" Then
            s_SqlStr &= " And [費用種類代碼]=@parAceKind " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceKind", Me.ddlAceKind.SelectedValue, SqlDbType.VarChar))
        End If

        '檢核旗標
        If Me.ddlLockFlag.SelectedValue <> "" Then
            s_SqlStr &= " And [檢核旗標]=@parAceLockFlag " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceLockFlag", Me.ddlLockFlag.SelectedValue, SqlDbType.VarChar))
        End If

        '傳票開立註記
        If Me.ddlVoucherFlag.SelectedValue <> "" Then
            ' Derives a voucher flag from the voucher number: a null or blank number gives '0',
            ' any other value gives '1'. Choosing "0" therefore lists batches without a voucher.
            s_SqlStr &= " And (Case When IsNull([傳票號碼],'')<> '' Then '1' Else '0' End)=@parVoucherFlag " & vbCrLf
            objParams.Add(GetSqlParameter("@parVoucherFlag", Me.ddlVoucherFlag.SelectedValue, SqlDbType.VarChar))
        End If

        strQuery = " Select DISTINCT" & vbCrLf
        strQuery &= "       [年度], [系統號], [月份], [開始日期]" & vbCrLf
        strQuery &= "       , [批號], [備註]" & vbCrLf
        strQuery &= "       , [資料數量], [應付總金額], [傳票號碼], [檢核旗標]" & vbCrLf
        ' EnableRemit is the check flag with null treated as '0'.
        strQuery &= "       , IsNull([檢核旗標], '0') As [EnableRemit]" & vbCrLf
        strQuery &= "       , [是否審核], [費用種類代碼] " & vbCrLf
        strQuery &= "   FROM dbo.fn_GetActPayeeDataDT(@parAceYear) " & vbCrLf
        strQuery &= "   Where 1=1 " & vbCrLf
        strQuery &= "       " & s_SqlStr & "   Order By [批號] Desc "

        ' All user input goes in as parameters. Only the fixed clause text is concatenated into
        ' the query.
        Return GetDBTable(strQuery, objParams)
    End Function

    Private Sub BindGridData()
        Dim dt As DataTable = LoadGridData()

        With Me.GridView1
            .DataSource = dt
            .DataBind()
        End With

        ' Called after DataBind so that it works on the grid's bound result.
        EmptyGridShowHeader(Me.GridView1)
    End Sub


    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            ' A "1" here means cancel mode. A row whose voucher flag reads "是" has already had a
            ' voucher issued, so its selection box is locked.
            If Me.objParamBox("aceCheckFlag") = "1" Then
                If GetCtrlVal(e.Row, "LBdgAceVoucherFlag") = "是" Then
                    SetCtrlEnabled(e.Row, "CBdgSelect", False)
                    SetCtrlToolTip(e.Row, "CBdgSelect", "已開立傳票，故無法取銷資料檢核。")
                Else
                    SetCtrlEnabled(e.Row, "CBdgSelect", True)
                End If

            Else
                '會計尚未完成審核
                If GetCtrlVal(e.Row, "ctl_AcePassFlag") <> "1" Then
                    SetCtrlEnabled(e.Row, "CBdgSelect", False)
                    SetCtrlToolTip(e.Row, "CBdgSelect", "會計尚未審核，故無法進行資料檢核。")
                Else
                    SetCtrlEnabled(e.Row, "CBdgSelect", True)
                End If

            End If

        End If
    End Sub

    Protected Sub GridView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.SelectedIndexChanged

    End Sub

#Region " 載入下拉舉單資料 "
    Private Sub LoadDDLAceKind()
        '費用種類代碼
        Dim strSqlWhere As String = " And pekLevel =1"
        Dim dt As DataTable
        dt = DB.ActPayee.DAT.DAL.CodActPayeeKind.GetSelectDataForDDL(Nothing, Nothing, strSqlWhere, Nothing, Nothing, Nothing, Nothing, Nothing)
        BindData(ddlAceKind, dt, "......", Nothing, False, False)
    End Sub

#End Region
    ''' <summary>
    ''' The grid is bound only by this button and after an action, never on first load, so it stays
    ''' empty until the user lists.
    ''' </summary>
    Protected Sub btnList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnList.Click
        BindGridData()

    End Sub

    Protected Sub btnCheckData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCheckData.Click
        Dim intAceYear As Integer = 0
        Dim intAceNo As Integer = 0
        Dim Conn As SqlClient.SqlConnection = Nothing
        Dim Cmd As SqlClient.SqlCommand = Nothing
        Dim Trans As SqlClient.SqlTransaction = Nothing
        ' Conn, Cmd and Trans are filled here. Every row update below shares this transaction, so
        ' all selected rows are committed or rolled back together.
        Dim _ConnOpen As Boolean = CheckConnection(Cmd, Trans, Conn)
        Try
            '----------------------------------------
            ' 處理 GridView 內的資料
            '----------------------------------------

            For Each gvr As System.Web.UI.WebControls.GridViewRow In Me.GridView1.Rows
                ' Rows whose box was disabled in RowDataBound cannot be ticked, so they are never
                ' updated.
                If GetCtrlVal(gvr, "CBdgSelect") = True Then
                    intAceYear = CInt(GetCtrlVal(gvr, "LBdgAceYear"))
                    ' The batch number is read from the label's tooltip, not its text. A
                    ' non-numeric value makes CInt throw, which rolls back every row.
                    intAceNo = CInt(GetCtrlToolTip(gvr, "LBdgAceWordNum"))
                    ' Rows with a year or number that is not positive are skipped without any
                    ' message.
                    If intAceYear > 0 AndAlso intAceNo > 0 Then
                        UpdateCheckFlag(intAceYear, intAceNo, Conn, Trans)
                    End If
                End If
            Next

            ' Commits only after every selected row has been updated. If any row fails, the catch
            ' block rolls back all of them.
            Trans.Commit()
            MyWebTools.WebMsgBox.Show("作業完成。")
            ' Rebinding after the commit shows the new flag values and re-applies the row locks.
            BindGridData()
        Catch ex As Exception
            '----------------------------
            '---- Rollback Action ----
            '----------------------------
            '1. data   
            If Trans.Connection IsNot Nothing Then Trans.Rollback() '--已 Commit 的交易不再 Rollback
            MyWebTools.WebMsgBox.Show(ex.Message)

        Finally
            ' Runs on success and on failure, so the connection is closed either way.
            CloseCn(Conn, Cmd, Trans)
        End Try

    End Sub
   
    ''' <summary>
    ''' Passes the year and batch number to the check-flag stored procedure on the caller's
    ''' connection and transaction. The procedure's own rules decide which rows change.
    ''' </summary>
    Private Sub UpdateCheckFlag(ByVal parAceYear As Integer, Optional parAceNo As Integer = 0, Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlClient.SqlTransaction = Nothing)
        Dim objParams As New ParameterCollection
        objParams.Add(GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
        objParams.Add(GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
        GetDBExec("sp_UpdateActPayeeMain_ChkeckFlag", CommandType.StoredProcedure, objParams, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>
    ''' 解除資料檢核 KEY=0
    ''' </summary>
    ''' <param name="parAceYear"></param>
    ''' <param name="parAceNo"></param>
    ''' <remarks></remarks>
    Private Sub UpdateCancelCheckFlag(ByVal parAceYear As Integer, Optional parAceNo As Integer = 0, Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlClient.SqlTransaction = Nothing)
        Dim strQuery As New StringBuilder

        With strQuery
            .Append(vbCrLf)
            ' Sets aceLockFlag back to '0' for the one batch keyed by year and number. With the
            ' default number 0, only a batch whose aceNo is 0 would match.
            .Append(" UPDATE actPayeeMain Set " & vbCrLf)
            .Append("       aceLockFlag = '0' " & vbCrLf)
            .Append("   Where 1=1 And actPayeeMain.aceYear=@parAceYear" & vbCrLf)
            .Append(" And actPayeeMain.aceNo=@parAceNo " & vbCrLf)
        End With

        Dim objParams As New ParameterCollection
        objParams.Add(GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
        objParams.Add(GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
        ' Runs on the caller's connection and transaction, so the change becomes part of the
        ' handler's single commit or rollback.
        GetDBExec(strQuery.ToString, objParams, parSqlCn, parSqlTrans)
    End Sub
    ''' <summary>
    ''' Works like btnCheckData_Click but clears the flag instead. Page_Load shows this button only
    ''' when showCancelBtn is "1".
    ''' </summary>
    Protected Sub btnCancelCheck_Click(sender As Object, e As EventArgs) Handles btnCancelCheck.Click
        Dim intAceYear As Integer = 0
        Dim intAceNo As Integer = 0
        Dim Conn As SqlClient.SqlConnection = Nothing
        Dim Cmd As SqlClient.SqlCommand = Nothing
        Dim Trans As SqlClient.SqlTransaction = Nothing
        Dim _ConnOpen As Boolean = CheckConnection(Cmd, Trans, Conn)
        Try
            '----------------------------------------
            ' 處理 GridView 內的資料
            '----------------------------------------

            For Each gvr As System.Web.UI.WebControls.GridViewRow In Me.GridView1.Rows
                If GetCtrlVal(gvr, "CBdgSelect") = True Then
                    intAceYear = CInt(GetCtrlVal(gvr, "LBdgAceYear"))
                    ' The batch number comes from the label's tooltip, as in the check handler. A
                    ' parse failure rolls back the whole batch.
                    intAceNo = CInt(GetCtrlToolTip(gvr, "LBdgAceWordNum"))
                    If intAceYear > 0 AndAlso intAceNo > 0 Then
                        UpdateCancelCheckFlag(intAceYear, intAceNo, Conn, Trans)
                    End If
                End If
            Next

            ' Commits every cleared row in one step. A failure on any row leaves all of them
            ' unchanged.
            Trans.Commit()
            MyWebTools.WebMsgBox.Show("作業完成。")
            BindGridData()
        Catch ex As Exception
            '----------------------------
            '---- Rollback Action ----
            '----------------------------
            '1. data   
            If Trans.Connection IsNot Nothing Then Trans.Rollback() '--已 Commit 的交易不再 Rollback
            MyWebTools.WebMsgBox.Show(ex.Message)

        Finally
            CloseCn(Conn, Cmd, Trans)
        End Try
    End Sub
End Class
