''' <summary>The batch-wide updates that the batch page runs around its saves.</summary>
Public Class actPayeeFun

    ''' <summary>Copies the batch's detail rows into the Select buffer, flagged '2' (copy).</summary>
    Public Shared Sub SaveActPayeeDtlToTempTable(ByVal parTableName As String, ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        Dim colParams As New ParameterCollection
        ' The select list is the column list with the source flag column replaced by the literal '2'.
        GetDBExec(" Insert Into " & parTableName & "Select (" & actPayeeDtlTemp.DtlColumns & ") Select " & actPayeeDtlTemp.DtlColumns.Replace("acnInputSourFlag", "'2'") &
                  " From actPayeeDtl Where 1=1 " & actPayeeDtlTemp.KeyWhere(parAceYear, parAceNo, 0, colParams), colParams, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>Sets the batch's 資料數量 and 應付總金額 from its detail rows that are not rejected.</summary>
    Public Shared Sub UpdteActPayeeMainDataCntAndMoney(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        Const strDtl As String = " From actPayeeDtl D Where D.aceYear=actPayeeMain.aceYear And D.aceNo=actPayeeMain.aceNo And IsNull(D.acnRejectFlag,'0')<>'1') "
        GetDBExec(" Update actPayeeMain Set aceDataCnt=(Select Count(*)" & strDtl & ", aceMoney=(Select IsNull(Sum(D.acnMoney),0)" & strDtl &
                  " Where aceYear=@parAceYear And aceNo=@parAceNo ", KeyParams(parAceYear, parAceNo), parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>Sets each detail row's department (code and name) from its employee's record.</summary>
    Public Shared Sub UpdateActPayeeDtlDepartData(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction)
        GetDBExec(" Update actPayeeDtl Set acnDepCode=(Select P.dptCode From basPayName P Where P.payCode=actPayeeDtl.acnEmpCode) " &
                  " , acnDepName=(Select N.dptName From basPayName P Inner Join codDepartName N On N.dptCode=P.dptCode Where P.payCode=actPayeeDtl.acnEmpCode) " &
                  " Where aceYear=@parAceYear And aceNo=@parAceNo And acnEmpCode In (Select payCode From basPayName) ", KeyParams(parAceYear, parAceNo), parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>Stores the reject flag of each row of parDT (aceYear, aceNo, acdNo, acnRejectFlag).</summary>
    Public Shared Sub UpdateActPayeeDtlAcnRejectFlag(ByVal parDT As DataTable, ByVal parSqlCn As SqlConnection, ByVal parSqlCm As SqlCommand, ByVal parSqlTrans As SqlTransaction)
        For Each objRow As DataRow In parDT.Rows
            Dim colParams As New ParameterCollection
            colParams.Add(GetSqlParameter("@parAcnRejectFlag", objRow("acnRejectFlag"), SqlDbType.VarChar))
            Dim strWhere As String = actPayeeDtlTemp.KeyWhere(objRow("aceYear"), objRow("aceNo"), objRow("acdNo"), colParams)
            GetDBExec(" Update actPayeeDtl Set acnRejectFlag=@parAcnRejectFlag Where 1=1 " & strWhere, colParams, parSqlCn, parSqlTrans)
        Next
    End Sub

    ''' <summary>Stores the batch's approval: flag, date ("" for none), user, date-time text and memo.</summary>
    Public Shared Sub UpdateActPayeeMainAcePassFlag(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcePassFlag As String, ByVal parAcePassDate As String, ByVal parAcePassUser As String, ByVal parAcePassDTime As String, ByVal parAcePassMemo As String, ByVal parSqlCn As SqlConnection, ByVal parSqlCm As SqlCommand, ByVal parSqlTrans As SqlTransaction)
        Dim colParams As ParameterCollection = KeyParams(parAceYear, parAceNo)
        colParams.Add(GetSqlParameter("@parAcePassFlag", parAcePassFlag, SqlDbType.VarChar))
        colParams.Add(GetSqlParameter("@parAcePassDate", If(parAcePassDate = "", Nothing, parAcePassDate), SqlDbType.DateTime))
        colParams.Add(GetSqlParameter("@parAcePassUser", parAcePassUser, SqlDbType.NVarChar))
        colParams.Add(GetSqlParameter("@parAcePassDTime", parAcePassDTime, SqlDbType.VarChar))
        colParams.Add(GetSqlParameter("@parAcePassMemo", parAcePassMemo, SqlDbType.NVarChar))
        GetDBExec(" Update actPayeeMain Set acePassFlag=@parAcePassFlag, acePassDate=@parAcePassDate, acePassUser=@parAcePassUser, acePassDTime=@parAcePassDTime, acePassMemo=@parAcePassMemo " &
                  " Where aceYear=@parAceYear And aceNo=@parAceNo ", colParams, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>The highest acdNo in edit: in the session's rows (a DataTable, or Nothing) and in the Select buffer.</summary>
    Public Shared Function GetNewMaxAcdNoInEditStatus(ByVal parSessionDT As Object, ByVal parTableName As String) As Integer
        Dim intMax As Integer = GetDBTable(" Select IsNull(Max(acdNo),0) From " & parTableName & "Select ").Rows(0)(0)
        Dim dt As DataTable = TryCast(parSessionDT, DataTable)
        If dt IsNot Nothing Then
            For Each objRow As DataRow In dt.Rows
                intMax = Math.Max(intMax, CInt(Val(objRow("acdNo") & "")))
            Next
        End If
        Return intMax
    End Function

    ''' <summary>@parAceYear and @parAceNo, the key of a batch.</summary>
    Public Shared Function KeyParams(ByVal parAceYear As Integer, ByVal parAceNo As Integer) As ParameterCollection
        Dim colParams As New ParameterCollection
        colParams.Add(GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
        colParams.Add(GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
        Return colParams
    End Function
End Class
