' Stand-in for SQL Server: the TDS 7.4 side (PRELOGIN, LOGIN7, SQL batch, RPC, transactions, attention) of a small server that hands every statement to PostgreSQL; not part of the product.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

' a response being built: little-endian numbers, UCS-2 text
Class PacketWriter
    Inherits MemoryStream
    Function WriteBytes(ParamArray parBytes As Byte()) As PacketWriter
        Write(parBytes, 0, parBytes.Length) : Return Me
    End Function
    Function WriteUInt16(ByVal parValue As Integer) As PacketWriter
        Return WriteBytes(parValue And 255, (parValue >> 8) And 255)
    End Function
    Function WriteInt32(ByVal parValue As Long) As PacketWriter
        Write(BitConverter.GetBytes(parValue), 0, 4) : Return Me
    End Function
    Function WriteInt64(ByVal parValue As Long) As PacketWriter
        Return WriteBytes(BitConverter.GetBytes(parValue))
    End Function
    Function WriteUnicode(ByVal parText As String) As PacketWriter
        Return WriteBytes(Encoding.Unicode.GetBytes(parText))
    End Function
    ' B_VARCHAR: a length byte (in characters), then the text
    Function WriteBVarChar(ByVal parText As String) As PacketWriter
        Return WriteBytes(parText.Length).WriteUnicode(parText)
    End Function
End Class

' one client connection: reads TDS messages, answers each with one response message
Class Session
    ' Chinese_Taiwan_Stroke_CI_AS: LCID 0x0404 (code page 950), case/kana/width insensitive
    Shared ReadOnly Collation As Byte() = {4, 4, &HD0, 0, 0}
    Shared ReadOnly Big5 As Encoding = Encoding.GetEncoding(950)
    ReadOnly objClient As TcpClient, objStream As NetworkStream
    Dim objPgConn As NpgsqlConnection, objTransaction As NpgsqlTransaction, lngTransactionId As Long, intPacketSize As Integer = 4096, intPacketId As Integer
    ' the response being built, and the request message being read at intPos
    Dim objResponse As PacketWriter, bytRequest As Byte(), intPos As Integer

    Sub New(ByVal parClient As TcpClient)
        objClient = parClient : objStream = parClient.GetStream()
    End Sub

    ' reads exactly parBuffer.Length bytes; False when the client has gone
    Function ReadFully(ByVal parBuffer As Byte()) As Boolean
        Dim intRead = 0
        While intRead < parBuffer.Length
            Dim intCount = objStream.Read(parBuffer, intRead, parBuffer.Length - intRead)
            If intCount <= 0 Then Return False
            intRead += intCount
        End While
        Return True
    End Function

    ''' <summary>Reads messages (packets joined up to end-of-message), dispatches them on type, sends the responses.</summary>
    Sub Run()
        Try
            ' packet header: type, status (1 end of message, 8 reset connection), length (big-endian, header included), SPID, packet id, window
            Dim bytHeader(7) As Byte
            Do
                Dim objMessage As New MemoryStream, intType = -1, intStatus = 0
                Do
                    If Not ReadFully(bytHeader) Then Return
                    If intType < 0 Then intType = bytHeader(0) : intStatus = bytHeader(1)
                    Dim bytPayload(bytHeader(2) * 256 + bytHeader(3) - 9) As Byte
                    If Not ReadFully(bytPayload) Then Return
                    objMessage.Write(bytPayload, 0, bytPayload.Length)
                Loop Until (bytHeader(1) And 1) <> 0
                bytRequest = objMessage.ToArray() : intPos = 0 : objResponse = New PacketWriter
                ' reset connection (a pooled connection reused): roll back what its last user left open
                If (intStatus And 8) <> 0 AndAlso objTransaction IsNot Nothing Then objTransaction.Rollback() : objTransaction = Nothing
                If intType = 1 OrElse intType = 3 OrElse intType = 14 Then intPos = BitConverter.ToInt32(bytRequest, 0) ' ALL_HEADERS
                Select Case intType
                    Case 18 ' PRELOGIN: VERSION 11.0.2100, ENCRYPTION NOT_SUP, INSTOPT, THREADID, MARS off
                        objResponse.WriteBytes(0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, 255,
                            11, 0, 8, 52, 0, 0, 2, 0, 0, 0, 0, 0, 0)
                    Case 16 : ProcessLogin() ' LOGIN7
                    Case 1 : ExecuteSql(Encoding.Unicode.GetString(bytRequest, intPos, bytRequest.Length - intPos), New List(Of NpgsqlParameter), False) ' SQL batch
                    Case 3 : ProcessRpc()
                    Case 14 : ProcessTransactionRequest()
                    Case 6 : WriteDone(&HFD, &H20, 0, 0) ' attention: DONE with the attention flag
                    Case Else : WriteError("unsupported TDS message type " & intType) : WriteDone(&HFD, 2, 0, 0)
                End Select
                SendResponse()
            Loop
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            objPgConn?.Dispose() : objClient.Close()
        End Try
    End Sub

    ' the response as packets of type 4 (tabular result), the last one flagged end of message
    Sub SendResponse()
        Dim bytData = objResponse.ToArray(), intMaxLength = Math.Max(intPacketSize, 512) - 8, intOffset = 0, bolLast As Boolean
        Do
            Dim intLength = Math.Min(intMaxLength, bytData.Length - intOffset)
            bolLast = intOffset + intLength >= bytData.Length : intPacketId = (intPacketId + 1) And 255
            objStream.Write(New Byte() {4, If(bolLast, 1, 0), (intLength + 8) >> 8, (intLength + 8) And 255, 0, 0, intPacketId, 0}, 0, 8)
            objStream.Write(bytData, intOffset, intLength) : intOffset += intLength
        Loop Until bolLast
    End Sub

    ' a token with a 2-byte length before its body
    Sub WriteToken(ByVal parToken As Byte, ByVal parBody As PacketWriter)
        objResponse.WriteBytes(parToken).WriteUInt16(parBody.Length).WriteBytes(parBody.ToArray())
    End Sub

    ' DONE (&HFD), DONEPROC (&HFE) or DONEINPROC (&HFF); status 1 more, 2 error, &H10 count valid, &H20 attention
    Sub WriteDone(ByVal parToken As Byte, ByVal parStatus As Integer, ByVal parCommand As Integer, ByVal parRowCount As Long)
        objResponse.WriteBytes(parToken).WriteUInt16(parStatus).WriteUInt16(parCommand).WriteInt64(parRowCount)
    End Sub

    ' ERROR token (&HAA): number 50000, state 1, class 16, message, empty server and procedure names, line 1
    Sub WriteError(ByVal parMessage As String)
        If parMessage.Length > 4000 Then parMessage = parMessage.Substring(0, 4000)
        WriteToken(&HAA, New PacketWriter().WriteInt32(50000).WriteBytes(1, 16).WriteUInt16(parMessage.Length).WriteUnicode(parMessage).WriteBVarChar("").WriteBVarChar("").WriteInt32(1))
    End Sub

    ''' <summary>LOGIN7: opens the PostgreSQL connection, answers LOGINACK and the database, collation and packet size changes.</summary>
    Sub ProcessLogin()
        intPacketSize = BitConverter.ToInt32(bytRequest, 8)
        Try
            objPgConn = New NpgsqlConnection(Program.PgConnectionString) : objPgConn.Open()
        Catch ex As Exception
            WriteError(ex.Message) : WriteDone(&HFD, 2, 0, 0) : Return
        End Try
        ' LOGINACK (&HAD): SQL interface, TDS 7.4, program name, version 11.0.2100; ENVCHANGE (&HE3): 1 database, 7 collation, 4 packet size
        WriteToken(&HAD, New PacketWriter().WriteBytes(1, &H74, 0, 0, 4).WriteBVarChar("Microsoft SQL Server").WriteBytes(11, 0, 8, 52))
        WriteToken(&HE3, New PacketWriter().WriteBytes(1).WriteBVarChar(Program.DatabaseName).WriteBVarChar("master"))
        WriteToken(&HE3, New PacketWriter().WriteBytes(7, 5).WriteBytes(Collation).WriteBytes(0))
        WriteToken(&HE3, New PacketWriter().WriteBytes(4).WriteBVarChar(intPacketSize.ToString()).WriteBVarChar("4096"))
        WriteDone(&HFD, 0, 0, 0)
    End Sub

    ' transaction manager request: 5 begin, 7 commit, 8 rollback (flag 1: begin a new one after)
    Sub ProcessTransactionRequest()
        Dim intRequest = BitConverter.ToUInt16(bytRequest, intPos)
        Try
            If intRequest = 5 Then
                BeginTransaction()
            ElseIf intRequest = 7 OrElse intRequest = 8 Then
                intPos += 3 + bytRequest(intPos + 2) * 2 ' request type, then the transaction name as B_VARCHAR
                If intRequest = 7 Then objTransaction.Commit() Else objTransaction.Rollback()
                objTransaction.Dispose() : objTransaction = Nothing
                ' ENVCHANGE 9 commit / 10 rollback: no new value, the old transaction descriptor (8 bytes)
                WriteToken(&HE3, New PacketWriter().WriteBytes(If(intRequest = 7, 9, 10), 0, 8).WriteInt64(lngTransactionId))
                If intPos < bytRequest.Length AndAlso (bytRequest(intPos) And 1) <> 0 Then BeginTransaction()
            End If
            WriteDone(&HFD, 0, 0, 0)
        Catch ex As Exception
            WriteError(ex.Message) : WriteDone(&HFD, 2, 0, 0)
        End Try
    End Sub

    ' ENVCHANGE 8 begin transaction: the new descriptor (8 bytes), no old value
    Sub BeginTransaction()
        objTransaction = objPgConn.BeginTransaction() : lngTransactionId += 1
        WriteToken(&HE3, New PacketWriter().WriteBytes(8, 8).WriteInt64(lngTransactionId).WriteBytes(0))
    End Sub

    Function ReadString(ByVal parByteCount As Integer, Optional ByVal parEncoding As Encoding = Nothing) As String
        intPos += parByteCount
        Return If(parEncoding, Encoding.Unicode).GetString(bytRequest, intPos - parByteCount, parByteCount)
    End Function

    ''' <summary>RPC: sp_executesql (procedure id 10) or a stored procedure by name, with its parameters.</summary>
    Sub ProcessRpc()
        Dim intNameLength As Integer = BitConverter.ToUInt16(bytRequest, intPos), strProcName As String = Nothing, intProcId = 0, colParams As New List(Of NpgsqlParameter)
        intPos += 2
        If intNameLength = &HFFFF Then intProcId = BitConverter.ToUInt16(bytRequest, intPos) : intPos += 2 Else strProcName = ReadString(intNameLength * 2)
        intPos += 2 ' option flags
        Try
            While intPos < bytRequest.Length AndAlso bytRequest(intPos) < &H80 ' &H80/&HFF would start another RPC of a batch
                intPos += 1
                Dim strParamName = ReadString(bytRequest(intPos - 1) * 2).TrimStart("@"c)
                intPos += 1 ' status flags
                Dim objParam = ReadParameterValue()
                objParam.ParameterName = strParamName : colParams.Add(objParam)
            End While
        Catch ex As Exception
            WriteError(ex.Message) : WriteDone(&HFE, 2, 0, 0) : Return
        End Try
        If strProcName Is Nothing AndAlso intProcId = 10 Then ' sp_executesql @stmt, @params, named parameters
            ExecuteSql(CStr(colParams(0).Value), colParams.Skip(2).ToList(), True)
        ElseIf strProcName IsNot Nothing Then ' stored procedure (a PostgreSQL function returning its row count)
            ExecuteSql("SELECT " & TSql.TranslateBatch(strProcName)(0) & "(" & String.Join(", ", colParams.Select(Function(objItem) objItem.ParameterName & " => @" & objItem.ParameterName)) & ")", colParams, True, True)
        Else
            WriteError("unsupported RPC procedure id " & intProcId) : WriteDone(&HFE, 2, 0, 0)
        End If
    End Sub

    ''' <summary>One RPC parameter: TYPE_INFO then value; the types that the project's SqlDbType values are sent as.</summary>
    Function ReadParameterValue() As NpgsqlParameter
        Dim bytType = bytRequest(intPos), bytMaxLength = bytRequest(intPos + 1), intLength = 0, enmDbType = NpgsqlDbType.Unknown, objValue As Object = DBNull.Value
        intPos += 1
        Select Case bytType
            Case &H26, &H6F ' INTN (SmallInt, Int) DATETIMN (DateTime)
                intLength = bytRequest(intPos + 1) : intPos += 2
                enmDbType = If(bytType = &H6F, NpgsqlDbType.Timestamp, If(bytMaxLength = 4, NpgsqlDbType.Integer, NpgsqlDbType.Smallint))
                If intLength > 0 AndAlso bytType = &H26 Then
                    objValue = If(intLength = 2, CObj(BitConverter.ToInt16(bytRequest, intPos)), BitConverter.ToInt32(bytRequest, intPos))
                ElseIf intLength > 0 Then ' days since 1900-01-01, then 1/300 seconds
                    objValue = #1/1/1900#.AddDays(BitConverter.ToInt32(bytRequest, intPos)).AddTicks(BitConverter.ToUInt32(bytRequest, intPos + 4) * 100000L \ 3)
                End If
            Case &H6C ' NUMERICN (Decimal): len, precision, scale
                Dim bytScale = bytRequest(intPos + 2) : intLength = bytRequest(intPos + 3) : intPos += 4 : enmDbType = NpgsqlDbType.Numeric
                If intLength > 0 Then
                    ' a sign byte (0 negative), then the magnitude, little-endian
                    Dim bytMagnitude(15) As Byte
                    Array.Copy(bytRequest, intPos + 1, bytMagnitude, 0, intLength - 1)
                    objValue = New Decimal(BitConverter.ToInt32(bytMagnitude, 0), BitConverter.ToInt32(bytMagnitude, 4), BitConverter.ToInt32(bytMagnitude, 8), bytRequest(intPos) = 0, bytScale)
                End If
            Case &HA7, &HE7 ' varchar, nvarchar: max length, collation, length
                intPos += 7 : Dim intByteCount = BitConverter.ToUInt16(bytRequest, intPos) : intPos += 2
                If intByteCount <> &HFFFF Then objValue = ReadString(intByteCount, If(bytType = &HA7, Big5, Encoding.Unicode))
            Case Else
                Throw New NotSupportedException("unsupported parameter type 0x" & bytType.ToString("X2"))
        End Select
        intPos += intLength
        Return New NpgsqlParameter With {.NpgsqlDbType = enmDbType, .Value = objValue}
    End Function

    ''' <summary>Runs a T-SQL batch (or, for a procedure call, one PostgreSQL statement returning a row count).</summary>
    Sub ExecuteSql(ByVal parSql As String, ByVal parParams As List(Of NpgsqlParameter), ByVal parIsRpc As Boolean, Optional ByVal parIsProcedure As Boolean = False)
        Dim bytDoneToken As Byte = If(parIsRpc, &HFF, &HFD), lngMark = objResponse.Length
        Try
            Dim colStatements = If(parIsProcedure, New List(Of String) From {parSql}, TSql.TranslateBatch(parSql))
            For intIndex = 0 To colStatements.Count - 1
                Dim intMore = If(parIsRpc OrElse intIndex < colStatements.Count - 1, 1, 0)
                lngMark = objResponse.Length
                Using objCmd As New NpgsqlCommand(colStatements(intIndex), objPgConn, objTransaction)
                    For Each objParam In parParams : objCmd.Parameters.Add(objParam.Clone()) : Next
                    Using objReader = objCmd.ExecuteReader()
                        If parIsProcedure Then
                            objReader.Read() : WriteDone(bytDoneToken, intMore Or &H10, 0, If(objReader.IsDBNull(0), 0, CLng(objReader(0))))
                        ElseIf objReader.FieldCount = 0 Then
                            WriteDone(bytDoneToken, intMore Or If(objReader.RecordsAffected >= 0, &H10, 0), 0, Math.Max(objReader.RecordsAffected, 0))
                        Else
                            WriteDone(bytDoneToken, intMore Or &H10, &HC1, WriteResults(objReader)) ' command &HC1: SELECT
                        End If
                    End Using
                End Using
            Next
            If parIsRpc Then
                objResponse.WriteBytes(&H79).WriteInt32(0) : WriteDone(&HFE, 0, 0, 0) ' RETURNSTATUS 0, DONEPROC
            ElseIf colStatements.Count = 0 Then
                WriteDone(&HFD, 0, 0, 0)
            End If
        Catch ex As Exception
            Dim objPgError = TryCast(ex, PostgresException)
            objResponse.SetLength(lngMark) ' drop a half-written result
            WriteError(If(objPgError IsNot Nothing, objPgError.MessageText, ex.Message)) : WriteDone(If(parIsRpc, &HFE, &HFD), 2, 0, 0)
        End Try
    End Sub

    ''' <summary>COLMETADATA and ROWs; kinds: 1 int, 4 decimal, 5 datetime, 6 nvarchar, 7 nvarchar(max).</summary>
    Function WriteResults(ByVal parReader As NpgsqlDataReader) As Integer
        Dim intFieldCount = parReader.FieldCount, colRows As New List(Of Object()), intKinds(intFieldCount - 1) As Integer, intSizes(intFieldCount - 1) As Integer
        While parReader.Read()
            Dim objRow(intFieldCount - 1) As Object
            parReader.GetValues(objRow) : colRows.Add(objRow)
        End While
        objResponse.WriteBytes(&H81).WriteUInt16(intFieldCount) ' COLMETADATA and the column count
        For intColumn = 0 To intFieldCount - 1
            objResponse.WriteInt32(0).WriteUInt16(1) ' user type 0, flags: nullable
            Dim objFieldType = parReader.GetFieldType(intColumn), intColumnCopy = intColumn
            Select Case Type.GetTypeCode(objFieldType)
                Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    intKinds(intColumn) = 1 : intSizes(intColumn) = Runtime.InteropServices.Marshal.SizeOf(objFieldType) : objResponse.WriteBytes(&H26, intSizes(intColumn)) ' INTN
                Case TypeCode.Decimal
                    intKinds(intColumn) = 4 ' intSizes holds the scale
                    Dim objMatch = Regex.Match(parReader.GetDataTypeName(intColumn), "\((\d+),(\d+)\)"), intPrecision = 38
                    If objMatch.Success Then
                        intPrecision = Math.Min(CInt(objMatch.Groups(1).Value), 38) : intSizes(intColumn) = CInt(objMatch.Groups(2).Value)
                    Else
                        For Each objRow In colRows
                            If Not TypeOf objRow(intColumn) Is DBNull Then intSizes(intColumn) = Math.Max(intSizes(intColumn), (Decimal.GetBits(objRow(intColumn))(3) >> 16) And 255)
                        Next
                    End If
                    objResponse.WriteBytes(&H6A, 17, intPrecision, intSizes(intColumn)) ' DECIMALN, length 17, precision, scale
                Case TypeCode.DateTime : intKinds(intColumn) = 5 : objResponse.WriteBytes(&H6F, 8) ' DATETIMN
                Case Else
                    intKinds(intColumn) = If(colRows.Any(Function(objRow) If(objRow(intColumnCopy), "").ToString().Length > 4000), 7, 6)
                    objResponse.WriteBytes(&HE7).WriteUInt16(If(intKinds(intColumn) = 7, &HFFFF, 8000)).WriteBytes(Collation) ' NVARCHAR, max length (&HFFFF: PLP)
            End Select
            objResponse.WriteBVarChar(TSql.ColumnName(parReader.GetName(intColumn)))
        Next
        For Each objRow In colRows
            objResponse.WriteBytes(&HD1) ' ROW
            For intColumn = 0 To intFieldCount - 1
                Dim objValue = objRow(intColumn)
                If objValue Is Nothing OrElse TypeOf objValue Is DBNull Then
                    Select Case intKinds(intColumn)
                        Case 6 : objResponse.WriteUInt16(&HFFFF)
                        Case 7 : objResponse.WriteInt64(-1)
                        Case Else : objResponse.WriteBytes(0)
                    End Select
                    Continue For
                End If
                Select Case intKinds(intColumn)
                    Case 1 : objResponse.WriteBytes(intSizes(intColumn)).Write(BitConverter.GetBytes(CLng(objValue)), 0, intSizes(intColumn))
                    Case 4 ' length 17, sign (1 positive), 16 bytes of the unscaled value
                        Dim bytDigits = BigInteger.Parse(Math.Abs(CDec(objValue)).ToString("F" & intSizes(intColumn), CultureInfo.InvariantCulture).Replace(".", "")).ToByteArray(),
                            bytMagnitude(15) As Byte
                        Array.Copy(bytDigits, bytMagnitude, Math.Min(bytDigits.Length, 16))
                        objResponse.WriteBytes(17, If(CDec(objValue) < 0, 0, 1)).WriteBytes(bytMagnitude)
                    Case 5 ' days since 1900-01-01, then 1/300 seconds
                        Dim dtmValue = CDate(objValue)
                        objResponse.WriteBytes(8).WriteInt32((dtmValue.Date - #1/1/1900#).Days).WriteInt32(Math.Min(dtmValue.TimeOfDay.Ticks * 3 \ 100000, 25919999))
                    Case Else
                        Dim strValue = objValue.ToString()
                        If intKinds(intColumn) = 6 Then
                            objResponse.WriteUInt16(strValue.Length * 2).WriteUnicode(strValue)
                        Else ' PLP: total length, one chunk, terminator
                            objResponse.WriteInt64(strValue.Length * 2)
                            If strValue <> "" Then objResponse.WriteInt32(strValue.Length * 2).WriteUnicode(strValue)
                            objResponse.WriteInt32(0)
                        End If
                End Select
            Next
        Next
        Return colRows.Count
    End Function
End Class
