' Lists approved payee batches for the default year and lets the user enter voucher numbers for
' ticked rows. Page_Load fills the fee-kind dropdown and may lock the check-flag and kind filters
' from objParamBox values. The list button runs LoadGridData through BindGridData, building
' optional parameterised filters. The save button reads the bound grid rows and calls
' UpdateVoucherNo for each ticked row on one shared connection and transaction, then commits or
' rolls back as a whole.
Imports System.Web.UI.WebControls

Imports MyWebTools
Imports MyWebTools.WebMsgBox
Imports MyWebTools.DDLTools
Imports MyWebTools.GridViewTool
Imports MyWebTools.ObjCtrlTool

Imports MySessionTools.SessionManager
Imports MySessionTools.SessionManager.SysFunID

Imports MyDBTools
Imports MyDBTools.DBSQLTool


Partial Public Class FrmVoucherNo
    Inherits MyCoreTools.MyBasePage

#Region " Property "

#Region " [String] Class Property "

#End Region

#Region " [Object] Class Property "

#End Region

#Region " Table Sheet Data "

#End Region

#End Region

#Region " Page Event "

#Region " Page Init "

    ''' <summary>
    ''' Sets base page checks during Init, so they are in place before Load runs.
    ''' </summary>
    Private Sub FrmVoucherNo_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        CheckAuthentication = True '進行帳號權限驗証

        CheckSession = True '進行Session遺失檢查

        AddMetaNoCache = True   '加入快取控制設定不作快取

    End Sub

#End Region

#Region " Page Load "

    Private Sub FrmVoucherNo_InitComplete(sender As Object, e As EventArgs) Handles Me.InitComplete

    End Sub

    Private Sub FrmVoucherNo_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs only on the first request, so the filters the user picks survive postbacks.
        If Not IsPostBack Then

            LoadDDLAceKind()

            ' Appending an empty string turns Nothing into "", so a missing aceCheckFlag leaves
            ' the dropdown free. A value selects it and disables the control.
            If objParamBox("aceCheckFlag") & "" <> "" Then
                ddlLockFlag.SelectedValue = objParamBox("aceCheckFlag") & ""
                ddlLockFlag.Enabled = False
            End If
            If objParamBox("aceKind") & "" <> "" Then
                ddlAceKind.SelectedValue = objParamBox("aceKind") & ""
                ddlAceKind.Enabled = False
            End If

            ' The month filter starts at Default_Month; "0" means all months (see LoadGridData).
            ddlMonth.SelectedValue = Default_Month


        End If


    End Sub

    Private Sub FrmVoucherNo_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

    End Sub

    Private Sub FrmVoucherNo_PreRenderComplete(sender As Object, e As EventArgs) Handles Me.PreRenderComplete

    End Sub

#End Region

#End Region

#Region " User Function "
    Private Function LoadGridData() As DataTable

        Dim strSQLWHR As String = "", strSQL As String
        Dim objParams As New DBBaseTool.ParameterCollection

        ' The year is always a parameter, because the table function takes it as its argument.
        objParams.Add(GetSqlParameter("@parAceYear", Default_Year, SqlDbType.SmallInt))

        ' Each filter adds an "And" clause and its parameter only when set. Example: month 3 adds
        ' [月份]=@parAceMonth with value 3.
        If ddlMonth.SelectedValue <> "0" Then
            strSQLWHR &= " And [月份]=@parAceMonth " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceMonth", ddlMonth.SelectedValue, SqlDbType.SmallInt))
        End If

        If tbAceWordNum.Text.Trim <> "" Then
            strSQLWHR &= " And [批號]=@parAceWordNum " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceWordNum", tbAceWordNum.Text.Trim, SqlDbType.VarChar))
        End If

        If ddlAceKind.SelectedValue <> "" Then
            strSQLWHR &= " And [費用種類代碼]=@parAceKind " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceKind", ddlAceKind.SelectedValue, SqlDbType.VarChar))
        End If

        If ddlLockFlag.SelectedValue <> "" Then
            strSQLWHR &= " And [檢核旗標]=@parAceLockFlag " & vbCrLf
            objParams.Add(GetSqlParameter("@parAceLockFlag", ddlLockFlag.SelectedValue, SqlDbType.VarChar))
        End If

        If ddlVoucherFlag.SelectedValue <> "" Then
            ' Derives the voucher flag: a null or empty [傳票號碼] gives '0', anything else '1'. So
            ' "1" lists batches that already have a voucher number.
            strSQLWHR &= " And (Case When IsNull([傳票號碼],'')<> '' Then '1' Else '0' End)=@parVoucherFlag " & vbCrLf
            objParams.Add(GetSqlParameter("@parVoucherFlag", ddlVoucherFlag.SelectedValue, SqlDbType.VarChar))
        End If

        ' "Where 1=1" lets every optional clause start with And. Only rows with [是否審核]='1' are
        ' listed, with null counted as '0'. EnableRemit gives '0' when the check flag is null.
        ' Rows are ordered by batch number, descending.
        strSQL = " Select DISTINCT
       [年度], [系統號], [月份], [開始日期]
       , [批號], [備註]
       , [資料數量], [應付總金額], [傳票號碼], [檢核旗標]
       , IsNull([檢核旗標], '0') As [EnableRemit]
       , [是否審核], [費用種類代碼] 
   FROM dbo.fn_GetActPayeeDataDT(@parAceYear) 
   Where 1=1 And IsNull([是否審核],'0')='1' 
       " & strSQLWHR & "   Order By [批號] Desc "
        Return GetDBTable(strSQL, objParams)

    End Function
    Private Sub BindGridData()

        Dim dt As DataTable = LoadGridData()

        With GridView1
            .DataSource = dt
            .DataBind()
        End With
        EmptyGridShowHeader(GridView1)
    End Sub

    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles GridView1.RowDataBound

    End Sub


    Private Sub LoadDDLAceKind()
        ' Only level-1 fee kinds fill the dropdown.
        Dim strSqlWhere = " And pekLevel =1"

        Dim dt As DataTable = DB.ActPayee.DAT.DAL.CodActPayeeKind _
            .GetSelectDataForDDL(Nothing, Nothing, strSqlWhere)

        DDLTools.BindData(ddlAceKind, dt, , , False)
    End Sub

#End Region

#Region " User Form Event "

    Protected Sub btnList_Click(sender As Object, e As EventArgs) Handles btnList.Click
        BindGridData()
    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        Dim AceYear As Integer = 0
        Dim NoToEdit As Integer = 0

        Dim NewValue As String = ""
        Dim cn As SqlClient.SqlConnection = Nothing
        Dim Cmd As SqlClient.SqlCommand = Nothing
        Dim Trans As SqlClient.SqlTransaction = Nothing
        ' CheckConnection fills cn, Cmd and Trans. The same cn and Trans go to every
        ' UpdateVoucherNo call, so all ticked rows change together.
        Dim bolStartTrans As Boolean = CheckConnection(Cmd, Trans, cn)
        Try
            ' Walks the rows bound by the last list action, so saving needs the grid to be listed
            ' first.
            For Each GvRow As GridViewRow In GridView1.Rows
                If GetCtrlVal(GvRow, "CBdgSelect") = True Then
                    AceYear = CInt(GetCtrlVal(GvRow, "LBdgAceYear"))
                    ' The batch number key comes from the label's tooltip, not its text. A
                    ' non-numeric value makes CInt throw, which rolls back every update.
                    NoToEdit = CInt(GetCtrlToolTip(GvRow, "LBdgAceWordNum"))
                    NewValue = CStr(GetCtrlVal(GvRow, "TBdgVoucherNo"))
                    ' Rows with a zero year or number are skipped.
                    If AceYear > 0 AndAlso NoToEdit > 0 Then
                        UpdateVoucherNo(AceYear, NoToEdit, NewValue, cn, Trans)
                    End If
                End If
            Next

            ' Commits only after every ticked row is updated. Any exception in the loop reaches
            ' Rollback instead.
            Trans.Commit()
            WebMsgBox.Show("作業完成。")

        Catch ex As Exception
            Trans.Rollback()
            WebMsgBox.Show(ex.Message)
        Finally
            ' Runs after commit or rollback alike, releasing the connection, command and
            ' transaction.
            CloseCn(cn, Cmd, Trans)
        End Try

    End Sub

    Private Sub UpdateVoucherNo(parAceYear As Integer, parAceNo As Integer, parAceVoucherNo As String,
                                Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing,
                                Optional ByVal parSqlTrans As SqlClient.SqlTransaction = Nothing)
        ' Updates every actPayeeMain row matching the year and number. An empty textbox writes an
        ' empty voucher number.
        Dim sqlStr As String = " Update actPayeeMain Set aceVoucherNo=@parAceVoucherNo Where aceYear=@parAceYear And aceNo=@parAceNo "

        Dim param As New DBBaseTool.ParameterCollection

        param.Add(GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
        param.Add(GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
        param.Add(GetSqlParameter("@parAceVoucherNo", parAceVoucherNo, SqlDbType.VarChar))

        ' Passing the caller's connection and transaction makes this update part of the batch
        ' save.
        Call GetDBExec(sqlStr, param, parSqlCn, parSqlTrans)

    End Sub


#End Region


End Class
