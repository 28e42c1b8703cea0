' Lets a user upload an Excel workbook of payee lines, save it on the server, and load its rows
' into payee-detail tables. The rows carry the plan, outlay and sub-kind picked in the dropdowns.
' Page_Load reads the batch keys (year, number, session key, table name) from the query string on
' every request, before any click handler uses them. Rows then sit in two tables named from
' strDefTableName: "<name>UnSelect", shown in GridView1, and "<name>Select", shown in GridView2.
' The selection and removal buttons move rows between the two by calling actPayeeDtlTemp.
' PreRender rebinds both grids after the handlers have run, and BtnSave puts the Select rows into
' Session under the query-string key.
Imports System.Web.UI.WebControls

Public Class FrmExcelImport
    Inherits System.Web.UI.Page
#Region "宣告需要傳遞的參數"
    ''' <summary>
    ''' Batch keys taken from the query string on each load; Val turns a missing or non-numeric
    ''' value into 0.
    ''' </summary>
    Dim intDefAceYear As Integer
    Dim intDefAceNo As Integer
    ''' <summary>
    ''' Session key under which ExcelVersonOne and BtnSave store the batch's Select rows as a
    ''' DataTable.
    ''' </summary>
    Dim strDefSessionID As String

#End Region

#Region "系統參數宣告"

    ''' <summary>
    ''' PreRender binds the grids only while this is True; BtnSave clears it because the page is
    ''' closing.
    ''' </summary>
    Dim bolBindGrid As Boolean = True

#End Region

#Region "定義程式內通用參數"

    ''' <summary>
    ''' Base table name; methods append "Select" or "UnSelect" to it and concatenate the result into
    ''' SQL text.
    ''' </summary>
    Dim strDefTableName As String

#End Region
#Region "自訂函式"
    ''' <summary>
    ''' Turns a comma-separated app setting into a prefix filter. For example, setting "A1, B2" with
    ''' field plnPlanCode gives " And (plnPlanCode Like 'A1%' Or plnPlanCode Like 'B2%')". Each item
    ''' is trimmed, so an empty item yields Like '%'. When the setting is missing or empty, the
    ''' result is "" and no filter is added.
    ''' </summary>
    Private Function GetAppSettingToSqlTxt(ByVal parAppSettingName As String, ByVal parFieldName As String) As String

        Dim strValue As String = MyWebTools.ConfigTool.GetAppSettingVal(parAppSettingName)

        Dim strDefToSqlTxts As String = ""

        ' A string compared with Nothing in VB is compared as "", so an empty setting is skipped
        ' here as well as a missing one.
        If strValue <> Nothing Then
            Dim strSplit() As String = strValue.Split(",")
            For liLoop As Integer = 0 To UBound(strSplit)
                ' The " Or " joiner goes in only after the first term, so the list never starts
                ' with Or.
                If strDefToSqlTxts <> Nothing Then
                    strDefToSqlTxts &= " Or "
                End If
                strDefToSqlTxts &= parFieldName & " Like '" & Trim(strSplit(liLoop)) & "%'"

            Next
        End If

        ' The " And (...)" wrapper lets callers append the result straight after an existing
        ' condition.
        If strDefToSqlTxts <> Nothing Then
            strDefToSqlTxts = " And (" & strDefToSqlTxts & ")"
        End If

        Return strDefToSqlTxts

    End Function

    ''' <summary>
    ''' Brackets the sheet name for an OLE DB query and doubles any "]" so it cannot close the
    ''' identifier early. For example, "Sheet1$" becomes "[Sheet1$]" and "a]b" becomes "[a]]b]";
    ''' Nothing becomes "[]" through the &amp; "" concatenation.
    ''' </summary>
    Private Function QuoteSheetName(ByVal parSheetName As String) As String
        Return "[" & (parSheetName & "").Replace("]", "]]") & "]"
    End Function

#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' These run on every request, postbacks included, so every click handler sees the same
        ' batch keys.
        intDefAceYear = Val(Request("aceYear") & "")
        intDefAceNo = Val(Request("AceNo") & "")
        strDefSessionID = (Request("SessionID") & "")


        ' An empty table name falls back to ZTempActPayeeDtl.
        strDefTableName = (Request("tablename") & "")

        If strDefTableName & "" = "" Then
            strDefTableName = "ZTempActPayeeDtl"
            '防止測試上傳，打不到Request("tablename")，而無法執行PROC
        End If

        ' Only letters, digits and underscores pass, because the name is concatenated into
        ' statements as a table identifier. For example, "Tmp-1" fails and falls back to
        ' ZTempActPayeeDtl.
        If Not System.Text.RegularExpressions.Regex.IsMatch(strDefTableName, "^\w+$") Then
            strDefTableName = "ZTempActPayeeDtl"
        End If

        ' Dropdowns are filled only on the first request; on postbacks they keep their items and
        ' selection through view state.
        If IsPostBack = False Then

            '計畫編號
            Dim whereTxt As String = GetAppSettingToSqlTxt("ActPayeePlanTerms", "plnPlanCode")
            ' Plans for the session's default year whose category ends in 2 ("_" matches any one
            ' character). The ActPayeePlanTerms prefix filter is applied as well.
            Dim dt As DataTable = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanDT(Nothing, MySessionTools.SessionManager.Default_Year, Nothing, Nothing, Nothing, Nothing, ":", False, 1, " A.plnCategory Like '%_2'" & whereTxt, Nothing, False, False)
            MyWebTools.DDLTools.BindData(DDLPlanName, dt, "......", Nothing, False, False)

            Dim selectTxt As String
            whereTxt = GetAppSettingToSqlTxt("ActPayeeOulTerms", "oulOutlayCode")
            ' Each outlay item's value is "version:code", for example "112:O05". UpdateGrid1Data
            ' and SplitCode later split this on the colon.
            selectTxt = " DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name "

            dt = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT(selectTxt, MySessionTools.SessionManager.Default_Year, Nothing, Nothing, Nothing, Nothing, Nothing, ":", False, 1, whereTxt, Nothing)

            MyWebTools.DDLTools.BindData(ctl_AcvOutlayCode, dt, "......", Nothing, False, False)

            BL.SetDLLData.Biz.basPayKindName.LoadDDLPayKind(ctl_acnPayKind, True)


            '匯款人員種類
            whereTxt = MyWebTools.ConfigTool.GetAppSettingVal("acnSubKindWhereSql")
            ' The acnSubKindWhereSql setting is passed through as raw WHERE text.
            dt = DB.ActPayee.DAT.DAL.CodActPayeeKind.GetSelectDataForDDL(Nothing, Nothing, whereTxt, Nothing, Nothing, Nothing, Nothing, Nothing)
            MyWebTools.DDLTools.BindData(ctl_acnSubKind, dt, "......", Nothing, False, False)

        End If

    End Sub

    ''' <summary>
    ''' PreRender runs after the click handlers, so the grids show the tables as each handler left
    ''' them in this request.
    ''' </summary>
    Private Sub FrmExcelImport_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If bolBindGrid Then
            BindGrid1Data()
            BindGrid2Data()
        End If
    End Sub

    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Dim msg = ""

        ' The messages accumulate, so the user sees all missing choices at once.
        If Me.DDLPlanName.SelectedValue = "" Then msg = "請選擇計畫資料。" & vbCrLf
        If Me.ctl_AcvOutlayCode.SelectedValue = "" Then msg &= "請選擇用途別資料。" & vbCrLf
        If Me.ctl_acnSubKind.SelectedValue = "" Then msg &= "請選擇費用種類。" & vbCrLf


        ' Any missing choice stops the upload before the file is saved.
        If msg <> Nothing Then
            MyWebTools.WebMsgBox.Show(msg)

            Exit Sub
        End If

        ' With no DefUploadFolder setting, files go to UploadFiles under the page's folder; a set
        ' value is mapped as a virtual path.
        Dim strSaveToFolder As String = MyWebTools.ConfigTool.GetAppSettingVal("DefUploadFolder") & ""
        If strSaveToFolder = "" Then
            strSaveToFolder = Server.MapPath(".") & "\UploadFiles\"
        Else
            strSaveToFolder = Server.MapPath(strSaveToFolder)
        End If

        If IO.Directory.Exists(strSaveToFolder) = False Then
            IO.Directory.CreateDirectory(strSaveToFolder)
        End If

        Dim vFilePath As String = fuFile.PostedFile.FileName    ' 完整路徑
        Dim vFilePath_NoFileName As String  ' 只有路徑
        Dim vFileName_NoPath As String      ' 只有檔案名
        Dim vFileName_NoPath_NoExt As String  ' 只有檔案名-副檔名
        Dim vFileExtension As String        ' 副檔名
        Dim vContentType As String = fuFile.PostedFile.ContentType
        Dim vSizeInKb As Double = Math.Round((fuFile.PostedFile.ContentLength) / 1024, 2)
        Dim vNewFileName As String

        ' The posted name may be a full client path or a bare name; the last backslash piece is
        ' the file name either way.
        Dim strSplit() As String = vFilePath.Split("\")
        vFileName_NoPath = strSplit(UBound(strSplit))  ' 遞回之最後一項即為 檔案名

        ' For example, "C:\data\pay.xlsx" gives the name "pay.xlsx" and the path "C:\data\".
        vFilePath_NoFileName = Strings.Left(vFilePath, Len(vFilePath) - Len(vFileName_NoPath))

        ' The extension is the text after the last dot, so "pay.xlsx" gives "xlsx".
        strSplit = vFileName_NoPath.Split(".")
        vFileExtension = strSplit(UBound(strSplit))

        ' Only the extension's length is removed, so the dot stays: "pay.xlsx" gives "pay.". This
        ' is why the success message can append the extension directly.
        vFileName_NoPath_NoExt = Strings.Left(vFileName_NoPath, Len(vFileName_NoPath) - Len(vFileExtension))

        ' With no file chosen, the name is "", so the extension and this part are both "". A name
        ' without a dot, such as "pay", also lands here: the whole name becomes the extension and
        ' this part is "".
        If vFileName_NoPath_NoExt = Nothing Then
            msg = "您尚未指定上傳檔案。"
            MyWebTools.WebMsgBox.Show(msg)
            Exit Sub
        End If

        ' CheckFileExtension returns the literal "OK" on success; any other value is the message
        ' to show.
        msg = CheckFileExtension(vFileName_NoPath)
        If msg <> "OK" Then
            MyWebTools.WebMsgBox.Show(msg)
            Exit Sub
        End If

        ''-------

        vNewFileName = Format(Today, "yyyyMMdd-HHmmss") & "-" & System.Guid.NewGuid.ToString & "." & vFileExtension


        ' Save File
        fuFile.PostedFile.SaveAs(strSaveToFolder & vNewFileName)
        ' The saved path is kept in this label so that later postbacks (ExcelVersonOne,
        ' GetRawDataDT, SaveExcelToTempTable) can find the file.
        lbFilePath.Text = strSaveToFolder & vNewFileName

        ' upload sucessful!  
        Message.Text = vFileName_NoPath_NoExt & vFileExtension & " 上傳成功<br>"

        ' The stored path is split again into folder and generated file name for the OLE DB
        ' connection.
        vFileName_NoPath = lbFilePath.Text.Split("\")(UBound(lbFilePath.Text.Split("\")))
        vFilePath_NoFileName = Strings.Left(lbFilePath.Text, Len(lbFilePath.Text) - Len(vFileName_NoPath))

        '取出Excel裡面分頁名稱清單
        Dim dt As DataTable = GetAllTableName(vFilePath_NoFileName, vNewFileName)

        '取出Excel裡面分頁名稱清單
        MyWebTools.DDLTools.BindData(ddl_WorkSheet, dt, Nothing, Nothing, False, False)

        ' Only "1" runs the import; "2" and any other value leave the file saved and the sheet
        ' list bound, with nothing copied to the database.
        Dim strVersion As String = DDLExcelVersion.SelectedValue
        Select Case strVersion
            Case "1"
                ExcelVersonOne()
            Case "2"
            Case Else
        End Select


    End Sub

    ''' <summary>
    ''' Bulk-copies the uploaded sheet into a SQL staging table and adds columns holding the
    ''' dropdown choices. It then inserts the rows into "&lt;name&gt;Select", joined with payee,
    ''' bank and department data, drops the staging table, and refreshes the Session copy.
    ''' </summary>
    Private Sub ExcelVersonOne()
        Dim strTableName As String = ""
        Dim selectTxt As String
        selectTxt = " Select 
       * 
"
        ' All later statements use the table name this call returns, not the "ZExcelData" passed
        ' in.
        strTableName = MyFileEngineFun.SqlBulkCopyFun.SqlBulkCopyData(lbFilePath.Text, selectTxt, Nothing, Nothing, "ZExcelData")

        '----------補計畫、用途別
        ' 計畫
        Dim intAcvOutlayYear As Integer = 0
        Dim strAcvOutlayCode As String = ""
        Dim strAcvPlanCode As String = ""

        ' Both calls write the same year variable, so the outlay's year overrides the plan's.
        MySplitTools.PlanOulCodeTool.SplitCode(DDLPlanName.SelectedValue, intAcvOutlayYear, strAcvPlanCode)
        MySplitTools.PlanOulCodeTool.SplitCode(Me.ctl_AcvOutlayCode.SelectedValue, intAcvOutlayYear, strAcvOutlayCode)


        Dim strSQL As String = ""

        ' The staging table must not already have columns with these five names, or the ALTER
        ' fails.
        strSQL = " Alter Table " & strTableName & " Add acvOutlayYear smallint ; " & vbCrLf
        strSQL &= " Alter Table " & strTableName & " Add acvPlanCode varchar(30) ; " & vbCrLf
        strSQL &= " Alter Table " & strTableName & " Add acvOutlayCode varchar(30) ; " & vbCrLf
        strSQL &= " Alter Table " & strTableName & " Add acnSubKind varchar(2) ; " & vbCrLf
        strSQL &= " Alter Table " & strTableName & " Add acnInputSourFlag varchar(1) ; " & vbCrLf

        ' This runs as its own call before the UPDATE that sets the new columns.
        MyDBTools.DBSQLTool.GetDBExec(strSQL)

        '----------補計畫、用途別
        strSQL = " Update " & strTableName & " Set " & vbCrLf
        ' There is no WHERE clause, so every staged row gets the same plan, outlay, sub-kind and
        ' source flag '1'.
        strSQL &= "       acvOutlayYear =@parAcvOutlayYear " & vbCrLf
        strSQL &= "       , acvPlanCode =@parAcvPlanCode " & vbCrLf
        strSQL &= "       , acvOutlayCode= @parAcvOutlayCode" & vbCrLf
        strSQL &= "       , acnSubKind    = @parAcnSubKind " & vbCrLf
        strSQL &= "       , acnInputSourFlag ='1' "

        Dim paras As New MyDBTools.DBBaseTool.ParameterCollection
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvOutlayYear", intAcvOutlayYear, SqlDbType.SmallInt))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvPlanCode", strAcvPlanCode, SqlDbType.VarChar))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvOutlayCode", strAcvOutlayCode, SqlDbType.VarChar))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcnSubKind", Me.ctl_acnSubKind.SelectedValue, SqlDbType.VarChar))
        MyDBTools.DBSQLTool.GetDBExec(strSQL, paras)


        ' Failures in numbering, the insert or the read-back are shown to the user. The bulk copy,
        ' ALTER and UPDATE above are outside this Try.
        Try


            ' Base line number for this batch, taken from the session's table and the detail
            ' table; the sheet's DataNo values are added to it.
            Dim intAcdNo As Integer = DB.ActPayee.DAT.actPayeeFun.GetNewMaxAcdNoInEditStatus(Session(strDefSessionID), strDefTableName)
            ' The target is the "<name>Select" table.
            Dim selectFieldTxt As String = strDefTableName & "Select"

            Dim mySql As New System.Text.StringBuilder
            With mySql
                .AppendLine("Insert Into " & selectFieldTxt)
                .AppendLine("( ")
                .AppendLine("     aceYear")
                .AppendLine("   , aceNo")
                .AppendLine("   , acdNo")
                .AppendLine("   , acnDepositor")
                .AppendLine("   , acnDepositorNo")
                .AppendLine("   , acnBankName")
                .AppendLine("   , acnBankCode")
                .AppendLine("   , acnBranchCode")
                .AppendLine("   , acnPayName")
                .AppendLine("   , acnMoney")
                .AppendLine("   , acnTransferMoney")
                .AppendLine("   , acnPayFeeFlag")
                .AppendLine("   , acnPayFeeMoney")
                .AppendLine("   , acnPayTaxMoney")
                .AppendLine("   , acnDepositorType")
                .AppendLine("   , acnPayCode")
                .AppendLine("   , acnPayMethod")
                .AppendLine("   , acnPayID")
                .AppendLine("   , acnPayKind")
                .AppendLine("   , acnInvoiceNo")
                .AppendLine("   , acnEMail")
                .AppendLine("   , acnAddress")
                .AppendLine("   , acnAreaCode")
                .AppendLine("   , acnTel")
                .AppendLine("   , acnDepCode")
                .AppendLine("   , acnDepName")
                .AppendLine("   , acnEmpCode")
                .AppendLine("   , acnEmpName")
                .AppendLine("   , acnMemo")
                .AppendLine("   , acvOutlayYear")
                .AppendLine("   , acvPlanCode")
                .AppendLine("   , acvOutlayCode")
                .AppendLine("   , acnSubKind")
                .AppendLine("   , acnInputSourFlag")
                .AppendLine(") ")
                .AppendLine("   SELECT")
                .AppendLine("       @parAceYear         AS aceYear")
                .AppendLine("   , @parAceNo 	        AS aceNo")
                ' Line numbers are offset by the base: a base of 5 with DataNo 1, 2 and 3 gives
                ' acdNo 6, 7 and 8.
                .AppendLine("   , Z.DataNo + @parAcdNo 	AS acdNo")
                .AppendLine("   , PB.paydDepositor		AS acnDepositor")
                .AppendLine("   , PB.paydDepositorNo	AS acnDepositorNo")
                ' The payee bank row's name is used unless it is null or empty, in which case
                ' codBankName is looked up by bank number. For example, '' with bank number 004
                ' uses codBankName's name for 004.
                .AppendLine("   , IsNull(NullIF(PB.paydBankName,''), BN.bnkBankName)		AS acnBankName")
                .AppendLine("   , PB.paydBankNo			AS acnBankCode")
                .AppendLine("   , PB.paydBankSubNo		AS acnBranchCode")
                .AppendLine("   , NULL					AS acnPayName")
                ' The sheet must have the headers 金額 (amount), 所得稅 (income tax), 備註 (remark) and
                ' 員工編號 (employee number), or the insert fails.
                .AppendLine("   , Z.[金額]				AS acnMoney")
                .AppendLine("   , NULL					AS acnTransferMoney")
                .AppendLine("   , NULL					AS acnPayFeeFlag")
                .AppendLine("   , NULL					AS acnPayFeeMoney")
                .AppendLine("   , Z.[所得稅]			As acnPayTaxMoney")
                .AppendLine("   , NULL					AS acnDepositorType")
                .AppendLine("   , PN.payCode			As acnPayCode")
                .AppendLine("   , NULL					AS acnPayMethod")
                .AppendLine("   , PN.payID				AS acnPayID")
                .AppendLine("   , PN.payKind			AS acnPayKind")
                .AppendLine("   , NULL					AS acnInvoiceNo")
                .AppendLine("   , PN.payEMail			AS acnEMail")
                .AppendLine("   , PN.payAddress			AS acnAddress")
                .AppendLine("   , NULL					AS acnAreaCode")
                .AppendLine("   , PN.payTel1			AS acnTel")
                .AppendLine("   , PN.dptCode			AS acnDepCode")
                .AppendLine("   , DN.dptName			AS acnDepName")
                ' The employee code and the pay code both come from basPayName.payCode.
                .AppendLine("   , PN.payCode			As acnEmpCode")
                .AppendLine("   , PN.payName			AS acnEmpName")
                .AppendLine("   , Z.[備註]				As acnMemo")
                .AppendLine("   , Z.acvOutlayYear")
                .AppendLine("   , Z.acvPlanCode")
                .AppendLine("   , Z.acvOutlayCode")
                .AppendLine("   , Z.acnSubKind")
                .AppendLine("   , Z.acnInputSourFlag")
                .AppendLine("   FROM " & strTableName & " Z")
                ' With LEFT JOINs, an employee number that has no match is still inserted, with
                ' null payee and bank fields. A payCode with several basPayBank rows takes only
                ' the first (lowest account number), so each sheet row gives one detail row.
                .AppendLine("   LEFT JOIN basPayName PN ON Z.[員工編號]=PN.payCode ")
                .AppendLine("   LEFT JOIN (Select *, ROW_NUMBER() Over (Partition By payCode Order By paydDepositorNo) As BankNo From basPayBank) PB ON PB.payCode = Z.[員工編號] And PB.BankNo = 1")
                .AppendLine("   LEFT JOIN codDepartName DN ON PN.dptCode=DN.dptCode")
                ' The bank lookup is keyed on the chosen bank row, so with no bank row it also
                ' yields null.
                .AppendLine("   LEFT JOIN codBankName AS BN ON BN.bnkBankNo= PB.paydBankNo")
                .AppendLine("   ; ")

                ' The drop is in the same call as the insert and runs only if execution gets past
                ' it.
                .AppendLine(" Drop Table " & strTableName & ";")
            End With


            Dim paras1 As New MyDBTools.DBBaseTool.ParameterCollection
            ' Parameter types match the key columns: year and line number are smallint, the batch
            ' number is int.
            paras1.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceYear", intDefAceYear, SqlDbType.SmallInt))
            paras1.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceNo", intDefAceNo, SqlDbType.Int))
            paras1.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcdNo", intAcdNo, SqlDbType.SmallInt))
            MyDBTools.DBSQLTool.GetDBExec(mySql.ToString, paras1)

            '----
            Dim dt As DataTable = DB.ActPayee.DAT.actPayeeDtlTemp.GetSelectDT(strDefTableName, intDefAceYear, intDefAceNo, 0, Nothing, Nothing, " aceYear, aceNo, acdNo ", Nothing, Nothing, Nothing, Nothing)
            ' Same read as BtnSave, so the Session copy includes the rows just inserted.
            Session(strDefSessionID) = dt

            mySql = Nothing
            MyWebTools.WebMsgBox.Show("匯入成功，如果不繼續上傳檔案，請關掉本頁面，回到主畫面。")
        Catch ex As Exception

            MyWebTools.WebMsgBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds a SELECT over the chosen sheet with the dropdown values added as constant columns,
    ''' and reads it through OLE DB from the file named in lbFilePath.
    ''' </summary>
    Private Function SaveExcelToTempTable() As String

        Dim strRtn As String

        ' 依時間命名
        Dim TableName As String = Format(System.DateTime.Now, "ZExcelTable_yyyyMMddHHmmssfffffff")

        '----------補計畫、用途別
        ' 計畫
        Dim intAcvOutlayYear As Integer = 0
        Dim strAcvOutlayCode As String = ""
        Dim strAcvPlanCode As String = ""

        ' As in ExcelVersonOne, the outlay's year overrides the plan's year.
        MySplitTools.PlanOulCodeTool.SplitCode(DDLPlanName.SelectedValue, intAcvOutlayYear, strAcvPlanCode)
        MySplitTools.PlanOulCodeTool.SplitCode(Me.ctl_AcvOutlayCode.SelectedValue, intAcvOutlayYear, strAcvOutlayCode)


        Dim strSQL As String = ""
        strSQL = " Select 
       * 
       , " & intAcvOutlayYear & "    As acvOutlayYear
       , " & strAcvPlanCode & "   As acvPlanCode
       , " & strAcvOutlayCode & "    As acvOutlayCode
       , " & Me.ctl_acnSubKind.SelectedValue & " As acnSubKind
 From " & QuoteSheetName(ddl_WorkSheet.SelectedValue) & " 
"
        '----------use oledb 
        Dim vFileName_NoPath As String = lbFilePath.Text.Split("\")(UBound(lbFilePath.Text.Split("\")))
        Dim vFilePath_NoFileName As String = Strings.Left(lbFilePath.Text, Len(lbFilePath.Text) - Len(vFileName_NoPath))

        ' FileExtensionType.None is passed here, while GetAllTableName derives the type from the
        ' file name.
        Dim myCn As OleDb.OleDbConnection = MyFileEngineFun.FileCnFun.GetFileCn(vFilePath_NoFileName, vFileName_NoPath, MyFileEngineFun.EnumFun.FileExtensionType.None, True)
        Dim dt As DataTable = MyDBTools.DBOLETool.GetDBTable(strSQL, Nothing, myCn)

        Return strRtn

    End Function

    Private Sub ExcelVersonTwo()
    End Sub

    ''' <summary>
    ''' Opens the saved workbook with the file type derived from its name and returns its sheet
    ''' list, which is bound to ddl_WorkSheet and later bracketed by QuoteSheetName.
    ''' </summary>
    Private Function GetAllTableName(ByVal parFilePath As String, ByVal parFullFileName As String) As DataTable
        '取得Excel所有分頁名稱 for 2003 or 2010
        Dim myCn As OleDb.OleDbConnection = MyFileEngineFun.FileCnFun.GetFileCn(parFilePath, parFullFileName, MyFileEngineFun.FileBaseFun.GetEnumFileExtensionType(parFullFileName), True)
        Dim dt As DataTable = MyFileEngineFun.FileBaseFun.GeAllTableName(myCn, parFullFileName, MyFileEngineFun.FileBaseFun.GetEnumFileExtensionType(parFullFileName))
        Return dt
    End Function

    ''' <summary>
    ''' Accepts only the extensions xls and xlsx, as returned by GetExtensionStr and trimmed.
    ''' Returns "OK" or a message, which btnUpload shows.
    ''' </summary>
    Private Function CheckFileExtension(ByVal parFileName As String) As String

        Dim msg As String = ""
        Dim vFileExtension As String = Trim(MyFileEngineFun.FileBaseFun.GetExtensionStr(parFileName))

        If vFileExtension <> "xls" AndAlso vFileExtension <> "xlsx" Then
            msg = "上傳檔案類型不符。本單元只能上傳Excel檔案類型。"
        End If

        If msg = "" Then msg = "OK"

        Return msg

    End Function


#Region "Grid1 UnSelect"


    ''' <summary>
    ''' Reads the chosen sheet directly through OLE DB, keeping rows whose 員工姓名 (employee name) is
    ''' not empty. In SQL, a NULL name also fails &lt;&gt;''.
    ''' </summary>
    Private Function GetRawDataDT(Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing) As DataTable

        '--------------------------parSelectTxt
        parSelectTxt = parSelectTxt & ""

        '----------------parWhereTxt 
        parWhereTxt &= " And [員工姓名] <>'' "


        '----------------parOrderTxt 
        parOrderTxt &= "  [員工代碼], [員工姓名]  "

        '----------------get SQL Txt 
        Dim selectSqlText As String = GetSelectSql(parSelectTxt, parWhereTxt, parOrderTxt)

        '----------------get data from  Excel 
        Dim vFileName_NoPath As String = lbFilePath.Text.Split("\")(UBound(lbFilePath.Text.Split("\")))
        ' The folder part, for example "D:\site\UploadFiles\" from the saved full path.
        Dim vFilePath_NoFileName As String = Strings.Left(lbFilePath.Text, Len(lbFilePath.Text) - Len(vFileName_NoPath))

        Dim myCn As OleDb.OleDbConnection = MyFileEngineFun.FileCnFun.GetFileCn(vFilePath_NoFileName, vFileName_NoPath, MyFileEngineFun.EnumFun.FileExtensionType.None, True)

        Dim dt As DataTable = MyDBTools.DBOLETool.GetDBTable(selectSqlText, Nothing, myCn)

        Return dt

    End Function

    ''' <summary>
    ''' Builds the sheet query. By default it prefixes each row with the page's year and number,
    ''' acdNo 0 and flag '2'. A non-empty parSelectTxt replaces that whole clause and must start
    ''' with Select. parWhereTxt must start with " And", because it follows "Where 1=1". With no
    ''' order, "Order By 1" sorts on the first column.
    ''' </summary>
    Private Function GetSelectSql(Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing) As String
        Dim strRtnSql As String = ""
        If parSelectTxt <> Nothing Then
            strRtnSql = parSelectTxt
        Else
            strRtnSql = " Select 
       " & intDefAceYear & " As aceYear, " & intDefAceNo & " As aceNo, 0 As acdNo 
       , '2' As acnInputSourFlag 
       , * 
"
            '2: Copy   
        End If

        strRtnSql &= " From " & QuoteSheetName(ddl_WorkSheet.SelectedValue) & " " & vbCrLf

        strRtnSql &= " Where 1=1 "
        If parWhereTxt <> Nothing Then strRtnSql &= parWhereTxt

        strRtnSql &= " Order By "
        If parOrderTxt <> Nothing Then
            strRtnSql &= parOrderTxt
        Else
            strRtnSql &= " 1 "
        End If

        Return strRtnSql

    End Function

    ''' <summary>
    ''' Copies depositor, account, bank and e-mail details onto every UnSelect row, matched by
    ''' employee code. Rows without a match get nulls through the LEFT JOIN.
    ''' </summary>
    Private Sub UpdateBankData(Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing)
        Dim strSQL As String = " UPDATE " & strDefTableName & "UnSelect SET " & vbCrLf
        strSQL &= "       " & strDefTableName & "UnSelect.acnDepositor = B.paydDepositor" & vbCrLf
        strSQL &= "       , " & strDefTableName & "UnSelect.acnDepositorNo=B.paydDepositorNo" & vbCrLf
        strSQL &= "       , " & strDefTableName & "UnSelect.acnBankName= B.paydBankName" & vbCrLf
        strSQL &= "       , " & strDefTableName & "UnSelect.acnBankCode=B.paydBankNo" & vbCrLf
        strSQL &= "       , " & strDefTableName & "UnSelect.acnBranchCode=B.paydBankSubNo" & vbCrLf

        strSQL &= "       , " & strDefTableName & "UnSelect.acnEmail=N.payEMail" & vbCrLf

        strSQL &= "       FROM " & strDefTableName & "UnSelect Z LEFT JOIN basPayBank B ON Z.acnEmpCode =B.payCode" & vbCrLf
        ' basPayName is reached through the bank row's payCode, so the e-mail is filled only when
        ' a bank row exists.
        strSQL &= "       LEFT JOIN basPayName N ON B.payCode=N.payCode" & vbCrLf

        MyDBTools.DBSQLTool.GetDBExec(strSQL, Nothing, parSqlCn)
    End Sub

    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        '----------處理Row帶入資料問題

        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Empty BoundField cells render as "&nbsp;", so it is stripped before the emptiness
            ' test.
            Dim strEmpCode As String = Trim(MyWebTools.ObjCtrlTool.GetCtrlVal(e.Row, "ctl_acnEmpCode") & "").Replace("&nbsp;", "")
            Dim strDepositorNo As String = Trim(MyWebTools.ObjCtrlTool.GetCtrlVal(e.Row, "ctl_AcnDepositorNo") & "").Replace("&nbsp;", "")
            ' A row missing either an employee code or an account number cannot be chosen. Its box
            ' is cleared and disabled, so Selected_Click never sees it as checked.
            If strDepositorNo = "" OrElse strEmpCode = "" Then
                Dim chkSelect As CheckBox = MyWebTools.ObjCtrlTool.FindCtrl(e.Row, "ctl_Select")
                MyWebTools.ObjCtrlTool.SetCtrlVal(chkSelect, False)
                MyWebTools.ObjCtrlTool.SetCtrlEnabled(chkSelect, False)
            Else
                MyWebTools.ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_Select", True)
            End If

        End If
    End Sub

    Protected Sub GridView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.SelectedIndexChanged


    End Sub

    ''' <summary>
    ''' Runs from PreRender with the UnSelect rows for the page's batch.
    ''' </summary>
    Private Sub BindGrid1Data(Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing)

        Dim dt As DataTable = GetUnSelectDataDT(parSqlCn)
        With GridView1
            .DataSource = dt
            .DataBind()
        End With
        MyWebTools.GridViewTool.EmptyGridShowHeader(GridView1)

    End Sub

    ''' <summary>
    ''' Lists the batch's flag-'2' UnSelect rows with display names for plan, outlay, pay kind and
    ''' sub-kind. Plan and outlay are matched on both year and code.
    ''' </summary>
    Private Function GetUnSelectDataDT(Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing)

        Dim strSQL As String = " SELECT  " & vbCrLf
        strSQL &= "       Z.* " & vbCrLf
        strSQL &= "       , PN.plnPlanName AS acvPlanName " & vbCrLf
        strSQL &= "       , O.oulOutlayName AS acvOutlayName " & vbCrLf
        strSQL &= "       , K.payKindName AS acnPayKindName" & vbCrLf
        strSQL &= "       , PK.pekName AS acnSubKindName" & vbCrLf
        strSQL &= "   FROM " & strDefTableName & "UnSelect Z " & vbCrLf
        strSQL &= "   LEFT JOIN codPlanCode PN ON Z.acvOutlayYear= PN.codCodeVer AND Z.acvPlanCode = PN.plnPlanCode " & vbCrLf
        strSQL &= "   LEFT JOIN codOutlayCode O ON Z.acvOutlayYear=O.codCodeVer AND Z.acvOutlayCode =O.oulOutlayCode " & vbCrLf
        strSQL &= "   LEFT JOIN basPayKindName K ON Z.acnPayKind= K.payKind " & vbCrLf
        strSQL &= "   LEFT JOIN codActPayeeKind PK ON Z.acnSubKind= PK.pekCode " & vbCrLf

        strSQL &= "   Where 1=1 And acnInputSourFlag='2' " & vbCrLf
        strSQL &= "       And aceYear=@parAceYear And aceNo=@parAceNo " & vbCrLf
        strSQL &= "   Order By acnEmpCode " & vbCrLf

        '--------
        Dim paras As New MyDBTools.DBBaseTool.ParameterCollection
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceYear", intDefAceYear, SqlDbType.SmallInt))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceNo", intDefAceNo, SqlDbType.Int))
        Return MyDBTools.DBSQLTool.GetDBTable(strSQL, paras, parSqlCn)

    End Function

    ''' <summary>
    ''' Writes the current dropdown choices to UnSelect rows. An AutoDataNo of 0 or less adds no
    ''' filter, so every row in the table is updated.
    ''' </summary>
    Private Sub UpdateGrid1Data(ByVal parAutoDataNo As Integer, Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing, Optional parSqlTrans As SqlClient.SqlTransaction = Nothing)

        Dim strSQL As String = " UPDATE " & strDefTableName & "UnSelect " & vbCrLf
        strSQL &= "       SET acnSubKind=@parAcnSubKind " & vbCrLf
        strSQL &= "       , acnPayKind=@parAcnPayKind " & vbCrLf
        strSQL &= "       , acvOutlayYear=@parAcvOutlayYear " & vbCrLf
        strSQL &= "       , acvPlanCode=@parAcvPlanCode " & vbCrLf
        strSQL &= "       , acvOutlayCode=@parAcvOutlayCode " & vbCrLf
        strSQL &= "        WHERE 1 = 1 " & vbCrLf
        If parAutoDataNo > 0 Then strSQL &= "AND AutoDataNo=@parAutoDataNo" & vbCrLf

        Dim paras As New MyDBTools.DBBaseTool.ParameterCollection
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcnSubKind", Me.ctl_acnSubKind.SelectedValue, SqlDbType.VarChar))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcnPayKind", Me.ctl_acnPayKind.SelectedValue, SqlDbType.VarChar))

        ' The String is assigned 0, giving "0"; Val later turns it back into the smallint year.
        Dim strAcvOutlayYear As String = 0
        Dim strAcvOutlayCode As String = ""
        Dim strAcvPlanCode As String = ""

        ' A value such as "112:P01" splits into year "112" and code "P01"; only the second piece
        ' is kept as the code. Without a colon, the whole value is the code and the year stays 0.
        strAcvPlanCode = DDLPlanName.SelectedValue
        Dim intPosition As Integer = strAcvPlanCode.IndexOf(":")
        If intPosition >= 0 Then
            strAcvOutlayYear = strAcvPlanCode.Split(":")(0)
            strAcvPlanCode = strAcvPlanCode.Split(":")(1)
        End If
        strAcvOutlayCode = Me.ctl_AcvOutlayCode.SelectedValue
        intPosition = strAcvOutlayCode.IndexOf(":")
        ' The outlay's year overrides the plan's: plan "112:P01" with outlay "113:O05" gives year
        ' 113.
        If intPosition >= 0 Then
            strAcvOutlayYear = strAcvOutlayCode.Split(":")(0)
            strAcvOutlayCode = strAcvOutlayCode.Split(":")(1)
        End If
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvOutlayYear", Val(strAcvOutlayYear), SqlDbType.SmallInt))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvPlanCode", strAcvPlanCode, SqlDbType.VarChar))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvOutlayCode", strAcvOutlayCode, SqlDbType.VarChar))

        If parAutoDataNo > 0 Then paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAutoDataNo", parAutoDataNo, SqlDbType.Int))

        MyDBTools.DBSQLTool.GetDBExec(strSQL, paras, parSqlCn, parSqlTrans)

    End Sub
    ''' <summary>
    ''' Same update as the AutoDataNo overload, but keyed on year, number and line number, and
    ''' always limited to flag-'2' rows.
    ''' </summary>
    Private Sub UpdateGrid1Data(ByVal parAceYear As Integer, ByVal parAceNo As Integer, ByVal parAcdNo As Integer, Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing, Optional parSqlTrans As SqlClient.SqlTransaction = Nothing)

        Dim strSQL As String = " UPDATE " & strDefTableName & "UnSelect " & vbCrLf
        strSQL &= "       SET acnSubKind=@parAcnSubKind " & vbCrLf
        strSQL &= "       , acnPayKind=@parAcnPayKind " & vbCrLf
        strSQL &= "       , acvOutlayYear=@parAcvOutlayYear " & vbCrLf
        strSQL &= "       , acvPlanCode=@parAcvPlanCode " & vbCrLf
        strSQL &= "       , acvOutlayCode=@parAcvOutlayCode " & vbCrLf
        strSQL &= "   WHERE 1 = 1 " & vbCrLf
        strSQL &= "       And acnInputSourFlag ='2' "
        If parAceYear > 0 Then strSQL &= "AND aceYear=@parAceYear" & vbCrLf
        ' A zero key adds no filter, so zeros widen the update. SelectedAll passes the page's year
        ' and number with acdNo 0, which updates every flag-'2' row of this batch in UnSelect.
        If parAceNo > 0 Then strSQL &= "AND aceNo=@parAceNo" & vbCrLf
        If parAcdNo > 0 Then strSQL &= "AND acdNo=@parAcdNo" & vbCrLf

        Dim paras As New MyDBTools.DBBaseTool.ParameterCollection
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcnSubKind", Me.ctl_acnSubKind.SelectedValue, SqlDbType.VarChar))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcnPayKind", Me.ctl_acnPayKind.SelectedValue, SqlDbType.VarChar))

        ' The same colon parsing as the other overload; the outlay's year wins.
        Dim strAcvOutlayYear As String = 0
        Dim strAcvOutlayCode As String = ""
        Dim strAcvPlanCode As String = ""

        strAcvPlanCode = DDLPlanName.SelectedValue
        Dim intPosition As Integer = strAcvPlanCode.IndexOf(":")
        If intPosition >= 0 Then
            strAcvOutlayYear = strAcvPlanCode.Split(":")(0)
            strAcvPlanCode = strAcvPlanCode.Split(":")(1)
        End If
        strAcvOutlayCode = Me.ctl_AcvOutlayCode.SelectedValue
        intPosition = strAcvOutlayCode.IndexOf(":")
        If intPosition >= 0 Then
            strAcvOutlayYear = strAcvOutlayCode.Split(":")(0)
            strAcvOutlayCode = strAcvOutlayCode.Split(":")(1)
        End If
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvOutlayYear", Val(strAcvOutlayYear), SqlDbType.SmallInt))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvPlanCode", strAcvPlanCode, SqlDbType.VarChar))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcvOutlayCode", strAcvOutlayCode, SqlDbType.VarChar))

        If parAceYear > 0 Then paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceYear", parAceYear, SqlDbType.SmallInt))
        If parAceNo > 0 Then paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceNo", parAceNo, SqlDbType.Int))
        If parAcdNo > 0 Then paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcdNo", parAcdNo, SqlDbType.SmallInt))

        MyDBTools.DBSQLTool.GetDBExec(strSQL, paras, parSqlCn, parSqlTrans)

    End Sub

    ''' <summary>
    ''' Same selectability rule as GridView1: rows with no employee code or account number cannot be
    ''' ticked for Remove_Click.
    ''' </summary>
    Private Sub GridView2_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView2.RowDataBound
        '----------處理Row帶入資料問題

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim strEmpCode As String = Trim(MyWebTools.ObjCtrlTool.GetCtrlVal(e.Row, "ctl_acnEmpCode") & "").Replace("&nbsp;", "")
            Dim strDepositorNo As String = Trim(MyWebTools.ObjCtrlTool.GetCtrlVal(e.Row, "ctl_AcnDepositorNo") & "").Replace("&nbsp;", "")
            If strDepositorNo = "" OrElse strEmpCode = "" Then
                Dim chkSelect As CheckBox = MyWebTools.ObjCtrlTool.FindCtrl(e.Row, "ctl_Select")
                MyWebTools.ObjCtrlTool.SetCtrlVal(chkSelect, False)
                MyWebTools.ObjCtrlTool.SetCtrlEnabled(chkSelect, False)
            Else
                MyWebTools.ObjCtrlTool.SetCtrlEnabled(e.Row, "ctl_Select", True)
            End If


        End If
    End Sub

    Protected Sub GridView2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView2.SelectedIndexChanged


    End Sub

    ''' <summary>
    ''' Runs from PreRender with the Select rows for the page's batch.
    ''' </summary>
    Private Sub BindGrid2Data(Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing)
        Dim dt As DataTable = GetSelectDataDT(parSqlCn)
        With GridView2
            .DataSource = dt
            .DataBind()
        End With
        MyWebTools.GridViewTool.EmptyGridShowHeader(GridView2)
    End Sub

    ''' <summary>
    ''' Lists the batch's flag-'2' Select rows with the same lookups as GetUnSelectDataDT, ordered
    ''' by the three key columns.
    ''' </summary>
    Private Function GetSelectDataDT(Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing)

        Dim strSQL As String = " SELECT  " & vbCrLf
        strSQL &= "       Z.* " & vbCrLf
        strSQL &= "       , PN.plnPlanName AS acvPlanName " & vbCrLf
        strSQL &= "       , O.oulOutlayName AS acvOutlayName " & vbCrLf
        strSQL &= "       , K.payKindName AS acnPayKindName" & vbCrLf
        strSQL &= "       , PK.pekName AS acnSubKindName" & vbCrLf

        strSQL &= "   FROM " & strDefTableName & "Select Z " & vbCrLf
        strSQL &= "       LEFT JOIN codPlanCode PN ON Z.acvOutlayYear= PN.codCodeVer AND Z.acvPlanCode = PN.plnPlanCode " & vbCrLf
        strSQL &= "       LEFT JOIN codOutlayCode O ON Z.acvOutlayYear=O.codCodeVer AND Z.acvOutlayCode =O.oulOutlayCode " & vbCrLf
        strSQL &= "       LEFT JOIN basPayKindName K ON Z.acnPayKind= K.payKind " & vbCrLf
        strSQL &= "       LEFT JOIN codActPayeeKind PK ON Z.acnSubKind= PK.pekCode " & vbCrLf

        strSQL &= "   Where 1=1 And acnInputSourFlag='2' " & vbCrLf
        strSQL &= "       And aceYear=@parAceYear And aceNo=@parAceNo " & vbCrLf
        strSQL &= "   Order By Z.aceYear, Z.aceNo, Z.acdNo " & vbCrLf
        '--------
        Dim paras As New MyDBTools.DBBaseTool.ParameterCollection
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceYear", intDefAceYear, SqlDbType.SmallInt))
        paras.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAceNo", intDefAceNo, SqlDbType.Int))

        Return MyDBTools.DBSQLTool.GetDBTable(strSQL, paras, parSqlCn)

    End Function

    Protected Sub ReMoveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReMoveAll.Click
        ' Every row of this batch: acdNo 0 adds no filter.
        DB.ActPayee.DAT.actPayeeDtlTemp.RemoveData(strDefTableName, intDefAceYear, intDefAceNo, 0, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The UnSelect update with the current dropdown values runs before SelectData is called with
    ''' the same keys. Unlike the upload, empty dropdown choices are not checked here.
    ''' </summary>
    Protected Sub SelectedAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectedAll.Click

        UpdateGrid1Data(intDefAceYear, intDefAceNo, 0, Nothing, Nothing)
        DB.ActPayee.DAT.actPayeeDtlTemp.SelectData(strDefTableName, intDefAceYear, intDefAceNo, 0, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' For each ticked GridView1 row, its keys (read from the row's controls) are used to stamp the
    ''' dropdown values and then call SelectData. A row whose acdNo read 0 would widen both calls to
    ''' the whole batch.
    ''' </summary>
    Protected Sub Selected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Selected.Click

        For Each row As GridViewRow In GridView1.Rows()

            If MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_Select") = True Then

                '======需要更紀錄為已經選取

                Dim intAutoDataNo As Integer = MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_AutoDataNo")
                Dim intAceYear As Integer = MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_aceYear")
                Dim intAceNo As Integer = MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_aceNo")
                Dim intAcdNo As Integer = MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_acdNo")

                UpdateGrid1Data(intAceYear, intAceNo, intAcdNo, Nothing, Nothing)

                DB.ActPayee.DAT.actPayeeDtlTemp.SelectData(strDefTableName, intAceYear, intAceNo, intAcdNo, Nothing, Nothing)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Removes each ticked GridView2 row by its keys. As with ReMoveAll, an acdNo of 0 would apply
    ''' to the whole batch.
    ''' </summary>
    Protected Sub Remove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Remove.Click

        For Each row As GridViewRow In GridView2.Rows()

            If MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_Select") = True Then

                Dim intAceYear As Integer = MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_aceYear")
                Dim intAceNo As Integer = MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_aceNo")
                Dim intAcdNo As Integer = MyWebTools.ObjCtrlTool.GetCtrlVal(row, "ctl_acdNo")

                DB.ActPayee.DAT.actPayeeDtlTemp.RemoveData(strDefTableName, intAceYear, intAceNo, intAcdNo, Nothing, Nothing)


            End If

        Next

    End Sub

#End Region

    ''' <summary>
    ''' Stores the batch's Select rows in Session for the page that opened this one, skips grid
    ''' binding for this request, and closes the window without a message.
    ''' </summary>
    Protected Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click

        Dim dt As DataTable = DB.ActPayee.DAT.actPayeeDtlTemp.GetSelectDT(strDefTableName, intDefAceYear, intDefAceNo, 0, Nothing, Nothing, " aceYear, aceNo, acdNo ", Nothing, Nothing, Nothing, Nothing)
        Session(strDefSessionID) = dt

        bolBindGrid = False

        MyWebScriptTools.ScriptTool.CloseWebPageNoMsg()

    End Sub

End Class
