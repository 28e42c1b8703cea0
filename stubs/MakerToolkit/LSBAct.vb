' Stand-in for the other accounting system's code that the import page calls (DB.LSBAct.DAT and
' BL.SetDLLData.Biz): plan, outlay and payee-kind lists from its tables (LSBAct.sql); not part of
' the product. That system's department, plan, user and month filters have no tables here, so
' those arguments are taken and not used.
Namespace DB.LSBAct.DAT
    Public Class BaseCodeDT
        ''' <summary>
        ''' The plans of code version parYear as Code ("year" parSplitSymbol "code") and Name; parWhereTxt
        ''' is a condition on codPlanCode A, without a leading And.
        ''' </summary>
        Public Shared Function GetDepPlanDT(ByVal parSelectTxt As String, ByVal parYear As Integer, ByVal parDptCode As String, ByVal parPlanCode As String, ByVal parUserID As String, ByVal parMonth As String, ByVal parSplitSymbol As String, ByVal parAllDepart As Boolean, ByVal parKind As Integer, ByVal parWhereTxt As String, ByVal parOrderTxt As String, ByVal parWithClosed As Boolean, ByVal parWithEmpty As Boolean) As DataTable
            If parSelectTxt = Nothing Then parSelectTxt = " DISTINCT LTRIM(STR(A.codCodeVer))+'" & parSplitSymbol & "'+A.plnPlanCode as Code, A.plnPlanCode+'   '+A.plnPlanName as Name "
            If parWhereTxt <> Nothing Then parWhereTxt = " And " & parWhereTxt
            Return GetCodeDT(parSelectTxt, "codPlanCode", parYear, parWhereTxt, parOrderTxt)
        End Function

        ''' <summary>The outlays of code version parYear; parWhereTxt is an " And …" fragment on codOutlayCode A.</summary>
        Public Shared Function GetDepPlanOutlayDT(ByVal parSelectTxt As String, ByVal parYear As Integer, ByVal parDptCode As String, ByVal parPlanCode As String, ByVal parUserID As String, ByVal parMonth As String, ByVal parOutlayCode As String, ByVal parSplitSymbol As String, ByVal parAllDepart As Boolean, ByVal parKind As Integer, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            If parSelectTxt = Nothing Then parSelectTxt = " DISTINCT LTRIM(STR(A.codCodeVer))+'" & parSplitSymbol & "'+A.oulOutlayCode as Code, A.oulOutlayCode+'   '+A.oulOutlayName as Name "
            Return GetCodeDT(parSelectTxt, "codOutlayCode", parYear, parWhereTxt, parOrderTxt)
        End Function

        Private Shared Function GetCodeDT(ByVal parSelectTxt As String, ByVal parTable As String, ByVal parYear As Integer, ByVal parWhereTxt As String, ByVal parOrderTxt As String) As DataTable
            Dim colParams As New MyDBTools.DBBaseTool.ParameterCollection
            colParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.SmallInt))
            Return MyDBTools.DBSQLTool.GetDBTable("Select " & parSelectTxt & " From " & parTable & " A Where A.codCodeVer=@parYear " & parWhereTxt & " Order By " & If(parOrderTxt = Nothing, "Code", parOrderTxt), colParams)
        End Function
    End Class
End Namespace

Namespace BL.SetDLLData.Biz
    Public Class basPayKindName
        ''' <summary>Fills parDDL with the payee kinds, after a blank first item when parAddEmpty.</summary>
        Public Shared Sub LoadDDLPayKind(ByVal parDDL As ListControl, ByVal parAddEmpty As Boolean)
            Dim dt As DataTable = MyDBTools.DBSQLTool.GetDBTable("Select payKind, payKindName From basPayKindName Order By payKind")
            MyWebTools.DDLTools.BindData(parDDL, dt, If(parAddEmpty, "......", Nothing))
        End Sub
    End Class
End Namespace
