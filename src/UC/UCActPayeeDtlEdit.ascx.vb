Imports System.Web.UI.WebControls
Imports MyDBTools
Imports MyDBTools.DBSQLTool
Imports MyCoreTools.EnumFun
Imports DB.ActPayee.DAT

Namespace Global.UI.ActPayee.UC

    ''' <summary>
    ''' One detail row of the Select buffer (TableName + "Select"): PageAction Add makes a new row
    ''' numbered after the highest acdNo in edit, Update changes row AcdNo. Saving fills the payee,
    ''' bank and department from the employee's records, refreshes Session(SessionID) with the
    ''' buffer's rows and closes the window.
    ''' </summary>
    Partial Public Class UCActPayeeDtlEdit
        Inherits System.Web.UI.UserControl

        ''' <summary>
        ''' Only these fields are typed. The payee, bank and department columns are filled from the
        ''' employee's records on save.
        ''' </summary>
        Protected WithEvents ctl_acdNo As Label
        Protected WithEvents ctl_acnEmpCode As TextBox
        Protected WithEvents ctl_acnMoney As TextBox
        Protected WithEvents ctl_acnPayTaxMoney As TextBox
        Protected WithEvents ctl_acnMemo As TextBox
        Protected WithEvents btnSave As Button

        ''' <summary>
        ''' The host sets these before Load; PageAction chooses between loading an existing row and
        ''' creating one on save.
        ''' </summary>
        Public Property PageAction As PageAction
        Public Property AceYear As Integer
        Public Property AceNo As Integer
        Public Property AcdNo As Integer
        Public Property SessionID As String
        Public Property TableName As String

        ''' <summary>
        ''' Fills the form only on the first request of an Update. Add starts empty, and on
        ''' postbacks the controls keep what the user typed.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            If IsPostBack OrElse PageAction <> PageAction.Update Then Return
            ' All keys are above 0, so at most the one buffer row of AcdNo comes back; if none
            ' comes back the form stays empty.
            Dim dt As DataTable = actPayeeDtlTemp.GetSelectDT(TableName, AceYear, AceNo, AcdNo, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            If dt.Rows.Count = 0 Then Return
            ctl_acdNo.Text = AcdNo
            ctl_acnEmpCode.Text = dt.Rows(0)("acnEmpCode") & ""
            ' Val turns an empty or NULL amount into 0, so the box shows 0 rather than blank.
            ctl_acnMoney.Text = Val(dt.Rows(0)("acnMoney") & "")
            ctl_acnPayTaxMoney.Text = Val(dt.Rows(0)("acnPayTaxMoney") & "")
            ctl_acnMemo.Text = dt.Rows(0)("acnMemo") & ""
        End Sub

        Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
            ' A new row is first inserted with only its key, so the Update below fills it just as
            ' it fills an edited row.
            If PageAction = PageAction.Add Then
                ' One above the highest acdNo in both the session's rows and the Select buffer:
                ' session rows 1–3 and a buffer maximum of 4 give 5. AcdNo is set before KeyParams
                ' reads it.
                AcdNo = actPayeeFun.GetNewMaxAcdNoInEditStatus(Session(SessionID), TableName) + 1
                GetDBExec(" Insert Into " & TableName & "Select (aceYear, aceNo, acdNo) Values (@parAceYear, @parAceNo, @parAcdNo) ", KeyParams())
            End If

            ' The key parameters, now with the new or edited AcdNo, also form the Where of the
            ' Update below.
            Dim colParams As DBBaseTool.ParameterCollection = KeyParams()
            colParams.Add(GetSqlParameter("@parEmpCode", ctl_acnEmpCode.Text.Trim, SqlDbType.VarChar))
            ' Val reads only the leading number of the text, so "1,000" gives 1 and "" gives 0.
            colParams.Add(GetSqlParameter("@parMoney", Val(ctl_acnMoney.Text), SqlDbType.Decimal))
            colParams.Add(GetSqlParameter("@parTaxMoney", Val(ctl_acnPayTaxMoney.Text), SqlDbType.Decimal))
            colParams.Add(GetSqlParameter("@parMemo", ctl_acnMemo.Text.Trim, SqlDbType.NVarChar))
            ' Left joins keep the employee even with no bank row, and a blank bank name falls back
            ' to the bank code table. Several bank rows come ordered by account number, and only
            ' the first is used.
            Dim dtPay As DataTable = GetDBTable(" Select PN.payName, PN.payCode, PN.payID, PN.payKind, PN.payEMail, PN.payAddress, PN.payTel1, PN.dptCode, DN.dptName " &
                " , PB.paydDepositor, PB.paydDepositorNo, IsNull(NullIF(PB.paydBankName,''), BN.bnkBankName) As paydBankName, PB.paydBankNo, PB.paydBankSubNo " &
                " From basPayName PN Left Join basPayBank PB On PB.payCode=PN.payCode Left Join codDepartName DN On DN.dptCode=PN.dptCode " &
                " Left Join codBankName BN On BN.bnkBankNo=PB.paydBankNo Where PN.payCode=@parEmpCode Order By PB.paydDepositorNo ", colParams)
            ' Each buffer column and the employee-record column it takes (no record: NULL).
            Dim strFields(,) As String = {{"acnEmpName", "payName"}, {"acnPayCode", "payCode"}, {"acnPayID", "payID"}, {"acnPayKind", "payKind"}, {"acnEMail", "payEMail"},
                {"acnAddress", "payAddress"}, {"acnTel", "payTel1"}, {"acnDepCode", "dptCode"}, {"acnDepName", "dptName"}, {"acnDepositor", "paydDepositor"},
                {"acnDepositorNo", "paydDepositorNo"}, {"acnBankName", "paydBankName"}, {"acnBankCode", "paydBankNo"}, {"acnBranchCode", "paydBankSubNo"}}
            ' The typed fields are always set. Each mapped field then appends ", column=@column"
            ' with a parameter named after that column.
            Dim strSet As String = " acnEmpCode=@parEmpCode, acnMoney=@parMoney, acnPayTaxMoney=@parTaxMoney, acnMemo=@parMemo "
            For I As Integer = 0 To strFields.GetUpperBound(0)
                strSet &= ", " & strFields(I, 0) & "=@" & strFields(I, 0)
                Dim objValue As Object = Nothing
                ' With no matching employee, every mapped column is set to NULL, which clears what
                ' the row held before.
                If dtPay.Rows.Count > 0 Then objValue = dtPay.Rows(0)(strFields(I, 1))
                colParams.Add(GetSqlParameter("@" & strFields(I, 0), objValue, SqlDbType.NVarChar))
            Next
            ' Only the row of AcdNo in this batch changes.
            GetDBExec(" Update " & TableName & "Select Set " & strSet & " Where aceYear=@parAceYear And aceNo=@parAceNo And acdNo=@parAcdNo ", colParams)

            ' The session receives every buffer row of the batch, sorted by key.
            ' GetNewMaxAcdNoInEditStatus reads its acdNo values on the next Add.
            Session(SessionID) = actPayeeDtlTemp.GetSelectDT(TableName, AceYear, AceNo, 0, Nothing, Nothing, " aceYear, aceNo, acdNo ", Nothing, Nothing, Nothing, Nothing)
            MyWebScriptTools.ScriptTool.CloseWebPageNoMsg()
        End Sub

        ''' <summary>
        ''' Reads the properties on each call, so every collection built after Add sets AcdNo
        ''' carries the new number.
        ''' </summary>
        Private Function KeyParams() As DBBaseTool.ParameterCollection
            Dim colParams As New DBBaseTool.ParameterCollection
            colParams.Add(GetSqlParameter("@parAceYear", AceYear, SqlDbType.SmallInt))
            colParams.Add(GetSqlParameter("@parAceNo", AceNo, SqlDbType.Int))
            colParams.Add(GetSqlParameter("@parAcdNo", AcdNo, SqlDbType.SmallInt))
            Return colParams
        End Function
    End Class

End Namespace
