' Stand-in for Microsoft SQL Server (stubs/SqlServer): one client connection - PRELOGIN, LOGIN7, SQL batches, RPC
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.Data.Sqlite

Class Session
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly spid As Integer
    Private Const PacketSize = 4096
    Private loginDb As String
    Private currentDb As String
    Private db As SqliteConnection

    Sub New(client As TcpClient, spid As Integer)
        Me.client = client
        Me.stream = client.GetStream()
        Me.spid = spid
    End Sub

    Sub Run()
        Try
            Do
                Dim payload As Byte() = Nothing
                Dim status As Integer
                Dim type = ReadMessage(payload, status)
                If type < 0 Then Exit Do
                Dim b As New TdsBuffer()
                If (status And &H18) <> 0 Then ResetConnection(b)
                Select Case type
                    Case &H12 : PreLogin(b)
                    Case &H10
                        If Not Login(payload, b) Then
                            b.Send(stream, PacketSize, spid)
                            Exit Do
                        End If
                    Case &H1
                        Dim start = SkipHeaders(payload)
                        Execute(Encoding.Unicode.GetString(payload, start, payload.Length - start), Nothing, b, False)
                    Case &H3 : Rpc(payload, b)
                    ' Attention is acknowledged at once and cancels nothing, because each request
                    ' here has already run to its end before the next message is read; SQL Server
                    ' cancels the running request.
                    Case &H6 : b.Done(&HFD, &H20, 0, 0)   ' attention: acknowledge
                    Case Else
                        Console.Error.WriteLine("unsupported TDS packet type " & type)
                        Exit Do
                End Select
                b.Send(stream, PacketSize, spid)
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("connection " & spid & ": " & ex.ToString())
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    ' Reads one request (packets up to EOM); returns its packet type and status of the first packet, or -1 at end of stream
    Private Function ReadMessage(ByRef payload As Byte(), ByRef status As Integer) As Integer
        Dim ms As New MemoryStream()
        Dim header(7) As Byte
        Dim type = -1
        Do
            If Not ReadFull(header) Then Return -1
            If type < 0 Then type = header(0) : status = header(1)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(body) Then Return -1
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        payload = ms.ToArray()
        Return type
    End Function

    Private Function ReadFull(buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = stream.Read(buffer, got, buffer.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Offset of the data after ALL_HEADERS
    Private Shared Function SkipHeaders(p As Byte()) As Integer
        Return If(p.Length >= 4, BitConverter.ToInt32(p, 0), 0)
    End Function

    ' Pooled connection reused: back to the login database; reply starts with the reset ack
    Private Sub ResetConnection(b As TdsBuffer)
        ' Only the database is restored; SQL Server's connection reset also clears other session
        ' state such as temporary tables and SET options.
        If Not String.Equals(currentDb, loginDb, StringComparison.OrdinalIgnoreCase) Then SwitchDatabase(loginDb, New TdsBuffer(), True)
        b.EnvChange(18, New Byte() {}, New Byte() {})
    End Sub

    Private Sub PreLogin(b As TdsBuffer)
        ' options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off), then their data
        Dim data = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, BitConverter.GetBytes(spid), New Byte() {0}}
        ' ENCRYPTION is always answered as not supported, so a client that demands encryption
        ' cannot connect, while SQL Server can negotiate TLS.
        Dim offset = data.Length * 5 + 1
        For i = 0 To data.Length - 1
            b.Bytes(CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(data(i).Length))
            offset += data(i).Length
        Next
        b.Bytes(&HFF)
        For Each d In data
            b.W.Write(d)
        Next
    End Sub

    Private Function Login(p As Byte(), b As TdsBuffer) As Boolean
        ' Only the database name is read from LOGIN7; user name and password are ignored and every
        ' login is accepted, whereas SQL Server checks credentials.
        Dim dbName = Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, 68), BitConverter.ToUInt16(p, 70) * 2)
        If Not SwitchDatabase(dbName, b, True) Then
            b.Done(&HFD, 2, 0, 0)
            Return False
        End If
        loginDb = currentDb
        b.EnvChange(7, TdsBuffer.Collation, New Byte() {})
        Const prog = "Microsoft SQL Server"
        b.W.Write(CByte(&HAD))
        b.W.Write(CUShort(1 + 4 + 1 + 2 * prog.Length + 4))
        b.Bytes(1, &H74, 0, 0, 4)           ' interface SQL, TDS 7.4
        b.BVar(prog)
        b.Bytes(11, 0, 0, 0)                ' server version 11.0
        b.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        b.Done(&HFD, 0, 0, 0)
        Return True
    End Function

    ' Makes name this connection's database; writes ENVCHANGE, or the SQL Server error when it does not exist
    Private Function SwitchDatabase(name As String, b As TdsBuffer, atLogin As Boolean) As Boolean
        Dim file = SqlBackend.FindDatabase(name)
        If file Is Nothing Then
            If atLogin Then
                b.Error(4060, 11, "Cannot open database """ & name & """ requested by the login. The login failed.")
            Else
                b.Error(911, 16, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
            End If
            Return False
        End If
        If db IsNot Nothing Then db.Dispose()
        db = SqlBackend.Open(file)
        Dim newName = Path.GetFileNameWithoutExtension(file)
        b.EnvChange(1, newName, If(currentDb, newName))
        currentDb = newName
        Return True
    End Function

    ' Runs one batch and writes its results; rpc = inside sp_executesql (DONEINPROC, RETURNSTATUS, DONEPROC)
    Private Sub Execute(sql As String, params As List(Of SqliteParameter), b As TdsBuffer, rpc As Boolean)
        Dim doneToken As Byte = If(rpc, &HFF, &HFD)
        Dim useName = SqlBackend.UseTarget(sql)
        If useName IsNot Nothing Then
            Dim ok = SwitchDatabase(useName, b, False)
            b.Done(doneToken, If(ok, 0, 2) Or If(rpc, 1, 0), 0, 0)
        Else
            Dim results As New List(Of ResultSet)
            Dim affected = -1
            Dim failed As String = Nothing
            Try
                Using cmd = db.CreateCommand()
                    cmd.CommandText = SqlBackend.Translate(sql)
                    If params IsNot Nothing Then cmd.Parameters.AddRange(params)
                    Using r = cmd.ExecuteReader()
                        Do
                            If r.FieldCount > 0 Then results.Add(New ResultSet(r))
                        Loop While r.NextResult()
                        affected = r.RecordsAffected
                    End Using
                End Using
            Catch ex As Exception
                failed = ex.Message
            End Try
            If failed IsNot Nothing Then
                Console.Error.WriteLine("error: " & failed & " in: " & sql)
                ' Every SQLite failure is sent as error 50000 with SQLite's own message, not the
                ' number and text SQL Server would give for that error.
                b.Error(50000, 16, failed)
                b.Done(doneToken, 2 Or If(rpc, 1, 0), 0, 0)
            Else
                For i = 0 To results.Count - 1
                    results(i).Write(b)
                    Dim more = rpc OrElse i < results.Count - 1 OrElse affected >= 0
                    b.Done(doneToken, &H10 Or If(more, 1, 0), &HC1, results(i).Rows.Count)
                Next
                If results.Count = 0 OrElse affected >= 0 Then
                    b.Done(doneToken, If(affected >= 0, &H10, 0) Or If(rpc, 1, 0), &HC5, Math.Max(affected, 0))
                End If
            End If
        End If
        If rpc Then
            b.Bytes(&H79) : b.W.Write(0)     ' RETURNSTATUS 0
            b.Done(&HFE, 0, 0, 0)
        End If
    End Sub

    ' RPC request: sp_executesql with @stmt, @params and named parameters
    Private Sub Rpc(p As Byte(), b As TdsBuffer)
        Dim pos = SkipHeaders(p)
        Dim nameLength As Integer = BitConverter.ToUInt16(p, pos)
        pos += 2
        Dim proc As String
        If nameLength = &HFFFF Then
            Dim id = BitConverter.ToUInt16(p, pos)
            proc = If(id = 10, "sp_executesql", "procedure id " & id)
            pos += 2
        Else
            proc = Encoding.Unicode.GetString(p, pos, nameLength * 2)
            pos += nameLength * 2
        End If
        pos += 2                                ' option flags
        Dim values As New List(Of SqliteParameter)
        While pos < p.Length AndAlso p(pos) <> &H80 AndAlso p(pos) <> &HFF
            Dim name = Encoding.Unicode.GetString(p, pos + 1, p(pos) * 2)
            pos += 1 + p(pos) * 2 + 1             ' name, status flags
            values.Add(New SqliteParameter(If(name = "", "@p" & values.Count, name), ReadValue(p, pos)))
        End While
        ' Only sp_executesql runs; any other procedure name or id gets error 2812, even one that
        ' exists in SQL Server.
        If Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse values.Count = 0 Then
            b.Error(2812, 16, "Could not find stored procedure '" & proc & "'.")
            b.Done(&HFE, 2, 0, 0)
            Return
        End If
        Execute(CStr(values(0).Value), values.Skip(2).ToList(), b, True)
    End Sub

    ' One parameter's TYPE_INFO and value, as a value for SQLite
    Private Shared Function ReadValue(p As Byte(), ByRef pos As Integer) As Object
        Dim type = p(pos)
        pos += 1
        Select Case type
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD   ' nvarchar, nchar, varchar, char, varbinary, binary
                Dim max = BitConverter.ToUInt16(p, pos)
                pos += 2
                If type <> &HA5 AndAlso type <> &HAD Then pos += 5      ' collation
                Dim data As Byte()
                If max = &HFFFF Then
                    data = ReadPlp(p, pos)
                Else
                    Dim length = BitConverter.ToUInt16(p, pos)
                    pos += 2
                    If length = &HFFFF Then Return DBNull.Value
                    data = p.Skip(pos).Take(length).ToArray()
                    pos += length
                End If
                If data Is Nothing Then Return DBNull.Value
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(data)
                ' varchar and char bytes are decoded as UTF-8 whatever the collation says, while
                ' SQL Server reads them in the collation's code page.
                If type = &HA7 OrElse type = &HAF Then Return Encoding.UTF8.GetString(data)
                Return data
            Case &H63                                   ' ntext
                pos += 4 + 5
                Dim length = BitConverter.ToInt32(p, pos)
                pos += 4
                If length < 0 Then Return DBNull.Value
                pos += length
                Return Encoding.Unicode.GetString(p, pos - length, length)
            Case &H26, &H68, &H6D, &H6F, &H6A, &H6C      ' intn, bitn, floatn, datetimen, decimaln, numericn
                pos += 1                                ' max length
                Dim scale As Byte = 0
                If type = &H6A OrElse type = &H6C Then scale = p(pos + 1) : pos += 2
                Dim length = p(pos)
                Dim at = pos + 1
                pos += 1 + length
                If length = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26
                        Select Case length
                            Case 1 : Return CLng(p(at))
                            Case 2 : Return CLng(BitConverter.ToInt16(p, at))
                            Case 4 : Return CLng(BitConverter.ToInt32(p, at))
                            Case Else : Return BitConverter.ToInt64(p, at)
                        End Select
                    Case &H68 : Return CLng(p(at))
                    Case &H6D : Return If(length = 4, CDbl(BitConverter.ToSingle(p, at)), BitConverter.ToDouble(p, at))
                    Case &H6F
                        Dim d As Date
                        If length = 4 Then
                            d = New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(p, at)).AddMinutes(BitConverter.ToUInt16(p, at + 2))
                        Else
                            d = New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(p, at)).AddMilliseconds(Math.Round(BitConverter.ToInt32(p, at + 4) / 0.3))
                        End If
                        ' datetime parameters reach SQLite as text in DateFormat, not as a date
                        ' value.
                        Return d.ToString(SqlBackend.DateFormat, Globalization.CultureInfo.InvariantCulture)
                    Case Else
                        Dim m(15) As Byte
                        Array.Copy(p, at + 1, m, 0, Math.Min(12, length - 1))
                        Dim v As New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), p(at) = 0, scale)
                        ' Decimals become Long when whole and Double otherwise, so digits beyond
                        ' Double's precision are lost, unlike SQL Server's exact decimal.
                        If v = Decimal.Truncate(v) Then Return CLng(v)
                        Return CDbl(v)
                End Select
        End Select
        Throw New NotSupportedException("parameter TDS type 0x" & type.ToString("X2") & " is not supported")
    End Function

    ' PLP value: total length, chunks, zero terminator; Nothing for NULL
    Private Shared Function ReadPlp(p As Byte(), ByRef pos As Integer) As Byte()
        Dim total = BitConverter.ToUInt64(p, pos)
        pos += 8
        If total = UInt64.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = BitConverter.ToInt32(p, pos)
            pos += 4
            If n = 0 Then Exit Do
            ms.Write(p, pos, n)
            pos += n
        Loop
        Return ms.ToArray()
    End Function
End Class
