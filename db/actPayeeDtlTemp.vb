''' <summary>
''' The edit buffers of the detail rows: parTableName + "Select" holds the rows that the batch being
''' edited will keep, parTableName + "UnSelect" the rows put aside. A key of 0 filters nothing.
''' </summary>
Public Class actPayeeDtlTemp
    ''' <summary>The detail columns that actPayeeDtl and both buffers share.</summary>
    Public Const DtlColumns As String = "aceYear, aceNo, acdNo, acnDepositor, acnDepositorNo, acnBankName, acnBankCode, acnBranchCode, acnPayName, acnMoney, acnTransferMoney, acnPayFeeFlag, acnPayFeeMoney, acnPayTaxMoney, acnDepositorType, acnPayCode, acnPayMethod, acnPayID, acnPayKind, acnInvoiceNo, acnEMail, acnAddress, acnAreaCode, acnTel, acnDepCode, acnDepName, acnEmpCode, acnEmpName, acnMemo, acvOutlayYear, acvPlanCode, acvOutlayCode, acnSubKind, acnInputSourFlag, acnRejectFlag"

    ''' <summary>
    ''' Empties the whole Select buffer with no key filter, so the rows of every batch in that table
    ''' go; parTableName is concatenated into the SQL as given.
    ''' </summary>
    Public Shared Sub DeleteSelectData(ByVal parTableName As String, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        GetDBExec(" Delete From " & parTableName & "Select ", Nothing, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>
    ''' The same for the UnSelect buffer: every row goes.
    ''' </summary>
    Public Shared Sub DeleteUnSelectData(ByVal parTableName As String, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        GetDBExec(" Delete From " & parTableName & "UnSelect ", Nothing, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>
    ''' Reads only the Select buffer. KeyWhere skips keys of 0 or less, so (113, 5, 0) returns every
    ''' row of batch 5 and (0, 0, 0) every row in the buffer.
    ''' </summary>
    Public Shared Function GetSelectDT(ByVal parTableName As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer, ByVal parSelectTxt As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parParams As ParameterCollection, ByVal parSqlCn As SqlConnection, ByVal parSqlCm As SqlCommand, ByVal parSqlTrans As SqlTransaction) As DataTable
        Dim colParams As New ParameterCollection
        If parParams IsNot Nothing Then colParams.AddRange(parParams)
        ' The key filter comes before parWhereTxt. Both rely on Where 1=1 so that each can start
        ' with And.
        Dim strSql As String = " Select " & If(parSelectTxt = Nothing, "*", parSelectTxt) & " From " & parTableName & "Select Where 1=1 " & KeyWhere(parAceYear, parAceNo, parAcdNo, colParams) & parWhereTxt
        If parOrderTxt <> Nothing Then strSql &= " Order By " & parOrderTxt
        Return GetDBTable(strSql, colParams, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>Moves the rows of the key from the UnSelect buffer to the Select buffer.</summary>
    Public Shared Sub SelectData(ByVal parTableName As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        MoveData(parTableName & "UnSelect", parTableName & "Select", parAceYear, parAceNo, parAcdNo, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>Moves the rows of the key from the Select buffer back to the UnSelect buffer.</summary>
    Public Shared Sub RemoveData(ByVal parTableName As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        MoveData(parTableName & "Select", parTableName & "UnSelect", parAceYear, parAceNo, parAcdNo, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>
    ''' One command runs both statements with the same Where and parameters, so inside parSqlTrans
    ''' the copy and the delete commit or roll back together.
    ''' </summary>
    Private Shared Sub MoveData(ByVal parFromTable As String, ByVal parToTable As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        Dim colParams As New ParameterCollection
        Dim strWhere As String = " Where 1=1 " & KeyWhere(parAceYear, parAceNo, parAcdNo, colParams)
        ' Only the DtlColumns columns are carried over. The Insert runs before the Delete, so the
        ' rows reach the target before they leave the source.
        GetDBExec(" Insert Into " & parToTable & " (" & DtlColumns & ") Select " & DtlColumns & " From " & parFromTable & strWhere & "; Delete From " & parFromTable & strWhere, colParams, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>" And aceYear=@parAceYear …" for each key above 0, with its parameter.</summary>
    Friend Shared Function KeyWhere(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer, ByVal parParams As ParameterCollection) As String
        ' Starts empty, so keys that are all 0 add no filter and the caller's Where 1=1 stands
        ' alone.
        Dim strWhere As String = ""
        ' aceYear goes as SmallInt, aceNo as Int and acdNo as SmallInt; e.g. (113, 5, 0) gives "
        ' And aceYear=@parAceYear  And aceNo=@parAceNo " and adds two parameters to parParams,
        ' which must not be Nothing.
        If parAceYear > 0 Then
            strWhere &= " And aceYear=@parAceYear "
            parParams.Add(GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
        End If
        If parAceNo > 0 Then
            strWhere &= " And aceNo=@parAceNo "
            parParams.Add(GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
        End If
        If parAcdNo > 0 Then
            strWhere &= " And acdNo=@parAcdNo "
            parParams.Add(GetSqlParameter("@parAcdNo", parAcdNo, SqlDbType.SmallInt))
        End If
        Return strWhere
    End Function
End Class
