Namespace DAL

    ''' <summary>
    ''' Reads batch headers from actPayeeMain; the SQL is built from fixed pieces plus caller
    ''' fragments and run through GetDBTable on the caller's connection and transaction.
    ''' </summary>
    Public Class ActPayeeMain
        ''' <summary>
        ''' The batches of parAceYear (one batch when parAceNo > 0). parWhereTxt is an " And …" fragment
        ''' whose parameters come in parParams; parSelectTxt and parOrderTxt default to * and none.
        ''' </summary>
        Public Shared Function GetSelectDT(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parSelectTxt As String, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parParams As ParameterCollection, ByVal parSqlCn As SqlConnection, ByVal parSqlCm As SqlCommand, ByVal parSqlTrans As SqlTransaction) As DataTable
            ' The caller's parameters are copied into a new collection, so the key parameters
            ' added below never land in parParams itself.
            Dim colParams As New ParameterCollection
            If parParams IsNot Nothing Then colParams.AddRange(parParams)
            colParams.Add(GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
            ' In VB a string = Nothing is also True for "", so an empty select text selects every
            ' column; aceYear is filtered even when it is 0.
            Dim strSql As String = " Select " & If(parSelectTxt = Nothing, "*", parSelectTxt) & " From actPayeeMain Where aceYear=@parAceYear "
            ' An aceNo of 0 or less leaves this filter off: (113, 0) returns every batch of year
            ' 113, while (113, 5) returns at most batch 5.
            If parAceNo > 0 Then
                strSql &= " And aceNo=@parAceNo "
                colParams.Add(GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
            End If
            ' Appended as given, so it must begin with " And " and name only parameters passed in
            ' parParams; Nothing appends nothing.
            strSql &= parWhereTxt
            ' <> Nothing is False for "" as well, so an empty order text adds no Order By.
            If parOrderTxt <> Nothing Then strSql &= " Order By " & parOrderTxt
            Return GetDBTable(strSql, colParams, parSqlCn, parSqlTrans)
        End Function
    End Class

    Public Class CodActPayeeKind
        ''' <summary>The expense kinds as Code and Name; strSql is an " And …" fragment.</summary>
        Public Shared Function GetSelectDataForDDL(Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parPekCode As String = Nothing, Optional ByVal strSql As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByVal parParams As ParameterCollection = Nothing, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing) As DataTable
            Dim colParams As New ParameterCollection
            If parParams IsNot Nothing Then colParams.AddRange(parParams)
            ' Where 1=1 lets both the pekCode filter and the strSql fragment start with And; the
            ' default columns are aliased Code and Name.
            Dim strQuery As String = " Select " & If(parSelectTxt = Nothing, "pekCode As Code, pekName As Name", parSelectTxt) & " From codActPayeeKind Where 1=1 "
            If parPekCode <> Nothing Then
                strQuery &= " And pekCode=@parPekCode "
                colParams.Add(GetSqlParameter("@parPekCode", parPekCode, SqlDbType.VarChar))
            End If
            ' A sort is always applied here, by pekCode when no order text is given.
            strQuery &= strSql & " Order By " & If(parOrderTxt = Nothing, "pekCode", parOrderTxt)
            Return GetDBTable(strQuery, colParams, parSqlCn, parSqlTrans)
        End Function
    End Class

End Namespace

Namespace DataModule

    ''' <summary>
    ''' Parameter builders for actPayeeMain, kept apart from the DAL class of the same name by their
    ''' namespace.
    ''' </summary>
    Public Class actPayeeMain
        ''' <summary>The parameters that go with the " And column=@parColumn" fragments on actPayeeMain.</summary>
        Public Class TableDBParameter
            Public Shared Function aceWordNum(ByVal parValue As String) As SqlParameter
                Return GetSqlParameter("@parAceWordNum", parValue, SqlDbType.VarChar)
            End Function

            Public Shared Function acePassFlag(ByVal parValue As String) As SqlParameter
                Return GetSqlParameter("@parAcePassFlag", parValue, SqlDbType.VarChar)
            End Function
        End Class
    End Class

End Namespace
