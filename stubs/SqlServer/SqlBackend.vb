' Stand-in for Microsoft SQL Server (stubs/SqlServer): SQLite side - database files, GO batches, T-SQL translation, registered functions
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module SqlBackend
    ' GETDATE() returns "yyyy-MM-dd HH:mm:ss.fff" followed by this private-use character;
    ' the TDS writer sends a column whose values all end with it as DATETIME.
    Public Const DateMarker As Char = ChrW(&HE000)
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    ' Path of the database file for name (case-insensitive), or Nothing when there is none
    Function FindDatabase(name As String) As String
        For Each f In Directory.GetFiles(DataDir, "*.db")
            If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        Return Nothing
    End Function

    ' Opens a SQLite database and registers the T-SQL functions it lacks
    Function Open(file As String, Optional create As Boolean = False) As SqliteConnection
        Dim csb As New SqliteConnectionStringBuilder With {
            .DataSource = file,
            .Mode = If(create, SqliteOpenMode.ReadWriteCreate, SqliteOpenMode.ReadWrite)}
        Dim conn As New SqliteConnection(csb.ToString())
        conn.Open()
        conn.CreateFunction(Of Object)("GETDATE", Function() DateTime.Now.ToString(DateFormat, CultureInfo.InvariantCulture) & DateMarker)
        conn.CreateFunction(Of Object, Object)("LEN",
            Function(s) If(s Is Nothing, Nothing, CObj(ToText(s).TrimEnd(" "c).Length)))
        conn.CreateFunction(Of Object, Object, Object)("RIGHT",
            Function(s, n)
                If s Is Nothing OrElse n Is Nothing Then Return Nothing
                Dim t = ToText(s)
                Return t.Substring(t.Length - Math.Max(0, Math.Min(t.Length, CInt(n))))
            End Function)
        Return conn
    End Function

    ' Text form of a SQLite value (GetDate() marker removed)
    Function ToText(v As Object) As String
        Return Convert.ToString(v, CultureInfo.InvariantCulture).TrimEnd(DateMarker)
    End Function

    ' Deletes <DataDir>/<name>.db, creates it afresh and runs the given T-SQL script files in it
    Sub CreateDatabase(name As String, files As String())
        For Each script In files
            If Not File.Exists(script) Then Throw New FileNotFoundException("no such file: " & script)
        Next
        Dim dbFile = Path.Combine(DataDir, name & ".db")
        For Each suffix In {"", "-journal", "-wal", "-shm"}
            If File.Exists(dbFile & suffix) Then File.Delete(dbFile & suffix)
        Next
        Dim failure As String = Nothing
        Using conn = Open(dbFile, True)
            For Each script In files
                Dim n = 0
                For Each batch In SplitBatches(File.ReadAllText(script))
                    n += 1
                    If batch.Trim() = "" Then Continue For
                    Try
                        Using cmd = conn.CreateCommand()
                            cmd.CommandText = Translate(batch)
                            cmd.ExecuteNonQuery()
                        End Using
                    Catch ex As Exception
                        failure = script & ", batch " & n & ": " & ex.Message
                    End Try
                    If failure IsNot Nothing Then Exit For
                Next
                If failure IsNot Nothing Then Exit For
            Next
        End Using
        SqliteConnection.ClearAllPools()
        If failure IsNot Nothing Then
            File.Delete(dbFile)
            Throw New Exception(failure)
        End If
    End Sub

    ' Splits a script at lines consisting only of GO
    Function SplitBatches(script As String) As List(Of String)
        Dim batches As New List(Of String)
        Dim current As New StringBuilder()
        For Each line In script.Split(ControlChars.Lf)
            If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                batches.Add(current.ToString())
                current.Clear()
            Else
                current.Append(line).Append(ControlChars.Lf)
            End If
        Next
        batches.Add(current.ToString())
        Return batches
    End Function

    ' The database name when the whole batch is "USE name;", else Nothing
    Function UseTarget(sql As String) As String
        Dim m = Regex.Match(sql, "^\s*USE\s+(?:\[([^\]]+)\]|([^\s;]+))\s*;?\s*$", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return m.Groups(1).Value & m.Groups(2).Value
    End Function

    ' Rewrites what SQLite lacks: SELECT TOP n -> LIMIT n, 'literal' + x -> 'literal' || x
    Function Translate(sql As String) As String
        Dim masked = Mask(sql)
        Dim edits As New List(Of (Pos As Integer, Remove As Integer, Insert As String))
        For Each m As Match In Regex.Matches(masked, "'\s*(\+)")
            edits.Add((m.Groups(1).Index, 1, "||"))
        Next
        For Each m As Match In Regex.Matches(masked, "\bSELECT\s+(TOP\s+(\d+)\s+)", RegexOptions.IgnoreCase)
            Dim top = m.Groups(1)
            Dim limit = "LIMIT " & m.Groups(2).Value
            edits.Add((top.Index, top.Length, ""))
            Dim semi = masked.IndexOf(";"c, top.Index)
            edits.Add(If(semi < 0, (masked.Length, 0, ControlChars.Lf & limit), (semi, 0, " " & limit)))
        Next
        Dim result As New StringBuilder(sql)
        For Each e In edits.OrderByDescending(Function(x) x.Pos)
            result.Remove(e.Pos, e.Remove).Insert(e.Pos, e.Insert)
        Next
        Return result.ToString()
    End Function

    ' Copy of sql with the insides of literals, quoted names and comments blanked out (same length)
    Function Mask(sql As String) As String
        Dim s = sql.ToCharArray()
        Dim i = 0
        While i < s.Length
            Dim c = s(i)
            Dim close As Char = Nothing
            If c = "'"c Then close = "'"c
            If c = "["c Then close = "]"c
            If c = """"c Then close = """"c
            If close <> Nothing Then
                Dim j = i + 1
                Do While j < s.Length
                    If s(j) = close Then
                        If j + 1 < s.Length AndAlso s(j + 1) = close Then
                            s(j) = "_"c : s(j + 1) = "_"c : j += 2 : Continue Do
                        End If
                        Exit Do
                    End If
                    s(j) = "_"c
                    j += 1
                Loop
                i = j + 1
            ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                Do While i < s.Length AndAlso s(i) <> ControlChars.Lf
                    s(i) = " "c : i += 1
                Loop
            ElseIf c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2)
                e = If(e < 0, s.Length, e + 2)
                Do While i < e
                    s(i) = " "c : i += 1
                Loop
            Else
                i += 1
            End If
        End While
        Return New String(s)
    End Function
End Module
