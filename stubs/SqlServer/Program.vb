' Stands in for SQL Server for EDKB09's tests and runs: a small TDS 7.4 server that keeps each
' database in a SQLite file. Usage: mono SqlServer.exe <port> <datafolder> <schemafolder>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Public DataDir As String
    Public SchemaDir As String
    Public ReadOnly Cp1252 As Encoding = Encoding.GetEncoding(1252)
    ' LCID 0x0409, flags IgnoreCase/IgnoreKana/IgnoreWidth, sort id 52 = SQL_Latin1_General_CP1_CI_AS (code page 1252).
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: mono SqlServer.exe <port> <datafolder> <schemafolder>")
            Return 2
        End If
        Dim port = CInt(args(0))
        DataDir = Path.GetFullPath(args(1))
        SchemaDir = Path.GetFullPath(args(2))
        Directory.CreateDirectory(DataDir)
        ' Only the loopback address is bound, so only clients on the same machine can connect,
        ' whereas SQL Server listens on its configured network addresses.
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim t As New Thread(Sub() Call New Session(client).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Function
End Module

''' <summary>Little-endian writer for TDS tokens.</summary>
Public Class Buf
    Public ReadOnly M As New MemoryStream
    Public Sub U8(v As Integer)
        M.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub Bytes(b As Byte())
        M.Write(b, 0, b.Length)
    End Sub
    Public Sub BVarChar(s As String)
        U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarChar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public ReadOnly Property Length As Integer
        Get
            Return CInt(M.Length)
        End Get
    End Property
    Public Function ToArray() As Byte()
        Return M.ToArray()
    End Function
    ''' <summary>Writes a token whose body is preceded by its USHORT length.</summary>
    Public Sub Token(tok As Integer, body As Buf)
        U8(tok) : U16(body.Length) : Bytes(body.ToArray())
    End Sub
End Class

''' <summary>Little-endian reader over a request message.</summary>
Public Class Rd
    Public ReadOnly D As Byte()
    Public Pos As Integer
    Public Sub New(data As Byte())
        D = data
    End Sub
    Public Function U8() As Integer
        Pos += 1 : Return D(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return D(Pos - 2) Or (CInt(D(Pos - 1)) << 8)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(D, Pos - 4)
    End Function
    Public Function U64() As ULong
        Pos += 8 : Return BitConverter.ToUInt64(D, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(D, Pos, b, 0, n)
        Pos += n
        Return b
    End Function
    Public Function Str(chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function
    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= D.Length
        End Get
    End Property
End Class
