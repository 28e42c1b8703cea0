' Stand-in for the maker's MyFileEngineFun library (uploaded workbooks). Mono has no OLE DB, so the
' workbooks are read with the ExcelDataReader package, and the "connection" that GetFileCn hands on
' is only a record of the file's place; not part of the product.
Imports ExcelDataReader

Namespace MyFileEngineFun

    Public Class EnumFun
        Public Enum FileExtensionType
            None
            Xls
            Xlsx
        End Enum
    End Class

    Public Class FileBaseFun
        ''' <summary>The extension without its dot, in lower case: "a.XLSX" gives "xlsx".</summary>
        Public Shared Function GetExtensionStr(ByVal parFileName As String) As String
            Return IO.Path.GetExtension(parFileName & "").TrimStart("."c).ToLower
        End Function

        Public Shared Function GetEnumFileExtensionType(ByVal parFileName As String) As EnumFun.FileExtensionType
            Select Case GetExtensionStr(parFileName)
                Case "xls" : Return EnumFun.FileExtensionType.Xls
                Case "xlsx" : Return EnumFun.FileExtensionType.Xlsx
                Case Else : Return EnumFun.FileExtensionType.None
            End Select
        End Function

        ''' <summary>The names of the workbook's sheets, one a row; the workbook is the one GetFileCn named.</summary>
        Public Shared Function GeAllTableName(ByVal parCn As OleDb.OleDbConnection, ByVal parFileName As String, ByVal parType As EnumFun.FileExtensionType) As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("TABLE_NAME")
            Using objReader As IExcelDataReader = OpenWorkbook(FileCnFun.FilePaths(parFileName))
                Do
                    dt.Rows.Add(objReader.Name)
                Loop While objReader.NextResult()
            End Using
            Return dt
        End Function

        Friend Shared Function OpenWorkbook(ByVal parFullPath As String) As IExcelDataReader
            Return ExcelReaderFactory.CreateReader(IO.File.OpenRead(parFullPath))
        End Function
    End Class

    Public Class FileCnFun
        Friend Shared ReadOnly FilePaths As New Concurrent.ConcurrentDictionary(Of String, String)

        ''' <summary>Records where parFileName lies and returns no connection: Mono cannot make one.</summary>
        Public Shared Function GetFileCn(ByVal parFilePath As String, ByVal parFileName As String, ByVal parType As EnumFun.FileExtensionType, ByVal parHeader As Boolean) As OleDb.OleDbConnection
            FilePaths(parFileName) = parFilePath & parFileName
            Return Nothing
        End Function
    End Class

    Public Class SqlBulkCopyFun
        ''' <summary>
        ''' Copies the first sheet of the workbook at parFilePath into a new table named parTablePrefix
        ''' and a unique tail: a column for each header of the first row (text) and DataNo, 1..n over the
        ''' rows below it. Every column is copied (the callers' select text is " Select * ").
        ''' Returns the table's name.
        ''' </summary>
        Public Shared Function SqlBulkCopyData(ByVal parFilePath As String, ByVal parSelectTxt As String, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction, ByVal parTablePrefix As String) As String
            Dim strTableName As String = parTablePrefix & "_" & Guid.NewGuid.ToString("N")
            Using objReader As IExcelDataReader = FileBaseFun.OpenWorkbook(parFilePath)
                If Not objReader.Read() Then Throw New ApplicationException("工作表沒有資料。")
                Dim strColumns As New List(Of String), intFields As New List(Of Integer)
                For I As Integer = 0 To objReader.FieldCount - 1
                    If (objReader.GetValue(I) & "").Trim = "" Then Continue For
                    strColumns.Add("[" & (objReader.GetValue(I) & "").Trim.Replace("]", "]]") & "]")
                    intFields.Add(I)
                Next
                MyDBTools.DBSQLTool.GetDBExec("Create Table " & strTableName & " (DataNo int, " & String.Join(", ", strColumns.Select(Function(s) s & " nvarchar(max)")) & ")", Nothing, parSqlCn, parSqlTrans)
                Dim strInsert As String = "Insert Into " & strTableName & " (DataNo, " & String.Join(", ", strColumns) & ") Values (@DataNo" & String.Concat(strColumns.Select(Function(s, I) ", @p" & I)) & ")"
                Dim intDataNo As Integer = 0
                While objReader.Read()
                    Dim colParams As New MyDBTools.DBBaseTool.ParameterCollection
                    For I As Integer = 0 To strColumns.Count - 1
                        colParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@p" & I, objReader.GetValue(intFields(I)), SqlDbType.NVarChar))
                    Next
                    If colParams.All(Function(p) (p.Value & "").ToString = "") Then Continue While
                    intDataNo += 1
                    colParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@DataNo", intDataNo, SqlDbType.Int))
                    MyDBTools.DBSQLTool.GetDBExec(strInsert, colParams, parSqlCn, parSqlTrans)
                End While
            End Using
            Return strTableName
        End Function
    End Class

End Namespace
