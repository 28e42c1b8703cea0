Imports System.Web.UI.WebControls
Imports MyDBTools
Imports MyDBTools.DBSQLTool
Imports MyExtensionsTools
Imports MyEnumTools
Imports MyCoreTools.EnumFun

Namespace Global.UI.ActPayee.UC

    ''' <summary>
    ''' The fields of one batch (actPayeeMain). The page sets AceYear, AceNo and PageAction on every
    ''' request; while it adds or edits (Insert/Update) the fields keep what the user typed, else they
    ''' show the stored batch, read-only.
    ''' </summary>
    Partial Public Class UCActPayeeMain
        Inherits System.Web.UI.UserControl

        ''' <summary>
        ''' Year, number, count and total are labels: the user sees them but cannot type them.
        ''' </summary>
        Protected WithEvents ctl_AceYear As Label
        Protected WithEvents ctl_AceNo As Label
        Protected WithEvents ctl_AceWordNum As TextBox
        Protected WithEvents ctl_AceSDate As TextBox
        Protected WithEvents ctl_AceEDate As TextBox
        Protected WithEvents ctl_AceKind As DropDownList
        Protected WithEvents ctl_AceMemo As TextBox
        Protected WithEvents ctl_AceDataCnt As Label
        Protected WithEvents ctl_AceMoney As Label

        Public Property PageParamsBox As MyCoreTools.ParamBox
        Public Property PageAction As PageAction

        ''' <summary>
        ''' Kept in ViewState so the value survives postbacks; an unset or non-numeric value reads
        ''' as 0.
        ''' </summary>
        Public Property AceYear As Integer
            Get
                Return Val(ViewState("AceYear") & "")
            End Get
            Set(ByVal value As Integer)
                ViewState("AceYear") = value
            End Set
        End Property

        ''' <summary>
        ''' Stored like AceYear. AddData assigns it, so a new batch's number lasts across postbacks.
        ''' </summary>
        Public Property AceNo As Integer
            Get
                Return Val(ViewState("AceNo") & "")
            End Get
            Set(ByVal value As Integer)
                ViewState("AceNo") = value
            End Set
        End Property

        ''' <summary>The expense kind the page is fixed to ("" for any); a new batch takes it.</summary>
        Public Property AceKind As String

        ''' <summary>
        ''' Trimmed, so leading and trailing spaces are never saved.
        ''' </summary>
        Public ReadOnly Property AceWordNum As String
            Get
                Return ctl_AceWordNum.Text.Trim
            End Get
        End Property

        ''' <summary>
        ''' Kept in the label's text rather than in ViewState, and Val reads an empty label as 0.
        ''' </summary>
        Public Property aceDataCnt As Integer
            Get
                Return Val(ctl_AceDataCnt.Text)
            End Get
            Set(ByVal value As Integer)
                ctl_AceDataCnt.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Shown with at most two decimals and no trailing zeros: 1200 shows "1200" and 1.234 shows
        ''' "1.23". The getter reads the label back, so 1.234 returns as 1.23.
        ''' </summary>
        Public Property aceMoney As Double
            Get
                Return Val(ctl_AceMoney.Text)
            End Get
            Set(ByVal value As Double)
                ctl_AceMoney.Text = value.ToString("0.##")
            End Set
        End Property

        ''' <summary>
        ''' Only Insert and Update count as editing; every other action shows the stored batch
        ''' read-only.
        ''' </summary>
        Private ReadOnly Property Editing As Boolean
            Get
                Return PageAction = PageAction.Insert OrElse PageAction = PageAction.Update
            End Get
        End Property

        ''' <summary>
        ''' The kind list is filled on the first request only. Its items then survive postbacks in
        ''' the list's own state, and only level-1 kinds are listed.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            If Not IsPostBack Then
                MyWebTools.DDLTools.BindData(ctl_AceKind, DB.ActPayee.DAT.DAL.CodActPayeeKind.GetSelectDataForDDL(strSql:=" And pekLevel =1"), "......")
            End If
        End Sub

        Private Sub UCActPayeeMain_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
            ' Outside add or edit, the fields are reloaded from the database on each render, which
            ' replaces posted values. While editing nothing is reloaded, so typed text survives
            ' postbacks.
            If Not Editing Then LoadData()
            For Each objCtrl As WebControl In {ctl_AceWordNum, ctl_AceSDate, ctl_AceEDate, ctl_AceKind, ctl_AceMemo}
                objCtrl.Enabled = Editing
            Next
            ' While editing, the kind stays locked when the page fixes AceKind, so a fixed kind
            ' cannot be changed.
            ctl_AceKind.Enabled = Editing AndAlso AceKind = ""
            ' Set on each render, so the labels show the number AddData assigned.
            ctl_AceYear.Text = AceYear
            ctl_AceNo.Text = AceNo
        End Sub

        ''' <summary>A new batch: the next aceNo of the year and empty fields.</summary>
        Public Sub AddData()
            Dim colParams As New DBBaseTool.ParameterCollection
            colParams.Add(GetSqlParameter("@parAceYear", AceYear, SqlDbType.SmallInt))
            ' The highest number of the year plus one, or 1 for a year with no batch: batches 1, 2
            ' and 7 give 8. The number is only read here; SaveData inserts the row later.
            AceNo = GetDBTable(" Select IsNull(Max(aceNo),0)+1 From actPayeeMain Where aceYear=@parAceYear ", colParams).Rows(0)(0)
            ShowData(Nothing)
            ' Set after ShowData has cleared the kind, so the fixed kind, or "" for any, is
            ' preselected.
            ctl_AceKind.SelectedValue = AceKind
        End Sub

        Public Sub EditData()
            LoadData()
        End Sub

        ''' <summary>
        ''' An AceNo of 0 or less skips the query and clears the fields; so does a batch that is not
        ''' found.
        ''' </summary>
        Private Sub LoadData()
            Dim dt As DataTable = If(AceNo > 0, DB.ActPayee.DAT.DAL.ActPayeeMain.GetSelectDT(AceYear, AceNo, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing), Nothing)
            ShowData(If(dt IsNot Nothing AndAlso dt.Rows.Count > 0, dt.Rows(0), Nothing))
        End Sub

        Private Sub ShowData(ByVal parRow As DataRow)
            ' & "" turns a DBNull into an empty string, so the boxes always get text.
            ctl_AceWordNum.Text = If(parRow Is Nothing, "", parRow("aceWordNum") & "")
            ' Stored dates are shown as slash-separated ROC dates, the form that DateOrNothing
            ' converts back on save.
            ctl_AceSDate.Text = If(parRow Is Nothing, "", ExtenDate.ToMyChineseDate(parRow("aceSDate") & "", EnumDate.DateSplitSymbol.Slash))
            ctl_AceEDate.Text = If(parRow Is Nothing, "", ExtenDate.ToMyChineseDate(parRow("aceEDate") & "", EnumDate.DateSplitSymbol.Slash))
            ctl_AceKind.SelectedValue = If(parRow Is Nothing, "", parRow("aceKind") & "")
            ctl_AceMemo.Text = If(parRow Is Nothing, "", parRow("aceMemo") & "")
            ' Count and total come from the stored row; a new batch shows 0 for both.
            aceDataCnt = If(parRow Is Nothing, 0, Val(parRow("aceDataCnt") & ""))
            aceMoney = If(parRow Is Nothing, 0, Val(parRow("aceMoney") & ""))
        End Sub

        ''' <summary>Inserts the batch (PageAction Insert) or updates its fields (Update).</summary>
        Public Sub SaveData(ByVal parSqlTrans As SqlClient.SqlTransaction)
            ' The key comes from AceYear and AceNo, so AddData must already have assigned AceNo
            ' before an Insert.
            Dim colParams As DBBaseTool.ParameterCollection = DB.ActPayee.DAT.actPayeeFun.KeyParams(AceYear, AceNo)
            colParams.Add(GetSqlParameter("@parAceWordNum", AceWordNum, SqlDbType.VarChar))
            colParams.Add(GetSqlParameter("@parAceKind", ctl_AceKind.SelectedValue, SqlDbType.VarChar))
            ' Empty or invalid dates are stored as NULL.
            colParams.Add(GetSqlParameter("@parAceSDate", DateOrNothing(ctl_AceSDate.Text), SqlDbType.DateTime))
            colParams.Add(GetSqlParameter("@parAceEDate", DateOrNothing(ctl_AceEDate.Text), SqlDbType.DateTime))
            colParams.Add(GetSqlParameter("@parAceMemo", ctl_AceMemo.Text.Trim, SqlDbType.NVarChar))
            ' Count and total are written only by the Insert below; the Update leaves the stored
            ' values as they are.
            colParams.Add(GetSqlParameter("@parAceDataCnt", aceDataCnt, SqlDbType.Int))
            colParams.Add(GetSqlParameter("@parAceMoney", aceMoney, SqlDbType.Decimal))
            ' Any PageAction other than Insert or Update writes nothing.
            If PageAction = PageAction.Insert Then
                GetDBExec(" Insert Into actPayeeMain (aceYear, aceNo, aceWordNum, aceKind, aceSDate, aceEDate, aceMemo, aceDataCnt, aceMoney) " &
                          " Values (@parAceYear, @parAceNo, @parAceWordNum, @parAceKind, @parAceSDate, @parAceEDate, @parAceMemo, @parAceDataCnt, @parAceMoney) ", colParams, Nothing, parSqlTrans)
            ElseIf PageAction = PageAction.Update Then
                GetDBExec(" Update actPayeeMain Set aceWordNum=@parAceWordNum, aceKind=@parAceKind, aceSDate=@parAceSDate, aceEDate=@parAceEDate, aceMemo=@parAceMemo " &
                          " Where aceYear=@parAceYear And aceNo=@parAceNo ", colParams, Nothing, parSqlTrans)
            End If
        End Sub

        Public Sub DeleteData(ByVal parSqlTrans As SqlClient.SqlTransaction)
            ' Removes only the header row; the detail rows in actPayeeDtl are not touched here.
            GetDBExec(" Delete From actPayeeMain Where aceYear=@parAceYear And aceNo=@parAceNo ", DB.ActPayee.DAT.actPayeeFun.KeyParams(AceYear, AceNo), Nothing, parSqlTrans)
        End Sub

        ''' <summary>A ROC date "113/01/05" as "2024/01/05", or Nothing (NULL) when empty or invalid.</summary>
        Private Shared Function DateOrNothing(ByVal parRocDate As String) As String
            Dim strDate As String = ExtenDate.ToMyWesternDate(parRocDate, EnumDate.DateSplitSymbol.Slash)
            ' An empty conversion result becomes Nothing, so the DateTime parameter is NULL rather
            ' than an empty string.
            Return If(strDate = "", Nothing, strDate)
        End Function
    End Class

End Namespace
