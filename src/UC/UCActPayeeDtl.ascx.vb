Imports System.Web.UI.WebControls
Imports MyDBTools
Imports MyDBTools.DBSQLTool
Imports MyCoreTools.EnumFun
Imports DB.ActPayee.DAT

Namespace Global.UI.ActPayee.UC

    ''' <summary>
    ''' The detail rows of one batch: the stored rows (actPayeeDtl) when viewing, the rows of the
    ''' Select buffer (TableName + "Select") while adding, editing (PageAction Insert/Update) or
    ''' rejecting (DtlPass: the reject ticks are open).
    ''' </summary>
    Partial Public Class UCActPayeeDtl
        Inherits System.Web.UI.UserControl

        Protected WithEvents gvDtl As GridView

        Public Property PageParamsBox As MyCoreTools.ParamBox
        Public Property PageAction As PageAction
        Public Property AceYear As Integer
        Public Property AceNo As Integer
        Public Property SessionID As String
        Public Property TableName As String

        ''' <summary>True while the reject ticks are open.</summary>
        Public Property DtlPass As Boolean
            Get
                Return ViewState("DtlPass") = True
            End Get
            Set(ByVal value As Boolean)
                ViewState("DtlPass") = value
            End Set
        End Property

        ''' <summary>The rows as shown: aceYear, aceNo, acdNo and acnRejectFlag ("1" ticked, "0" not).</summary>
        Public ReadOnly Property DataSource As DataTable
            Get
                Dim dt As New DataTable
                For Each strColumn As String In {"aceYear", "aceNo", "acdNo", "acnRejectFlag"}
                    dt.Columns.Add(strColumn)
                Next
                For Each objRow As GridViewRow In gvDtl.Rows
                    dt.Rows.Add(MyWebTools.ObjCtrlTool.GetCtrlVal(objRow, "ctl_aceYear"), MyWebTools.ObjCtrlTool.GetCtrlVal(objRow, "ctl_aceNo"), MyWebTools.ObjCtrlTool.GetCtrlVal(objRow, "ctl_acdNo"),
                                MyTools.BooleanTool.BooleanToString(MyWebTools.ObjCtrlTool.GetCtrlVal(objRow, "ctl_AcnRejectFlag")))
                Next
                Return dt
            End Get
        End Property

        ''' <summary>Nothing to do before PreRender, which binds the buffer's rows while adding.</summary>
        Public Sub AddData()
        End Sub

        ''' <summary>Nothing to do before PreRender, which binds the buffer's rows while editing.</summary>
        Public Sub EditData()
        End Sub

        ''' <summary>Opens the reject ticks; they stay open (DtlPass) until the page closes them.</summary>
        Public Sub EditDtlPassData()
            DtlPass = True
        End Sub

        ''' <summary>With the ticks open the buffer rows are bound once, so the ticks last until the page saves.</summary>
        Private Sub UCActPayeeDtl_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            If Not DtlPass Then
                ViewState("PassBound") = Nothing
                BindData()
            ElseIf ViewState("PassBound") Is Nothing Then
                ViewState("PassBound") = True
                BindData()
            End If
            For Each objRow As GridViewRow In gvDtl.Rows
                MyWebTools.ObjCtrlTool.SetCtrlEnabled(objRow, "ctl_AcnRejectFlag", DtlPass)
            Next
        End Sub

        Private ReadOnly Property Editing As Boolean
            Get
                Return PageAction = PageAction.Insert OrElse PageAction = PageAction.Update
            End Get
        End Property

        Private Sub BindData()
            Dim strTable As String = If(Editing OrElse DtlPass, TableName & "Select", "actPayeeDtl")
            gvDtl.DataSource = GetDBTable(" Select * From " & strTable & " Where aceYear=@parAceYear And aceNo=@parAceNo Order By acdNo ", actPayeeFun.KeyParams(AceYear, AceNo))
            gvDtl.DataBind()
        End Sub

        Private Sub gvDtl_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gvDtl.RowDataBound
            If e.Row.RowType <> DataControlRowType.DataRow Then Return
            Dim lnkEdit As HyperLink = MyWebTools.ObjCtrlTool.FindCtrl(e.Row, "ctl_EditLink")
            lnkEdit.Visible = Editing
            lnkEdit.Attributes("onclick") = "return fnOpenActPayeeDtl('workstatus=edit&aceYear=" & AceYear & "&aceNo=" & AceNo & "&acdNo=" & MyWebTools.ObjCtrlTool.GetCtrlVal(e.Row, "ctl_acdNo") &
                "&tablename=" & Server.UrlEncode(TableName) & "&SessionID=" & Server.UrlEncode(SessionID) & "');"
        End Sub

        ''' <summary>Stores the Select buffer's rows of the batch as its detail rows.</summary>
        Public Sub SaveData(ByVal parSqlTrans As SqlClient.SqlTransaction)
            Dim colParams As DBBaseTool.ParameterCollection = actPayeeFun.KeyParams(AceYear, AceNo)
            GetDBExec(" Delete From actPayeeDtl Where aceYear=@parAceYear And aceNo=@parAceNo; " &
                      " Insert Into actPayeeDtl (" & actPayeeDtlTemp.DtlColumns & ") Select " & actPayeeDtlTemp.DtlColumns & " From " & TableName & "Select Where aceYear=@parAceYear And aceNo=@parAceNo ", colParams, Nothing, parSqlTrans)
        End Sub

        Public Sub DeleteData(ByVal parSqlTrans As SqlClient.SqlTransaction)
            GetDBExec(" Delete From actPayeeDtl Where aceYear=@parAceYear And aceNo=@parAceNo ", actPayeeFun.KeyParams(AceYear, AceNo), Nothing, parSqlTrans)
        End Sub
    End Class

End Namespace
