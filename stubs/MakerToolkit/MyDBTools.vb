' Stand-in for the maker's MyDBTools library: SQL through System.Data.SqlClient with the connection
' string "ActPayee" of web.config, and the OLE DB reader; not part of the product.
Imports System.Configuration

Namespace MyDBTools

    Public Class DBBaseTool
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Class

    Public Class DBSQLTool
        Private Shared ReadOnly Property ConnectionString As String
            Get
                Return ConfigurationManager.ConnectionStrings("ActPayee").ConnectionString
            End Get
        End Property

        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Return New SqlParameter(parName, parType) With {.Value = If(parValue, DBNull.Value)}
        End Function

        ''' <summary>
        ''' Given a transaction, takes its connection and returns False. Given none, opens a connection,
        ''' a command and a transaction on it and returns True: the caller then commits and closes.
        ''' </summary>
        Public Shared Function CheckConnection(ByRef parSqlCm As SqlCommand, ByRef parSqlTrans As SqlTransaction, ByRef parSqlCn As SqlConnection) As Boolean
            If parSqlTrans IsNot Nothing Then
                parSqlCn = parSqlTrans.Connection
                If parSqlCm Is Nothing Then parSqlCm = New SqlCommand With {.Connection = parSqlCn, .Transaction = parSqlTrans}
                Return False
            End If
            parSqlCn = New SqlConnection(ConnectionString)
            parSqlCn.Open()
            parSqlTrans = parSqlCn.BeginTransaction()
            parSqlCm = New SqlCommand With {.Connection = parSqlCn, .Transaction = parSqlTrans}
            Return True
        End Function

        Public Shared Sub CloseCn(ByVal parSqlCn As SqlConnection, Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
            If parSqlTrans IsNot Nothing Then parSqlTrans.Dispose()
            If parSqlCm IsNot Nothing Then parSqlCm.Dispose()
            If parSqlCn IsNot Nothing Then parSqlCn.Close()
        End Sub

        Public Shared Function GetDBTable(ByVal parSql As String, Optional ByVal parParams As DBBaseTool.ParameterCollection = Nothing, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing) As DataTable
            Dim dt As New DataTable
            RunCommand(parSql, CommandType.Text, parParams, parSqlCn, parSqlTrans, Sub(cmd) Call New SqlDataAdapter(cmd).Fill(dt))
            Return dt
        End Function

        ''' <summary>Runs parSql and returns the count of rows it changed.</summary>
        Public Shared Function GetDBExec(ByVal parSql As String, Optional ByVal parParams As DBBaseTool.ParameterCollection = Nothing, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing) As Integer
            Return GetDBExec(parSql, CommandType.Text, parParams, parSqlCn, parSqlTrans)
        End Function

        Public Shared Function GetDBExec(ByVal parSql As String, ByVal parType As CommandType, ByVal parParams As DBBaseTool.ParameterCollection, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction) As Integer
            Dim intCount As Integer
            RunCommand(parSql, parType, parParams, parSqlCn, parSqlTrans, Sub(cmd) intCount = cmd.ExecuteNonQuery())
            Return intCount
        End Function

        ''' <summary>Runs on the given connection or transaction, else on a connection of its own.</summary>
        Private Shared Sub RunCommand(ByVal parSql As String, ByVal parType As CommandType, ByVal parParams As DBBaseTool.ParameterCollection, ByVal parSqlCn As SqlConnection, ByVal parSqlTrans As SqlTransaction, ByVal parRun As Action(Of SqlCommand))
            If parSqlCn Is Nothing AndAlso parSqlTrans IsNot Nothing Then parSqlCn = parSqlTrans.Connection
            Dim objCn As SqlConnection = If(parSqlCn, New SqlConnection(ConnectionString))
            If objCn.State <> ConnectionState.Open Then objCn.Open()
            Try
                Using cmd As New SqlCommand(parSql, objCn, parSqlTrans) With {.CommandType = parType}
                    If parParams IsNot Nothing Then cmd.Parameters.AddRange(parParams.ToArray())
                    parRun(cmd)
                    cmd.Parameters.Clear()
                End Using
            Finally
                If parSqlCn Is Nothing Then objCn.Close()
            End Try
        End Sub
    End Class

    Public Class DBOLETool
        Public Shared Function GetDBTable(ByVal parSql As String, ByVal parParams As DBBaseTool.ParameterCollection, ByVal parCn As OleDb.OleDbConnection) As DataTable
            Dim dt As New DataTable
            Using cmd As New OleDb.OleDbCommand(parSql, parCn)
                If parParams IsNot Nothing Then
                    For Each objParam As SqlParameter In parParams
                        cmd.Parameters.AddWithValue(objParam.ParameterName, objParam.Value)
                    Next
                End If
                Call New OleDb.OleDbDataAdapter(cmd).Fill(dt)
            End Using
            Return dt
        End Function
    End Class

End Namespace
