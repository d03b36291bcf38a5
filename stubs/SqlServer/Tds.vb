' Stand-in for Microsoft SQL Server (stubs/SqlServer): TDS response building - tokens, result sets, packets
Imports System.IO
Imports System.Text

' A TDS response being built; Send splits it into packets
Class TdsBuffer
    Public ReadOnly Data As New MemoryStream()
    Public ReadOnly W As New BinaryWriter(Data)
    ' Collation sent with character columns: LCID 0x0409, sort id 0x34 (SQL_Latin1_General_CP1_CI_AS)
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Bytes(ParamArray b As Byte())
        W.Write(b)
    End Sub

    ' B_VARCHAR: 1-byte character count, UTF-16LE
    Sub BVar(s As String)
        If s.Length > 255 Then s = s.Substring(0, 255)
        W.Write(CByte(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ' US_VARCHAR: 2-byte character count, UTF-16LE
    Sub UsVar(s As String)
        W.Write(CUShort(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ' DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF)
    Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        W.Write(token)
        W.Write(CUShort(status))
        W.Write(CUShort(curCmd))
        W.Write(count)
    End Sub

    ' ENVCHANGE with string values (database, packet size)
    Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        W.Write(type)
        BVar(newValue)
        BVar(oldValue)
    End Sub

    ' ENVCHANGE with binary values (collation, transactions, reset ack)
    Sub EnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + newValue.Length + oldValue.Length))
        W.Write(type)
        W.Write(CByte(newValue.Length))
        W.Write(newValue)
        W.Write(CByte(oldValue.Length))
        W.Write(oldValue)
    End Sub

    Sub [Error](number As Integer, severity As Byte, message As String)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        ' State is always 1, the server name is fixed, the procedure name is empty and the line
        ' number is always 1, while SQL Server reports the real ones.
        Const server = "SqlServer"
        W.Write(CByte(&HAA))
        W.Write(CUShort(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4))
        W.Write(number)
        W.Write(CByte(1))
        W.Write(severity)
        UsVar(message)
        BVar(server)
        BVar("")
        W.Write(1)
    End Sub

    ' Writes the response as packets of at most packetSize bytes, EOM on the last, and empties the buffer
    Sub Send(stream As Stream, packetSize As Integer, spid As Integer)
        W.Flush()
        Dim all = Data.ToArray()
        Dim pos = 0
        Dim id = 1
        Do
            Dim n = Math.Min(packetSize - 8, all.Length - pos)
            Dim last = pos + n >= all.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, 1, 0)
            packet(2) = (n + 8) >> 8
            packet(3) = (n + 8) And &HFF
            packet(4) = (spid >> 8) And &HFF
            packet(5) = spid And &HFF
            packet(6) = id And &HFF
            Array.Copy(all, pos, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            pos += n
            id += 1
            If last Then Exit Do
        Loop
        Data.SetLength(0)
    End Sub
End Class

' One buffered SQLite result set, written as COLMETADATA and ROW tokens with per-column TDS types
Class ResultSet
    Enum Kind
        Int4
        Int8
        Float
        DateTime
        Text
        Blob
    End Enum

    Public ReadOnly Names As New List(Of String)
    Public ReadOnly Rows As New List(Of Object())

    Sub New(r As Microsoft.Data.Sqlite.SqliteDataReader)
        For i = 0 To r.FieldCount - 1
            Names.Add(r.GetName(i))
        Next
        While r.Read()
            Dim row(r.FieldCount - 1) As Object
            For i = 0 To r.FieldCount - 1
                row(i) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
            Next
            Rows.Add(row)
        End While
    End Sub

    Private Shared Function IsDate(v As Object) As Boolean
        Dim s = TryCast(v, String)
        Return s IsNot Nothing AndAlso s.Length > 0 AndAlso s(s.Length - 1) = SqlBackend.DateMarker
    End Function

    ' The TDS type for column col, from the SQLite types of all its values
    Private Function KindOf(col As Integer) As Kind
        Dim text = False, dates = False, blob = False, real = False, ints = False, wide = False
        For Each row In Rows
            Dim v = row(col)
            If IsDate(v) Then
                dates = True
            ElseIf TypeOf v Is String Then
                text = True
            ElseIf TypeOf v Is Long Then
                ints = True
                If CLng(v) < Integer.MinValue OrElse CLng(v) > Integer.MaxValue Then wide = True
            ElseIf TypeOf v Is Double Then
                real = True
            ElseIf TypeOf v Is Byte() Then
                blob = True
            End If
        Next
        ' The type comes from the values present, not from the column's declared type as in SQL
        ' Server; a column with no rows or only NULLs, and one with mixed kinds of values, goes
        ' out as nvarchar.
        If text OrElse (dates AndAlso (blob OrElse real OrElse ints)) OrElse (blob AndAlso (real OrElse ints)) Then Return Kind.Text
        If dates Then Return Kind.DateTime
        If blob Then Return Kind.Blob
        If real Then Return Kind.Float
        If ints Then Return If(wide, Kind.Int8, Kind.Int4)
        Return Kind.Text
    End Function

    Sub Write(b As TdsBuffer)
        Dim kinds(Names.Count - 1) As Kind
        Dim plp(Names.Count - 1) As Boolean
        b.W.Write(CByte(&H81))
        b.W.Write(CUShort(Names.Count))
        For c = 0 To Names.Count - 1
            kinds(c) = KindOf(c)
            For Each row In Rows
                If row(c) Is Nothing Then Continue For
                If kinds(c) = Kind.Text AndAlso SqlBackend.ToText(row(c)).Length > 4000 Then plp(c) = True
                If kinds(c) = Kind.Blob AndAlso CType(row(c), Byte()).Length > 8000 Then plp(c) = True
            Next
            b.W.Write(0)                ' user type
            ' Every column is marked nullable, even one declared NOT NULL, which SQL Server would
            ' report as not nullable.
            b.W.Write(CUShort(1))       ' flags: nullable
            Select Case kinds(c)
                Case Kind.Int4 : b.Bytes(&H26, 4)
                Case Kind.Int8 : b.Bytes(&H26, 8)
                Case Kind.Float : b.Bytes(&H6D, 8)
                Case Kind.DateTime : b.Bytes(&H6F, 8)
                Case Kind.Text
                    b.W.Write(CByte(&HE7))
                    b.W.Write(CUShort(If(plp(c), &HFFFF, 8000)))
                    b.W.Write(TdsBuffer.Collation)
                Case Kind.Blob
                    b.W.Write(CByte(&HA5))
                    b.W.Write(CUShort(If(plp(c), &HFFFF, 8000)))
            End Select
            b.BVar(Names(c))
        Next
        For Each row In Rows
            b.W.Write(CByte(&HD1))
            For c = 0 To Names.Count - 1
                WriteValue(b, kinds(c), plp(c), row(c))
            Next
        Next
    End Sub

    Private Shared Sub WriteValue(b As TdsBuffer, k As Kind, plp As Boolean, v As Object)
        Dim w = b.W
        If v Is Nothing Then
            If k = Kind.Text OrElse k = Kind.Blob Then
                If plp Then w.Write(-1L) Else w.Write(CUShort(&HFFFF))
            Else
                w.Write(CByte(0))
            End If
            Return
        End If
        Select Case k
            Case Kind.Int4
                w.Write(CByte(4)) : w.Write(CInt(v))
            Case Kind.Int8
                w.Write(CByte(8)) : w.Write(CLng(v))
            Case Kind.Float
                w.Write(CByte(8)) : w.Write(Convert.ToDouble(v))
            Case Kind.DateTime
                Dim d = Date.ParseExact(SqlBackend.ToText(v), SqlBackend.DateFormat, Globalization.CultureInfo.InvariantCulture)
                w.Write(CByte(8))
                w.Write((d.Date - New Date(1900, 1, 1)).Days)
                w.Write(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim data = If(k = Kind.Blob, CType(v, Byte()), Encoding.Unicode.GetBytes(SqlBackend.ToText(v)))
                If plp Then
                    w.Write(CLng(data.Length))
                    If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                    w.Write(0)
                Else
                    w.Write(CUShort(data.Length)) : w.Write(data)
                End If
        End Select
    End Sub
End Class
