' Stands in for SQL Server for EDKB09's tests and runs: one SQLite file per database, created
' from <schemafolder>/<name>.sql on first use. T-SQL is translated only as far as EDKB09 needs.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class ColInfo
    Public Name As String
    Public DeclType As String
    Public IsKey As Boolean
    Public IsIdentity As Boolean
End Class

''' <summary>A SQL error with its SQL Server number, sent to the client as an ERROR token.</summary>
Public Class SqlErr
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Public Class Db
    Public Conn As SqliteConnection
    ''' <summary>All sessions of one database share its connection; requests run one at a time.</summary>
    Public ReadOnly Lock As New Object
    Private Shared ReadOnly All As New Dictionary(Of String, Db)(StringComparer.OrdinalIgnoreCase)

    Public Shared Function Open(name As String) As Db
        If String.IsNullOrEmpty(name) Then name = "master"
        SyncLock All
            Dim d As Db = Nothing
            If All.TryGetValue(name, d) Then Return d
            Dim file = Path.Combine(DataDir, name.ToLowerInvariant() & ".sqlite")
            Dim isNew = Not IO.File.Exists(file)
            d = New Db
            d.Conn = New SqliteConnection("Data Source=" & file & ";Version=3;")
            d.Conn.Open()
            If isNew Then
                Try
                    Dim schema = Path.Combine(SchemaDir, name & ".sql")
                    If Not IO.File.Exists(schema) Then schema = Path.Combine(SchemaDir, name.ToLowerInvariant() & ".sql")
                    ' A database of a test run, e.g. edoka_1a2b, takes the schema of edoka.
                    If Not IO.File.Exists(schema) Then schema = Path.Combine(SchemaDir, name.ToLowerInvariant().Split("_"c)(0) & ".sql")
                    If IO.File.Exists(schema) Then
                        For Each s In Session.SplitSql(IO.File.ReadAllText(schema))
                            Using cmd As New SqliteCommand(Translate(s), d.Conn)
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                    End If
                Catch
                    d.Conn.Close()
                    IO.File.Delete(file)
                    Throw
                End Try
            End If
            All(name) = d
            Return d
        End SyncLock
    End Function

    ''' <summary>T-SQL to SQLite: drops the dbo schema and turns an int identity key into an autoincrement key.</summary>
    Public Shared Function Translate(sql As String) As String
        Dim s = Regex.Replace(sql, "(\[dbo\]|\bdbo)\s*\.\s*", "", RegexOptions.IgnoreCase)
        Return Regex.Replace(s, "\bint\s+identity\s*(\(\s*\d+\s*,\s*\d+\s*\))?\s+primary\s+key", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>The columns of a table with their declared T-SQL types; empty when there is no such table.</summary>
    Public Function Columns(table As String) As List(Of ColInfo)
        Dim list As New List(Of ColInfo)
        Using cmd As New SqliteCommand("PRAGMA table_info([" & table.Trim("["c, "]"c) & "])", Conn)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim c As New ColInfo With {.Name = CStr(r("name")), .DeclType = Convert.ToString(r("type")), .IsKey = Convert.ToInt64(r("pk")) > 0}
                    ' Only the translated identity key is declared INTEGER (T-SQL files say int).
                    c.IsIdentity = c.IsKey AndAlso c.DeclType = "INTEGER"
                    If c.IsIdentity Then c.DeclType = "int"
                    list.Add(c)
                End While
            End Using
        End Using
        Return list
    End Function
End Class
