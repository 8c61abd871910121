' Stands in for SQL Server: one client connection speaking TDS 7.4 as System.Data.SqlClient
' expects it (PRELOGIN without encryption, LOGIN7, SQL batches, RPC sp_executesql,
' transaction manager requests, attention), answering with result sets, row counts and errors.

Imports System.Net.Sockets

''' <summary>
''' Serves one TCP client by reading each request message whole, dispatching it by packet type, and
''' writing the reply tokens into outBuf, which Send then cuts into reply packets. Login must
''' succeed first, because it opens the Baza that batches, RPCs and transaction requests use. Baza
''' runs the SQL and calls back through ISink (Done, Result and the transaction methods) to add
''' tokens to the same buffer. tranId holds the one open transaction and is rolled back when the
''' connection ends. TdsReader decodes the typed parameter values of an RPC request.
''' </summary>
Public Class Sesja
    Implements ISink

    ' packet types
    Private Const PktBatch As Byte = 1, PktRpc As Byte = 3, PktReply As Byte = 4, PktAttention As Byte = 6
    Private Const PktTransaction As Byte = 14, PktLogin7 As Byte = 16, PktPrelogin As Byte = 18
    ' tokens
    Private Const TokColMetadata As Byte = &H81, TokRow As Byte = &HD1, TokDone As Byte = &HFD, TokDoneProc As Byte = &HFE
    Private Const TokDoneInProc As Byte = &HFF, TokError As Byte = &HAA, TokInfo As Byte = &HAB, TokLoginAck As Byte = &HAD
    Private Const TokEnvChange As Byte = &HE3, TokReturnStatus As Byte = &H79
    Private Const DoneMore As UShort = 1, DoneError As UShort = 2, DoneCount As UShort = &H10, DoneAttn As UShort = &H20

    ' Polish_CI_AS: LCID 0x0415, ignore case, kana and width; sort id 0 (code page 1250)
    Private Shared ReadOnly Collation As Byte() = {&H15, &H4, &HD0, &H0, &H0}
    Private Shared nextSpid As Integer = 51
    Private Shared nextTran As Long = 0

    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly settings As Settings
    Private ReadOnly spid As Integer
    Private packetSize As Integer = 4096
    Private baza As Baza
    Private tranId As Long = 0
    Private outBuf As New MemoryStream
    Private lastDonePos As Integer = -1
    Private inProc As Boolean

    Public Property NoCount As Boolean Implements ISink.NoCount

    Public ReadOnly Property TranCount As Integer Implements ISink.TranCount
        Get
            ' This count never exceeds 1, whereas SQL Server's transaction count rises with each
            ' nested BEGIN TRANSACTION.
            Return If(tranId <> 0, 1, 0)
        End Get
    End Property

    Public Sub New(c As TcpClient, s As Settings)
        client = c
        net = c.GetStream()
        settings = s
        spid = Threading.Interlocked.Increment(nextSpid)
    End Sub

    Private Sub Log(msg As String)
        Console.Error.WriteLine("[sqlserver] #" & spid & " " & msg)
    End Sub

    ' ---------------------------------------------------------------- main loop

    Public Sub Run()
        Try
            While True
                Dim type As Byte, status As Byte
                Dim d = ReadMessage(type, status)
                If d Is Nothing Then Exit While
                If (status And &H18) <> 0 Then ResetConnection((status And &H10) = 0)
                Select Case type
                    Case PktPrelogin : Prelogin()
                    Case PktLogin7
                        If Not Login(d) Then Exit While
                    Case PktBatch : Batch(d)
                    Case PktRpc : Rpc(d)
                    Case PktTransaction : TransactionRequest(d)
                    Case PktAttention
                        ' The attention is answered with a DONE carrying the attention bit, but
                        ' nothing is cancelled. Each request runs to completion before the next
                        ' packet is read, whereas SQL Server stops the request that is running.
                        WriteDone(TokDone, DoneAttn, 0, 0)
                        Send()
                    Case Else
                        Log("unknown packet type " & type)
                        Exit While
                End Select
            End While
        Catch ex As IOException
        Catch ex As Exception
            Log("error: " & ex.ToString())
        Finally
            Try
                If baza IsNot Nothing Then
                    baza.Rollback()
                    baza.Dispose()
                End If
            Catch
            End Try
            client.Close()
        End Try
    End Sub

    ' A connection taken again from the client's pool: roll back what it left open.
    Private Sub ResetConnection(withTran As Boolean)
        ' Only NOCOUNT is reset, plus the open transaction unless the client asked to keep it. SQL
        ' Server's connection reset also clears other session state, which this stub leaves as it
        ' is.
        NoCount = False
        If withTran AndAlso tranId <> 0 AndAlso baza IsNot Nothing Then
            baza.Rollback()
            tranId = 0
        End If
    End Sub

    ' ---------------------------------------------------------------- packets

    Private Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim r = net.Read(b, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return b
    End Function

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream
        Dim first = True
        While True
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            Dim len = (CInt(h(2)) << 8) Or h(3)
            If first Then
                type = h(0)
                status = h(1)
                first = False
            End If
            If len > 8 Then
                Dim body = ReadExact(len - 8)
                If body Is Nothing Then Return Nothing
                ms.Write(body, 0, body.Length)
            End If
            If settings.Debug Then Dump("in  type " & h(0) & " status " & h(1), h, ms.ToArray())
            If (h(1) And 1) <> 0 Then Exit While
        End While
        Return ms.ToArray()
    End Function

    Private Sub Dump(title As String, h As Byte(), d As Byte())
        Dim sb As New StringBuilder
        sb.AppendLine("[sqlserver] #" & spid & " " & title & " (" & d.Length & " bytes)")
        For i = 0 To d.Length - 1 Step 16
            sb.Append(i.ToString("X4")).Append("  ")
            Dim n = Math.Min(16, d.Length - i)
            For j = 0 To 15
                sb.Append(If(j < n, d(i + j).ToString("X2") & " ", "   "))
            Next
            sb.Append(" ")
            For j = 0 To n - 1
                Dim c = d(i + j)
                sb.Append(If(c >= 32 AndAlso c < 127, ChrW(c), "."c))
            Next
            sb.AppendLine()
        Next
        Console.Error.Write(sb.ToString())
    End Sub

    ' Sends what the tokens wrote, cut into packets of the agreed size.
    Private Sub Send()
        Dim data = outBuf.ToArray()
        outBuf = New MemoryStream
        lastDonePos = -1
        If settings.Debug Then Dump("out", Nothing, data)
        Dim max = packetSize - 8
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(max, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = PktReply
            p(1) = If(last, CByte(1), CByte(0))
            p(2) = CByte((n + 8) >> 8)
            p(3) = CByte((n + 8) And &HFF)
            p(4) = CByte((spid >> 8) And &HFF)
            p(5) = CByte(spid And &HFF)
            p(6) = CByte(id And &HFF)
            p(7) = 0
            Array.Copy(data, pos, p, 8, n)
            net.Write(p, 0, p.Length)
            pos += n
            id += 1
            If last Then Exit Do
        Loop
        net.Flush()
    End Sub

    ' ---------------------------------------------------------------- writing tokens

    Private Sub W8(b As Integer)
        outBuf.WriteByte(CByte(b And &HFF))
    End Sub

    Private Sub W16(v As Integer)
        W8(v)
        W8(v >> 8)
    End Sub

    Private Sub W32(v As Integer)
        outBuf.Write(BitConverter.GetBytes(v), 0, 4)
    End Sub

    Private Sub W64(v As Long)
        outBuf.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub

    Private Sub WBytes(b As Byte())
        outBuf.Write(b, 0, b.Length)
    End Sub

    Private Sub WBVarchar(s As String)
        W8(s.Length)
        WBytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub WUsVarchar(s As String)
        W16(s.Length)
        WBytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ' Writes a token whose body starts with its own 2-byte length.
    Private Sub WithLength(token As Byte, body As Action)
        W8(token)
        Dim at = CInt(outBuf.Position)
        W16(0)
        body()
        Dim len = CInt(outBuf.Position) - at - 2
        outBuf.Position = at
        W16(len)
        outBuf.Position = outBuf.Length
    End Sub

    Private Sub EnvChangeStr(type As Byte, newV As String, oldV As String)
        WithLength(TokEnvChange, Sub()
                                     W8(type)
                                     WBVarchar(newV)
                                     WBVarchar(oldV)
                                 End Sub)
    End Sub

    Private Sub EnvChangeBytes(type As Byte, newV As Byte(), oldV As Byte())
        WithLength(TokEnvChange, Sub()
                                     W8(type)
                                     W8(newV.Length)
                                     WBytes(newV)
                                     W8(oldV.Length)
                                     WBytes(oldV)
                                 End Sub)
    End Sub

    Private Sub WriteMessage(token As Byte, number As Integer, cls As Byte, msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        WithLength(token, Sub()
                              W32(number)
                              W8(1)
                              W8(cls)
                              WUsVarchar(msg)
                              ' The server name is fixed and the line number below is always 1,
                              ' unlike SQL Server, which reports its own name and the batch line
                              ' that raised the message.
                              WBVarchar("STANDIN")
                              WBVarchar("")
                              W32(1)
                          End Sub)
    End Sub

    Private Sub WriteDone(token As Byte, status As UShort, curCmd As UShort, count As Long)
        W8(token)
        If token <> TokDoneProc Then lastDonePos = CInt(outBuf.Position)
        W16(status)
        W16(curCmd)
        W64(count)
    End Sub

    ' The last DONE of a reply must not say that more follows.
    Private Sub FinishDone(errorStatus As Boolean)
        If lastDonePos < 0 OrElse errorStatus Then
            ' after an ERROR token comes a DONE of its own that ends the reply
            WriteDone(TokDone, If(errorStatus, DoneError, 0US), 0, 0)
            Return
        End If
        Dim pos = outBuf.Position
        outBuf.Position = lastDonePos
        Dim b0 = outBuf.ReadByte(), b1 = outBuf.ReadByte()
        Dim st = (b0 Or (b1 << 8)) And Not CInt(DoneMore)
        outBuf.Position = lastDonePos
        W16(st)
        outBuf.Position = pos
    End Sub

    ' ---------------------------------------------------------------- ISink

    Public Sub Done(count As Long, counted As Boolean, curCmd As UShort) Implements ISink.Done
        Dim st As UShort = DoneMore
        If counted AndAlso Not NoCount Then st = st Or DoneCount
        WriteDone(If(inProc, TokDoneInProc, TokDone), st, curCmd, If(counted, count, 0))
    End Sub

    Public Sub BeginTran() Implements ISink.BeginTran
        ' SQL Server accepts a nested BEGIN TRANSACTION and raises its transaction count; this
        ' stub refuses it with error 50000.
        If tranId <> 0 Then Throw New TsqlError(50000, "The SQL Server stand-in has no nested transactions.")
        baza.Begin()
        tranId = Threading.Interlocked.Increment(nextTran)
        EnvChangeBytes(8, BitConverter.GetBytes(tranId), {})
    End Sub

    Public Sub CommitTran() Implements ISink.CommitTran
        If tranId = 0 Then Throw New TsqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        baza.Commit()
        EnvChangeBytes(9, {}, BitConverter.GetBytes(tranId))
        tranId = 0
    End Sub

    Public Sub RollbackTran() Implements ISink.RollbackTran
        If tranId = 0 Then Throw New TsqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        baza.Rollback()
        EnvChangeBytes(10, {}, BitConverter.GetBytes(tranId))
        tranId = 0
    End Sub

    Public Sub Result(cols As List(Of ColInfo), rows As List(Of Object())) Implements ISink.Result
        ' convert first, so that a value that does not fit gives an error before any token
        Dim conv As New List(Of Byte())
        Dim ms = outBuf
        outBuf = New MemoryStream
        Try
            For Each r In rows
                W8(TokRow)
                For i = 0 To cols.Count - 1
                    WriteValue(cols(i), r(i))
                Next
            Next
            conv.Add(outBuf.ToArray())
        Finally
            outBuf = ms
        End Try
        W8(TokColMetadata)
        W16(cols.Count)
        For Each c In cols
            W32(0)          ' user type
            W16(&H9)        ' nullable, updatable unknown
            WriteTypeInfo(c)
            WBVarchar(c.Name)
        Next
        WBytes(conv(0))
    End Sub

    ' ---------------------------------------------------------------- types and values

    Private Sub WriteTypeInfo(c As ColInfo)
        Select Case c.Kind
            Case SqlKind.Int1 : W8(&H26) : W8(1)
            Case SqlKind.Int2 : W8(&H26) : W8(2)
            Case SqlKind.Int4 : W8(&H26) : W8(4)
            Case SqlKind.Int8 : W8(&H26) : W8(8)
            Case SqlKind.Bit : W8(&H68) : W8(1)
            Case SqlKind.Money : W8(&H6E) : W8(8)
            Case SqlKind.Dec : W8(&H6A) : W8(17) : W8(c.Prec) : W8(c.Scale)
            Case SqlKind.Float : W8(&H6D) : W8(8)
            Case SqlKind.Real : W8(&H6D) : W8(4)
            Case SqlKind.DateTime : W8(&H6F) : W8(8)
            Case SqlKind.NVarChar
                W8(&HE7)
                W16(If(c.Max, &HFFFF, 8000))
                WBytes(Collation)
            Case SqlKind.VarBinary
                W8(&HA5)
                W16(If(c.Max, &HFFFF, 8000))
        End Select
    End Sub

    Private Shared Function ConvError(v As Object, typ As String) As TsqlError
        Return New TsqlError(245, "Conversion failed when converting the value '" & Convert.ToString(v, CultureInfo.InvariantCulture) & "' to data type " & typ & ".")
    End Function

    Private Shared Function ToDec(v As Object) As Decimal
        If TypeOf v Is Long Then Return CLng(v)
        If TypeOf v Is Double Then
            Dim d = CDbl(v)
            If Double.IsNaN(d) OrElse Double.IsInfinity(d) OrElse Math.Abs(d) > 7.9E+28 Then Throw ConvError(v, "numeric")
            Return CDec(d)
        End If
        Dim r As Decimal
        If TypeOf v Is String AndAlso CStr(v).Trim() = "" Then Return 0D
        If TypeOf v Is String AndAlso Decimal.TryParse(CStr(v).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, r) Then Return r
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        Throw ConvError(v, "numeric")
    End Function

    Private Shared Function ToLong(v As Object) As Long
        If TypeOf v Is Long Then Return CLng(v)
        If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
        Return CLng(Math.Truncate(ToDec(v)))
    End Function

    Private Shared Function ToDbl(v As Object) As Double
        If TypeOf v Is Long OrElse TypeOf v Is Double Then Return Convert.ToDouble(v)
        Dim r As Double
        If TypeOf v Is String AndAlso Double.TryParse(CStr(v).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, r) Then Return r
        Throw ConvError(v, "float")
    End Function

    Private Sub WritePlp(b As Byte())
        W64(b.Length)
        If b.Length > 0 Then
            W32(b.Length)
            WBytes(b)
        End If
        W32(0)
    End Sub

    Private Sub WriteValue(c As ColInfo, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case SqlKind.Int1, SqlKind.Int2, SqlKind.Int4, SqlKind.Int8
                Dim size = If(c.Kind = SqlKind.Int1, 1, If(c.Kind = SqlKind.Int2, 2, If(c.Kind = SqlKind.Int4, 4, 8)))
                If isNull Then
                    W8(0)
                    Return
                End If
                Dim x = ToLong(v)
                W8(size)
                outBuf.Write(BitConverter.GetBytes(x), 0, size)
            Case SqlKind.Bit
                If isNull Then
                    W8(0)
                    Return
                End If
                W8(1)
                Dim b As Boolean
                If TypeOf v Is String AndAlso Boolean.TryParse(CStr(v), b) Then
                    W8(If(b, 1, 0))
                Else
                    W8(If(ToDec(v) <> 0, 1, 0))
                End If
            Case SqlKind.Money
                If isNull Then
                    W8(0)
                    Return
                End If
                Dim m = CLng(Decimal.Round(ToDec(v) * 10000D, MidpointRounding.AwayFromZero))
                W8(8)
                W32(CInt(m >> 32))
                W32(BitConverter.ToInt32(BitConverter.GetBytes(m), 0))
            Case SqlKind.Dec
                If isNull Then
                    W8(0)
                    Return
                End If
                Dim d = Decimal.Round(ToDec(v), c.Scale, MidpointRounding.AwayFromZero)
                Dim scaled = Decimal.Truncate(d * CDec(Math.Pow(10, c.Scale)))
                Dim bits = Decimal.GetBits(scaled)
                W8(17)
                W8(If(scaled < 0, 0, 1))
                W32(bits(0))
                W32(bits(1))
                W32(bits(2))
                W32(0)
            Case SqlKind.Float
                If isNull Then
                    W8(0)
                    Return
                End If
                W8(8)
                W64(BitConverter.DoubleToInt64Bits(ToDbl(v)))
            Case SqlKind.Real
                If isNull Then
                    W8(0)
                    Return
                End If
                W8(4)
                WBytes(BitConverter.GetBytes(CSng(ToDbl(v))))
            Case SqlKind.DateTime
                If isNull Then
                    W8(0)
                    Return
                End If
                Dim dt = Baza.ToDate(v)
                If Not dt.HasValue Then Throw New TsqlError(241, "Conversion failed when converting date and/or time from character string ('" & Convert.ToString(v, CultureInfo.InvariantCulture) & "').")
                Dim days = CInt((dt.Value.Date - New DateTime(1900, 1, 1)).TotalDays)
                Dim ticks = CLng(Math.Round(dt.Value.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000L Then ticks = 25919999L
                W8(8)
                W32(days)
                W32(CInt(ticks))
            Case SqlKind.NVarChar
                Dim s As String = Nothing
                If Not isNull Then
                    If TypeOf v Is Double Then
                        s = CDbl(v).ToString("R", CultureInfo.InvariantCulture)
                    ElseIf TypeOf v Is Byte() Then
                        s = Encoding.UTF8.GetString(CType(v, Byte()))
                    Else
                        s = Convert.ToString(v, CultureInfo.InvariantCulture)
                    End If
                End If
                If c.Max Then
                    If s Is Nothing Then
                        W64(-1)
                    Else
                        WritePlp(Encoding.Unicode.GetBytes(s))
                    End If
                ElseIf s Is Nothing Then
                    W16(&HFFFF)
                Else
                    Dim b = Encoding.Unicode.GetBytes(s)
                    W16(b.Length)
                    WBytes(b)
                End If
            Case SqlKind.VarBinary
                Dim b As Byte() = Nothing
                If Not isNull Then b = If(TypeOf v Is Byte(), CType(v, Byte()), Encoding.UTF8.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture)))
                If c.Max Then
                    If b Is Nothing Then
                        W64(-1)
                    Else
                        WritePlp(b)
                    End If
                ElseIf b Is Nothing Then
                    W16(&HFFFF)
                Else
                    W16(b.Length)
                    WBytes(b)
                End If
        End Select
    End Sub

    ' ---------------------------------------------------------------- PRELOGIN and LOGIN7

    Private Sub Prelogin()
        ' options: VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
        Dim data As New List(Of Byte())
        data.Add({15, 0, &H7, &HD0, 0, 0})
        data.Add({2})
        data.Add({0})
        data.Add({0, 0, 0, 0})
        data.Add({0})
        Dim off = data.Count * 5 + 1
        For i = 0 To data.Count - 1
            W8(i)
            W8(off >> 8)
            W8(off And &HFF)
            W8(data(i).Length >> 8)
            W8(data(i).Length And &HFF)
            off += data(i).Length
        Next
        W8(&HFF)
        For Each d In data
            WBytes(d)
        Next
        Send()
    End Sub

    Private Shared Function Field(d As Byte(), at As Integer) As String
        Dim ib = BitConverter.ToUInt16(d, at), cch = BitConverter.ToUInt16(d, at + 2)
        If cch = 0 Then Return ""
        Return Encoding.Unicode.GetString(d, ib, cch * 2)
    End Function

    Private Function Login(d As Byte()) As Boolean
        Dim wanted = BitConverter.ToInt32(d, 8)
        Dim user = Field(d, 40)
        Dim ib = BitConverter.ToUInt16(d, 44), cch = BitConverter.ToUInt16(d, 46)
        Dim pw(cch * 2 - 1) As Byte
        For i = 0 To cch * 2 - 1
            Dim b = d(ib + i) Xor &HA5
            pw(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim password = Encoding.Unicode.GetString(pw)
        Dim catalog = Field(d, 68)
        If catalog = "" Then catalog = "master"
        Log("login " & user & " database " & catalog)
        If user <> settings.User OrElse password <> settings.Password Then
            WriteMessage(TokError, 18456, 14, "Login failed for user '" & user & "'.")
            WriteDone(TokDone, DoneError, 0, 0)
            Send()
            Return False
        End If
        Try
            baza = Baza.Open(settings.DataDir, catalog, settings.SchemaFile)
        Catch ex As TsqlError
            Log(ex.Message)
            WriteMessage(TokError, ex.Number, 11, ex.Message)
            WriteDone(TokDone, DoneError, 0, 0)
            Send()
            Return False
        End Try
        If wanted >= 512 AndAlso wanted <= 32767 Then packetSize = wanted
        EnvChangeStr(1, catalog, "master")
        WriteMessage(TokInfo, 5701, 0, "Changed database context to '" & catalog & "'.")
        EnvChangeBytes(7, Collation, {})
        EnvChangeStr(2, "us_english", "")
        WithLength(TokLoginAck, Sub()
                                    W8(1)
                                    WBytes({&H74, 0, 0, 4})
                                    WBVarchar("Microsoft SQL Server")
                                    WBytes({15, 0, &H7, &HD0})
                                End Sub)
        EnvChangeStr(4, packetSize.ToString(CultureInfo.InvariantCulture), "4096")
        WriteDone(TokDone, 0, 0, 0)
        Send()
        Return True
    End Function

    ' ---------------------------------------------------------------- requests

    Private Shared Function SkipHeaders(d As Byte()) As Integer
        If d.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(d, 0)
        Return If(total >= 4 AndAlso total <= d.Length, total, 0)
    End Function

    ' Runs a batch; an error stops it and goes to the client as an ERROR token.
    Private Function RunSql(sql As String, params As Dictionary(Of String, Object)) As Boolean
        Try
            baza.ExecBatch(sql, params, Me)
            Return True
        Catch ex As TsqlError
            Log("error " & ex.Number & ": " & ex.Message & " | " & baza.LastSql)
            WriteMessage(TokError, ex.Number, 16, ex.Message)
        Catch ex As Exception
            Log("error: " & ex.ToString() & " | " & baza.LastSql)
            WriteMessage(TokError, 50000, 16, ex.Message)
        End Try
        Return False
    End Function

    Private Sub Batch(d As Byte())
        Dim p = SkipHeaders(d)
        Dim sql = Encoding.Unicode.GetString(d, p, d.Length - p)
        If settings.Debug Then Log("batch: " & sql)
        inProc = False
        Dim ok = RunSql(sql, Nothing)
        FinishDone(Not ok)
        Send()
    End Sub

    Private Sub TransactionRequest(d As Byte())
        Dim p = SkipHeaders(d)
        Dim req = BitConverter.ToUInt16(d, p)
        inProc = False
        Try
            Select Case req
                Case 5 : BeginTran()
                Case 7, 8
                    ' name, then a flag: begin a new transaction straight after
                    Dim q = p + 2
                    Dim nameLen = d(q)
                    q += 1 + nameLen * 2
                    Dim again = q < d.Length AndAlso (d(q) And 1) <> 0
                    If req = 7 Then CommitTran() Else RollbackTran()
                    If again Then BeginTran()
                ' A save point is acknowledged but not recorded. A later rollback request skips
                ' the name and rolls back the whole transaction, where SQL Server could return to
                ' the save point.
                Case 9
                    ' save point: nothing to keep
                Case Else
                    Throw New TsqlError(50000, "Transaction request " & req & " is not supported by the SQL Server stand-in.")
            End Select
            WriteDone(TokDone, 0, 0, 0)
        Catch ex As TsqlError
            WriteMessage(TokError, ex.Number, 16, ex.Message)
            WriteDone(TokDone, DoneError, 0, 0)
        End Try
        Send()
    End Sub

    ' RPC: sp_executesql (proc id 10 or by name) with its parameters.
    Private Sub Rpc(d As Byte())
        Dim r As New TdsReader(d, SkipHeaders(d))
        inProc = True
        While r.Pos < d.Length
            Dim nameLen = r.U16()
            Dim proc As String
            If nameLen = &HFFFF Then
                Dim id = r.U16()
                proc = If(id = 10, "sp_executesql", "#" & id)
            Else
                proc = r.Str(nameLen)
            End If
            r.U16()   ' option flags
            Dim pars As New List(Of KeyValuePair(Of String, Object))
            Dim ok As Boolean
            Dim badParam As TsqlError = Nothing
            Try
                While r.Pos < d.Length AndAlso d(r.Pos) <> &HFF AndAlso d(r.Pos) <> &H80
                    Dim pn = r.Str(r.U8())
                    r.U8()   ' status flags
                    pars.Add(New KeyValuePair(Of String, Object)(pn, r.Value()))
                End While
            Catch ex As TsqlError
                badParam = ex
                r.Pos = d.Length
            End Try
            If badParam IsNot Nothing Then
                WriteMessage(TokError, badParam.Number, 16, badParam.Message)
                ok = False
            ElseIf proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) AndAlso pars.Count > 0 Then
                Dim ps As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                ' The declaration string in pars(1) is skipped, so each parameter keeps the type
                ' the client sent it with. SQL Server's sp_executesql instead types and checks the
                ' parameters against that declaration.
                For i = 2 To pars.Count - 1
                    Dim k = pars(i).Key
                    If Not k.StartsWith("@") Then k = "@" & k
                    ps(k) = pars(i).Value
                Next
                If settings.Debug Then Log("rpc: " & CStr(pars(0).Value) & " | " & String.Join(", ", ps.Select(Function(x) x.Key & "=" & Convert.ToString(x.Value, CultureInfo.InvariantCulture))))
                lastDonePos = -1
                ok = RunSql(CStr(pars(0).Value), ps)
            Else
                ' Any procedure other than sp_executesql fails with error 2812, including ones
                ' that SQL Server provides.
                WriteMessage(TokError, 2812, 16, "Could not find stored procedure '" & proc & "'.")
                ok = False
            End If
            W8(TokReturnStatus)
            W32(If(ok, 0, 1))
            Dim more = r.Pos < d.Length
            If more Then r.U8()
            W8(TokDoneProc)
            W16(If(more, DoneMore, 0US) Or If(ok, 0US, DoneError))
            W16(&HE0)
            W64(0)
        End While
        inProc = False
        Send()
    End Sub

End Class

' Reads the parameters of an RPC request.
Public Class TdsReader
    Private ReadOnly d As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), start As Integer)
        d = data
        Pos = start
    End Sub

    Public Function U8() As Integer
        Pos += 1
        Return d(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(d, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(d, Pos - 4)
    End Function

    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(d, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Public Function Str(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(d, Pos, chars * 2)
        Pos += chars * 2
        Return s
    End Function

    Private Function Plp() As Byte()
        Dim total = BitConverter.ToUInt64(d, Pos)
        Pos += 8
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream
        While True
            Dim n = I32()
            If n = 0 Then Exit While
            ms.Write(d, Pos, n)
            Pos += n
        End While
        Return ms.ToArray()
    End Function

    Private Shared Function FixedInt(b As Byte()) As Long
        Select Case b.Length
            Case 1 : Return b(0)
            Case 2 : Return BitConverter.ToInt16(b, 0)
            Case 4 : Return BitConverter.ToInt32(b, 0)
            Case Else : Return BitConverter.ToInt64(b, 0)
        End Select
    End Function

    Private Shared Function Money(b As Byte()) As Decimal
        If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
        Dim v = (CLng(BitConverter.ToInt32(b, 0)) << 32) Or CLng(BitConverter.ToUInt32(b, 4))
        Return v / 10000D
    End Function

    Private Shared Function OldDate(b As Byte()) As DateTime
        If b.Length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
    End Function

    Private Shared Function NewDate(b As Byte(), scale As Integer, hasTime As Boolean, hasDate As Boolean, hasOffset As Boolean) As Object
        Dim p = 0
        Dim t = 0L
        If hasTime Then
            Dim n = b.Length - If(hasDate, 3, 0) - If(hasOffset, 2, 0)
            For i = n - 1 To 0 Step -1
                t = (t << 8) Or b(i)
            Next
            p = n
            t = CLng(t * Math.Pow(10, 7 - scale))
        End If
        If Not hasDate Then Return New TimeSpan(t)
        Dim days = b(p) Or (CInt(b(p + 1)) << 8) Or (CInt(b(p + 2)) << 16)
        Return New DateTime(1, 1, 1).AddDays(days).AddTicks(t)
    End Function

    ' TYPE_INFO followed by the value; DBNull for NULL.
    Public Function Value() As Object
        Dim typ = U8()
        Select Case typ
            Case &H1F : Return DBNull.Value                                         ' NULL
            Case &H30 : Return CLng(Bytes(1)(0))                                     ' tinyint
            Case &H32 : Return CLng(Bytes(1)(0))                                     ' bit
            Case &H34 : Return FixedInt(Bytes(2))
            Case &H38 : Return FixedInt(Bytes(4))
            Case &H7F : Return FixedInt(Bytes(8))
            Case &H3B : Return CDbl(BitConverter.ToSingle(Bytes(4), 0))
            Case &H3E : Return BitConverter.ToDouble(Bytes(8), 0)
            Case &H3C : Return Money(Bytes(8))
            Case &H7A : Return Money(Bytes(4))
            Case &H3D : Return OldDate(Bytes(8))
            Case &H3A : Return OldDate(Bytes(4))
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C, &H25, &H2D, &H27, &H2F
                ' BYTELEN types: max length [, precision, scale | collation]
                U8()
                Dim prec = 0, scale = 0
                If typ = &H6A OrElse typ = &H6C Then
                    prec = U8()
                    scale = U8()
                End If
                ' The collation bytes sent with char and varchar values are skipped, here and for
                ' the longer string types below. Their text is always decoded with code page 1250,
                ' whereas SQL Server decodes it by the collation given.
                If typ = &H27 OrElse typ = &H2F Then Bytes(5)
                Dim n = U8()
                If n = 0 AndAlso typ <> &H27 AndAlso typ <> &H2F AndAlso typ <> &H25 AndAlso typ <> &H2D Then Return DBNull.Value
                Dim b = Bytes(n)
                Select Case typ
                    Case &H26 : Return FixedInt(b)
                    Case &H68 : Return CLng(b(0))
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E : Return Money(b)
                    Case &H6F : Return OldDate(b)
                    Case &H24 : Return New Guid(b).ToString()
                    Case &H6A, &H6C
                        Dim mag = New Numerics.BigInteger(b.Skip(1).Concat({CByte(0)}).ToArray())
                        Dim v = CDec(mag) / CDec(Math.Pow(10, scale))
                        Return If(b(0) = 0, -v, v)
                    Case &H27, &H2F : Return Encoding.GetEncoding(1250).GetString(b)
                    Case Else : Return b
                End Select
            Case &H28
                Dim n = U8()
                If n = 0 Then Return DBNull.Value
                Return NewDate(Bytes(n), 0, False, True, False)
            Case &H29, &H2A, &H2B
                Dim scale = U8()
                Dim n = U8()
                If n = 0 Then Return DBNull.Value
                Return NewDate(Bytes(n), scale, True, typ <> &H29, typ = &H2B)
            Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF
                ' USHORTLEN types; 0xFFFF max length means PLP (varchar(max) ...)
                Dim maxLen = U16()
                If typ = &HA7 OrElse typ = &HAF OrElse typ = &HE7 OrElse typ = &HEF Then Bytes(5)
                Dim b As Byte()
                If maxLen = &HFFFF Then
                    b = Plp()
                Else
                    Dim n = U16()
                    b = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                If b Is Nothing Then Return DBNull.Value
                If typ = &HE7 OrElse typ = &HEF Then Return Encoding.Unicode.GetString(b)
                If typ = &HA7 OrElse typ = &HAF Then Return Encoding.GetEncoding(1250).GetString(b)
                Return b
            Case &H22, &H23, &H63
                ' image, text, ntext: 4-byte max length [, collation], then 4-byte length and data
                I32()
                If typ <> &H22 Then Bytes(5)
                Dim n = I32()
                If n = -1 Then Return DBNull.Value
                Dim b = Bytes(n)
                If typ = &H63 Then Return Encoding.Unicode.GetString(b)
                If typ = &H23 Then Return Encoding.GetEncoding(1250).GetString(b)
                Return b
            Case Else
                ' Parameter types SQL Server accepts but that are not listed above, such as xml or
                ' table-valued parameters, end here with error 50000.
                Throw New TsqlError(50000, "Parameter type 0x" & typ.ToString("X2") & " is not supported by the SQL Server stand-in.")
        End Select
    End Function
End Class
