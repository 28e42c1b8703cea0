' Stand-in for SQL Server: the TDS 7.4 side (PRELOGIN, LOGIN7, SQL batch, RPC, transactions, attention) of a small server that hands every statement to PostgreSQL; not part of the product.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Class Buf
    Inherits MemoryStream
    Function B(ParamArray v As Byte()) As Buf
        Write(v, 0, v.Length) : Return Me
    End Function
    Function U2(v As Integer) As Buf
        Return B(v And 255, (v >> 8) And 255)
    End Function
    Function I4(v As Long) As Buf
        Write(BitConverter.GetBytes(v), 0, 4) : Return Me
    End Function
    Function I8(v As Long) As Buf
        Return B(BitConverter.GetBytes(v))
    End Function
    Function S(v As String) As Buf
        Return B(Encoding.Unicode.GetBytes(v))
    End Function
    Function BV(v As String) As Buf
        Return B(v.Length).S(v)
    End Function
End Class

Class Session
    ' Chinese_Taiwan_Stroke_CI_AS: LCID 0x0404 (code page 950), case/kana/width insensitive
    Shared ReadOnly Coll As Byte() = {4, 4, &HD0, 0, 0}
    Shared ReadOnly Big5 As Encoding = Encoding.GetEncoding(950)
    ReadOnly cl As TcpClient, ns As NetworkStream
    Dim pg As NpgsqlConnection, tx As NpgsqlTransaction, txn As Long, psize As Integer = 4096, pid As Integer
    Dim o As Buf, d As Byte(), p As Integer

    Sub New(c As TcpClient)
        cl = c : ns = c.GetStream()
    End Sub

    Function Fill(b As Byte()) As Boolean
        Dim n = 0
        While n < b.Length
            Dim k = ns.Read(b, n, b.Length - n)
            If k <= 0 Then Return False
            n += k
        End While
        Return True
    End Function

    Sub Run()
        Try
            Dim h(7) As Byte
            Do
                Dim m As New MemoryStream, t = -1, st = 0
                Do
                    If Not Fill(h) Then Return
                    If t < 0 Then t = h(0) : st = h(1)
                    Dim b(h(2) * 256 + h(3) - 9) As Byte
                    If Not Fill(b) Then Return
                    m.Write(b, 0, b.Length)
                Loop Until (h(1) And 1) <> 0
                d = m.ToArray() : p = 0 : o = New Buf
                If (st And 8) <> 0 AndAlso tx IsNot Nothing Then tx.Rollback() : tx = Nothing
                If t = 1 OrElse t = 3 OrElse t = 14 Then p = BitConverter.ToInt32(d, 0) ' ALL_HEADERS
                Select Case t
                    Case 18 ' PRELOGIN: VERSION 11.0.2100, ENCRYPTION NOT_SUP, INSTOPT, THREADID, MARS off
                        o.B(0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, 255,
                            11, 0, 8, 52, 0, 0, 2, 0, 0, 0, 0, 0, 0)
                    Case 16 : Login()
                    Case 1 : Exec(Encoding.Unicode.GetString(d, p, d.Length - p), New List(Of NpgsqlParameter), False)
                    Case 3 : Rpc()
                    Case 14 : Tm()
                    Case 6 : Done(&HFD, &H20, 0, 0)
                    Case Else : Err("unsupported TDS message type " & t) : Done(&HFD, 2, 0, 0)
                End Select
                Send()
            Loop
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            pg?.Dispose() : cl.Close()
        End Try
    End Sub

    Sub Send()
        Dim a = o.ToArray(), n = Math.Max(psize, 512) - 8, i = 0, last As Boolean
        Do
            Dim l = Math.Min(n, a.Length - i)
            last = i + l >= a.Length : pid = (pid + 1) And 255
            ns.Write(New Byte() {4, If(last, 1, 0), (l + 8) >> 8, (l + 8) And 255, 0, 0, pid, 0}, 0, 8)
            ns.Write(a, i, l) : i += l
        Loop Until last
    End Sub

    Sub Tok(t As Byte, x As Buf)
        o.B(t).U2(x.Length).B(x.ToArray())
    End Sub

    Sub Done(t As Byte, st As Integer, cmd As Integer, n As Long)
        o.B(t).U2(st).U2(cmd).I8(n)
    End Sub

    Sub Err(m As String)
        If m.Length > 4000 Then m = m.Substring(0, 4000)
        Tok(&HAA, New Buf().I4(50000).B(1, 16).U2(m.Length).S(m).BV("").BV("").I4(1))
    End Sub

    Sub Login()
        psize = BitConverter.ToInt32(d, 8)
        Try
            pg = New NpgsqlConnection(Program.PgConn) : pg.Open()
        Catch ex As Exception
            Err(ex.Message) : Done(&HFD, 2, 0, 0) : Return
        End Try
        Tok(&HAD, New Buf().B(1, &H74, 0, 0, 4).BV("Microsoft SQL Server").B(11, 0, 8, 52))
        Tok(&HE3, New Buf().B(1).BV(Program.DbName).BV("master"))
        Tok(&HE3, New Buf().B(7, 5).B(Coll).B(0))
        Tok(&HE3, New Buf().B(4).BV(psize.ToString()).BV("4096"))
        Done(&HFD, 0, 0, 0)
    End Sub

    ' transaction manager request: 5 begin, 7 commit, 8 rollback (flag 1: begin a new one after)
    Sub Tm()
        Dim rq = BitConverter.ToUInt16(d, p)
        Try
            If rq = 5 Then
                Begin()
            ElseIf rq = 7 OrElse rq = 8 Then
                p += 3 + d(p + 2) * 2
                If rq = 7 Then tx.Commit() Else tx.Rollback()
                tx.Dispose() : tx = Nothing
                Tok(&HE3, New Buf().B(If(rq = 7, 9, 10), 0, 8).I8(txn))
                If p < d.Length AndAlso (d(p) And 1) <> 0 Then Begin()
            End If
            Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            Err(ex.Message) : Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    Sub Begin()
        tx = pg.BeginTransaction() : txn += 1
        Tok(&HE3, New Buf().B(8, 8).I8(txn).B(0))
    End Sub

    Function Str(n As Integer, Optional e As Encoding = Nothing) As String
        p += n
        Return If(e, Encoding.Unicode).GetString(d, p - n, n)
    End Function

    Sub Rpc()
        Dim nl As Integer = BitConverter.ToUInt16(d, p), name As String = Nothing, id = 0, ps As New List(Of NpgsqlParameter)
        p += 2
        If nl = &HFFFF Then id = BitConverter.ToUInt16(d, p) : p += 2 Else name = Str(nl * 2)
        p += 2 ' option flags
        Try
            While p < d.Length AndAlso d(p) < &H80 ' &H80/&HFF would start another RPC of a batch
                p += 1
                Dim pn = Str(d(p - 1) * 2).TrimStart("@"c)
                p += 1 ' status flags
                Dim x = Value()
                x.ParameterName = pn : ps.Add(x)
            End While
        Catch ex As Exception
            Err(ex.Message) : Done(&HFE, 2, 0, 0) : Return
        End Try
        If name Is Nothing AndAlso id = 10 Then ' sp_executesql @stmt, @params, named parameters
            Exec(CStr(ps(0).Value), ps.Skip(2).ToList(), True)
        ElseIf name IsNot Nothing Then ' stored procedure (a PostgreSQL function returning its row count)
            Exec("SELECT " & TSql.Translate(name)(0) & "(" & String.Join(", ", ps.Select(Function(x) x.ParameterName & " => @" & x.ParameterName)) & ")", ps, True, True)
        Else
            Err("unsupported RPC procedure id " & id) : Done(&HFE, 2, 0, 0)
        End If
    End Sub

    Function LE(n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1 : v = (v << 8) Or d(p + i) : Next
        Return v
    End Function

    ' one RPC parameter: TYPE_INFO then value
    Function Value() As NpgsqlParameter
        Dim t = d(p), ml = d(p + 1), l = 0, k = NpgsqlDbType.Unknown, v As Object = DBNull.Value
        p += 1
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F ' INTN BITN FLTN MONEYN DATETIMN
                l = d(p + 1) : p += 2
                Select Case t
                    Case &H26 : k = If(ml = 8, NpgsqlDbType.Bigint, If(ml = 4, NpgsqlDbType.Integer, NpgsqlDbType.Smallint))
                    Case &H68 : k = NpgsqlDbType.Boolean
                    Case &H6D : k = If(ml = 4, NpgsqlDbType.Real, NpgsqlDbType.Double)
                    Case &H6E : k = NpgsqlDbType.Numeric
                    Case Else : k = NpgsqlDbType.Timestamp
                End Select
                If l > 0 Then
                    Select Case t
                        Case &H26 : v = If(l = 1, CShort(d(p)), If(l = 2, BitConverter.ToInt16(d, p), If(l = 4, CObj(BitConverter.ToInt32(d, p)), BitConverter.ToInt64(d, p))))
                        Case &H68 : v = d(p) <> 0
                        Case &H6D : v = If(l = 4, CObj(BitConverter.ToSingle(d, p)), BitConverter.ToDouble(d, p))
                        Case &H6E : v = If(l = 4, BitConverter.ToInt32(d, p), (CLng(BitConverter.ToInt32(d, p)) << 32) Or BitConverter.ToUInt32(d, p + 4)) / 10000D
                        Case Else : v = If(l = 4, #1/1/1900#.AddDays(BitConverter.ToUInt16(d, p)).AddMinutes(BitConverter.ToUInt16(d, p + 2)),
                                #1/1/1900#.AddDays(BitConverter.ToInt32(d, p)).AddTicks(BitConverter.ToUInt32(d, p + 4) * 100000L \ 3))
                    End Select
                End If
            Case &H6A, &H6C ' DECIMALN NUMERICN: len, precision, scale
                Dim sc = d(p + 2) : l = d(p + 3) : p += 4 : k = NpgsqlDbType.Numeric
                If l > 0 Then
                    Dim m(15) As Byte
                    Array.Copy(d, p + 1, m, 0, l - 1)
                    v = New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), d(p) = 0, sc)
                End If
            Case &H28, &H2A ' DATEN, DATETIME2N(scale)
                Dim sc = If(t = &H2A, d(p), 0)
                If t = &H2A Then p += 1
                l = d(p) : p += 1 : k = NpgsqlDbType.Timestamp
                If l > 0 Then
                    Dim tm = LE(l - 3) * CLng(10 ^ (7 - sc))
                    p += l - 3 : v = New DateTime(LE(3) * TimeSpan.TicksPerDay + If(t = &H2A, tm, 0)) : p -= l - 3
                End If
            Case &HA7, &HAF, &HE7, &HEF, &H23, &H63 ' varchar, char, nvarchar, nchar, text, ntext
                Dim e = If(t = &HA7 OrElse t = &HAF OrElse t = &H23, Big5, Encoding.Unicode)
                If t < &H70 Then ' text/ntext: 4-byte lengths
                    p += 9 : Dim n = BitConverter.ToInt32(d, p) : p += 4
                    If n >= 0 Then v = Str(n, e)
                ElseIf BitConverter.ToUInt16(d, p) = &HFFFF Then ' PLP (max)
                    p += 7
                    Dim tl = BitConverter.ToInt64(d, p), m As New MemoryStream
                    p += 8
                    If tl <> -1 Then
                        Do
                            Dim c = BitConverter.ToInt32(d, p) : p += 4
                            If c = 0 Then Exit Do
                            m.Write(d, p, c) : p += c
                        Loop
                        v = e.GetString(m.ToArray())
                    End If
                Else
                    p += 7 : Dim n = BitConverter.ToUInt16(d, p) : p += 2
                    If n <> &HFFFF Then v = Str(n, e)
                End If
            Case Else
                Throw New NotSupportedException("unsupported parameter type 0x" & t.ToString("X2"))
        End Select
        p += l
        Return New NpgsqlParameter With {.NpgsqlDbType = k, .Value = v}
    End Function

    ' runs a T-SQL batch (or, for a procedure call, one PostgreSQL statement returning a row count)
    Sub Exec(sql As String, ps As List(Of NpgsqlParameter), rpc As Boolean, Optional proc As Boolean = False)
        Dim dn As Byte = If(rpc, &HFF, &HFD), mark = o.Length
        Try
            Dim sts = If(proc, New List(Of String) From {sql}, TSql.Translate(sql))
            For i = 0 To sts.Count - 1
                Dim more = If(rpc OrElse i < sts.Count - 1, 1, 0)
                mark = o.Length
                Using c As New NpgsqlCommand(sts(i), pg, tx)
                    For Each x In ps : c.Parameters.Add(x.Clone()) : Next
                    Using r = c.ExecuteReader()
                        If proc Then
                            r.Read() : Done(dn, more Or &H10, 0, If(r.IsDBNull(0), 0, CLng(r(0))))
                        ElseIf r.FieldCount = 0 Then
                            Done(dn, more Or If(r.RecordsAffected >= 0, &H10, 0), 0, Math.Max(r.RecordsAffected, 0))
                        Else
                            Done(dn, more Or &H10, &HC1, Results(r))
                        End If
                    End Using
                End Using
            Next
            If rpc Then
                o.B(&H79).I4(0) : Done(&HFE, 0, 0, 0)
            ElseIf sts.Count = 0 Then
                Done(&HFD, 0, 0, 0)
            End If
        Catch ex As Exception
            Dim pe = TryCast(ex, PostgresException)
            o.SetLength(mark) ' drop a half-written result
            Err(If(pe IsNot Nothing, pe.MessageText, ex.Message)) : Done(If(rpc, &HFE, &HFD), 2, 0, 0)
        End Try
    End Sub

    ' COLMETADATA and ROWs; kinds: 1 int, 2 bit, 3 float, 4 decimal, 5 datetime, 6 nvarchar, 7 nvarchar(max)
    Function Results(r As NpgsqlDataReader) As Integer
        Dim fc = r.FieldCount, rows As New List(Of Object()), k(fc - 1) As Integer, sz(fc - 1) As Integer
        While r.Read()
            Dim rw(fc - 1) As Object
            r.GetValues(rw) : rows.Add(rw)
        End While
        o.B(&H81).U2(fc)
        For i = 0 To fc - 1
            o.I4(0).U2(1)
            Dim ft = r.GetFieldType(i), c = i
            Select Case Type.GetTypeCode(ft)
                Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    k(i) = 1 : sz(i) = Runtime.InteropServices.Marshal.SizeOf(ft) : o.B(&H26, sz(i))
                Case TypeCode.Boolean : k(i) = 2 : o.B(&H68, 1)
                Case TypeCode.Single, TypeCode.Double
                    k(i) = 3 : sz(i) = If(ft Is GetType(Single), 4, 8) : o.B(&H6D, sz(i))
                Case TypeCode.Decimal
                    k(i) = 4
                    Dim m = Regex.Match(r.GetDataTypeName(i), "\((\d+),(\d+)\)"), pr = 38
                    If m.Success Then
                        pr = Math.Min(CInt(m.Groups(1).Value), 38) : sz(i) = CInt(m.Groups(2).Value)
                    Else
                        For Each rw In rows
                            If Not TypeOf rw(i) Is DBNull Then sz(i) = Math.Max(sz(i), (Decimal.GetBits(rw(i))(3) >> 16) And 255)
                        Next
                    End If
                    o.B(&H6A, 17, pr, sz(i))
                Case TypeCode.DateTime : k(i) = 5 : o.B(&H6F, 8)
                Case Else
                    k(i) = If(rows.Any(Function(rw) If(rw(c), "").ToString().Length > 4000), 7, 6)
                    o.B(&HE7).U2(If(k(i) = 7, &HFFFF, 8000)).B(Coll)
            End Select
            o.BV(TSql.Col(r.GetName(i)))
        Next
        For Each rw In rows
            o.B(&HD1)
            For i = 0 To fc - 1
                Dim x = rw(i)
                If x Is Nothing OrElse TypeOf x Is DBNull Then
                    Select Case k(i)
                        Case 6 : o.U2(&HFFFF)
                        Case 7 : o.I8(-1)
                        Case Else : o.B(0)
                    End Select
                    Continue For
                End If
                Select Case k(i)
                    Case 1 : o.B(sz(i)).Write(BitConverter.GetBytes(CLng(x)), 0, sz(i))
                    Case 2 : o.B(1, If(CBool(x), 1, 0))
                    Case 3 : o.B(sz(i)).B(If(sz(i) = 4, BitConverter.GetBytes(CSng(x)), BitConverter.GetBytes(CDbl(x))))
                    Case 4
                        Dim mb = BigInteger.Parse(Math.Abs(CDec(x)).ToString("F" & sz(i), CultureInfo.InvariantCulture).Replace(".", "")).ToByteArray(), m(15) As Byte
                        Array.Copy(mb, m, Math.Min(mb.Length, 16))
                        o.B(17, If(CDec(x) < 0, 0, 1)).B(m)
                    Case 5
                        Dim t = CDate(x)
                        o.B(8).I4((t.Date - #1/1/1900#).Days).I4(Math.Min(t.TimeOfDay.Ticks * 3 \ 100000, 25919999))
                    Case Else
                        Dim s = x.ToString()
                        If k(i) = 6 Then
                            o.U2(s.Length * 2).S(s)
                        Else ' PLP: total length, one chunk, terminator
                            o.I8(s.Length * 2)
                            If s <> "" Then o.I4(s.Length * 2).S(s)
                            o.I4(0)
                        End If
                End Select
            Next
        Next
        Return rows.Count
    End Function
End Class
