' Stands in for SQL Server for EDKB09's tests and runs: TDS data types, how values are read from
' requests and written into answers.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>A TDS type: the type byte and its length (fixed length, max length, or &HFFFF for PLP).</summary>
Public Class ColType
    Public Const INTN = &H26, BITN = &H68, FLTN = &H6D, DATETIMN = &H6F, IMAGE = &H22, TEXT = &H23, NTEXT = &H63
    Public Const BIGVARBIN = &HA5, BIGBIN = &HAD, BIGVARCHR = &HA7, BIGCHAR = &HAF, NVARCHAR = &HE7, NCHAR = &HEF
    Public Tds As Integer
    Public Len As Integer
    Public Coll As Byte() = Collation

    Public Sub New(tds As Integer, len As Integer)
        Me.Tds = tds : Me.Len = len
    End Sub

    Public ReadOnly Property IsChars As Boolean
        Get
            Return Tds = BIGVARCHR OrElse Tds = BIGCHAR OrElse Tds = NVARCHAR OrElse Tds = NCHAR
        End Get
    End Property
    Public ReadOnly Property IsShortVar As Boolean
        Get
            Return IsChars OrElse Tds = BIGVARBIN OrElse Tds = BIGBIN
        End Get
    End Property
    Public ReadOnly Property Plp As Boolean
        Get
            Return IsShortVar AndAlso Len = &HFFFF
        End Get
    End Property

    ''' <summary>The answer type of a declared T-SQL column type; Nothing when unknown.</summary>
    Public Shared Function FromDecl(decl As String) As ColType
        Dim d = If(decl, "").Trim().ToLowerInvariant()
        Dim m = Regex.Match(d, "\(\s*(\d+|max)\s*\)")
        Dim n = If(Not m.Success, 0, If(m.Groups(1).Value = "max", &HFFFF, CInt(m.Groups(1).Value)))
        If n > 8000 Then n = &HFFFF
        If d.StartsWith("bigint") Then Return New ColType(INTN, 8)
        If d.StartsWith("smallint") Then Return New ColType(INTN, 2)
        If d.StartsWith("tinyint") Then Return New ColType(INTN, 1)
        If d.StartsWith("int") Then Return New ColType(INTN, 4)
        If d.StartsWith("bit") Then Return New ColType(BITN, 1)
        ' SQL Server sends real as a 4-byte float; here it is reported with 8 bytes, the same as
        ' float.
        If d.StartsWith("float") OrElse d.StartsWith("real") OrElse d.StartsWith("double") Then Return New ColType(FLTN, 8)
        ' date, datetime2, datetimeoffset and smalldatetime all come back as an 8-byte datetime
        ' here. SQL Server has its own types for the first three and sends smalldatetime in 4
        ' bytes.
        If d.StartsWith("date") OrElse d.StartsWith("smalldatetime") Then Return New ColType(DATETIMN, 8)
        If d.StartsWith("image") Then Return New ColType(IMAGE, &H7FFFFFFF)
        If d.Contains("binary") OrElse d = "blob" Then Return New ColType(BIGVARBIN, If(n = 0, &HFFFF, n))
        ' char, nchar, nvarchar and text columns are all reported as single-byte varchar here. SQL
        ' Server sends them as char, nchar, nvarchar and text types, with the N types in UTF-16.
        If d.Contains("char") OrElse d = "text" Then Return New ColType(BIGVARCHR, If(n = 0, If(d = "text", &HFFFF, 1), n))
        Return Nothing
    End Function

    ''' <summary>The answer type of an expression column, by the .NET type of its first value.</summary>
    Public Shared Function FromValue(v As Object) As ColType
        If TypeOf v Is Long Then Return New ColType(INTN, 8)
        If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return New ColType(INTN, 4)
        ' SQL Server reports decimal values with a decimal type; here they become 8-byte float.
        If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return New ColType(FLTN, 8)
        If TypeOf v Is Boolean Then Return New ColType(BITN, 1)
        If TypeOf v Is DateTime Then Return New ColType(DATETIMN, 8)
        If TypeOf v Is Byte() Then Return New ColType(BIGVARBIN, &HFFFF)
        Return New ColType(BIGVARCHR, 8000)
    End Function

    ''' <summary>TYPE_INFO; tableName is written for IMAGE in COLMETADATA only.</summary>
    Public Sub WriteInfo(b As Buf, Optional tableName As String = Nothing)
        b.U8(Tds)
        If Tds = IMAGE Then
            b.I32(Len)
            If tableName IsNot Nothing Then b.U8(1) : b.UsVarChar(tableName)
        ElseIf IsShortVar Then
            b.U16(Len)
            If IsChars Then b.Bytes(Coll)
        Else
            b.U8(Len)
        End If
    End Sub

    Public Sub WriteValue(b As Buf, v As Object)
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            If Tds = IMAGE Then
                b.U8(0)
            ElseIf Plp Then
                b.I64(-1)
            ElseIf IsShortVar Then
                b.U16(&HFFFF)
            Else
                b.U8(0)
            End If
            Return
        End If
        Select Case Tds
            Case INTN
                Dim x = BitConverter.GetBytes(ToLong(v))
                b.U8(Len) : b.M.Write(x, 0, Len)
            Case BITN
                b.U8(1) : b.U8(If(ToLong(v) <> 0, 1, 0))
            Case FLTN
                b.U8(Len)
                If Len = 4 Then b.Bytes(BitConverter.GetBytes(CSng(ToDouble(v)))) Else b.Bytes(BitConverter.GetBytes(ToDouble(v)))
            Case DATETIMN
                Dim dt = ToDate(v)
                Dim days = CInt((dt.Date - New DateTime(1900, 1, 1)).TotalDays)
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000 Then days += 1 : ticks = 0
                b.U8(8) : b.I32(days) : b.I32(CInt(ticks))
            Case IMAGE
                Dim data = ToBytes(v)
                b.U8(16) : b.Bytes(New Byte(15) {}) : b.Bytes(New Byte(7) {}) : b.I32(data.Length) : b.Bytes(data)
            Case Else
                Dim data As Byte()
                If Tds = NVARCHAR OrElse Tds = NCHAR Then
                    data = Encoding.Unicode.GetBytes(ToStr(v))
                ElseIf IsChars Then
                    data = Cp1252.GetBytes(ToStr(v))
                Else
                    data = ToBytes(v)
                End If
                If Plp Then
                    b.I64(data.Length)
                    If data.Length > 0 Then b.I32(data.Length) : b.Bytes(data)
                    b.I32(0)
                Else
                    Dim n = Math.Min(data.Length, Len)
                    b.U16(n) : b.M.Write(data, 0, n)
                End If
        End Select
    End Sub

    ''' <summary>Reads TYPE_INFO of an RPC parameter.</summary>
    Public Shared Function ReadInfo(r As Rd) As ColType
        Dim t = r.U8()
        Dim c As New ColType(t, 0)
        Select Case t
            Case INTN, BITN, FLTN, DATETIMN
                c.Len = r.U8()
            Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                c.Len = r.U16() : c.Coll = r.Bytes(5)
            Case BIGVARBIN, BIGBIN
                c.Len = r.U16()
            Case IMAGE
                c.Len = r.I32()
            Case TEXT, NTEXT
                c.Len = r.I32() : c.Coll = r.Bytes(5)
            Case Else
                ' SQL Server accepts further parameter types, such as decimal, uniqueidentifier
                ' and datetime2, which this stub rejects.
                Throw New SqlErr(8016, "The stand-in does not support parameter type 0x" & t.ToString("X2") & ".")
        End Select
        Return c
    End Function

    ''' <summary>Reads a parameter value of this type: Long, Double, DateTime, String, Byte() or Nothing.</summary>
    Public Function ReadValue(r As Rd) As Object
        Dim data As Byte()
        Select Case Tds
            Case INTN, BITN, FLTN, DATETIMN
                Dim n = r.U8()
                If n = 0 Then Return Nothing
                data = r.Bytes(n)
                If Tds = FLTN Then Return If(n = 4, CDbl(BitConverter.ToSingle(data, 0)), BitConverter.ToDouble(data, 0))
                If Tds = DATETIMN Then
                    If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                    Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(data, 4) / 0.3))
                End If
                Select Case n
                    Case 1 : Return CLng(data(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(data, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(data, 0))
                    Case Else : Return BitConverter.ToInt64(data, 0)
                End Select
            Case IMAGE, TEXT, NTEXT
                Dim n = r.I32()
                If n = -1 Then Return Nothing
                data = r.Bytes(n)
            Case Else
                If Plp Then
                    Dim total = r.U64()
                    If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
                    Dim ms As New IO.MemoryStream
                    Do
                        Dim n = r.I32()
                        If n = 0 Then Exit Do
                        ms.Write(r.D, r.Pos, n) : r.Pos += n
                    Loop
                    data = ms.ToArray()
                Else
                    Dim n = r.U16()
                    If n = &HFFFF Then Return Nothing
                    data = r.Bytes(n)
                End If
        End Select
        If Tds = NVARCHAR OrElse Tds = NCHAR OrElse Tds = NTEXT Then Return Encoding.Unicode.GetString(data)
        ' Decoding always uses code page 1252 and ignores the collation read with the type,
        ' whereas SQL Server uses the collation to pick the code page.
        If IsChars OrElse Tds = TEXT Then Return Cp1252.GetString(data)
        Return data
    End Function

    Public Shared Function ToLong(v As Object) As Long
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is String Then Return CLng(Double.Parse(CStr(v), CultureInfo.InvariantCulture))
        Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
    End Function
    Public Shared Function ToDouble(v As Object) As Double
        If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
        Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
    End Function
    Public Shared Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return CDate(v)
        Return DateTime.Parse(Convert.ToString(v, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
    End Function
    Public Shared Function ToBytes(v As Object) As Byte()
        If TypeOf v Is Byte() Then Return CType(v, Byte())
        Return Cp1252.GetBytes(ToStr(v))
    End Function
    Public Shared Function ToStr(v As Object) As String
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Byte() Then Return Cp1252.GetString(CType(v, Byte()))
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function
End Class
