' Stands in for Word's interop assembly (Microsoft.Office.Interop.Word) for EDKB09; Word itself
' is not rebuilt. Reads the plain text of an RTF file: body, first header and footer, and the
' body's bookmarks ({\*\bkmkstart X} ... {\*\bkmkend X}) as character positions.

Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Text

Namespace Microsoft.Office.Interop.Word
    Friend Class RtfReader
        Private Enum Dest
            Body
            Header
            Footer
            Skip
            MarkStart
            MarkEnd
        End Enum

        Private Structure Group
            Public Dest As Dest
            Public Uc As Integer
        End Structure

        ' Groups whose text is not part of the body (besides every {\* ...} destination).
        Private Shared ReadOnly Skipped As New HashSet(Of String)(New String() {
            "fonttbl", "colortbl", "stylesheet", "info", "pict", "object", "listtable", "listoverridetable",
            "rsidtbl", "generator", "themedata", "colorschememapping", "latentstyles", "datastore",
            "xmlnstbl", "filetbl", "revtbl", "headerl", "headerf", "footerl", "footerf", "footnote",
            "annotation", "shprslt", "nonshppict", "fldinst", "listtext", "pntext"})

        Friend Shared ReadOnly Cp1252 As Char() = Encoding.GetEncoding(1252).GetChars(Enumerable.Range(0, 256).Select(Function(b) CByte(b)).ToArray())

        Friend Body As String
        Friend Header As String = ""
        Friend Footer As String = ""
        Friend ReadOnly Bookmarks As New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)

        Friend Shared Function Read(path As String) As RtfReader
            Dim bytes = File.ReadAllBytes(path)
            ' Every byte is mapped through code page 1252, and so are the \'hh escapes further
            ' down; \ansicpg and font charsets are ignored. Word decodes such text by the code
            ' page the RTF declares.
            Dim s = New String(Array.ConvertAll(bytes, Function(b) Cp1252(b)))
            If Not s.TrimStart().StartsWith("{\rtf", StringComparison.Ordinal) Then Throw New InvalidDataException(path & " is not an RTF file.")
            Dim r As New RtfReader()
            r.Parse(s)
            Return r
        End Function

        Private ReadOnly _out As New Dictionary(Of Dest, StringBuilder) From {
            {Dest.Body, New StringBuilder()}, {Dest.Header, New StringBuilder()}, {Dest.Footer, New StringBuilder()},
            {Dest.MarkStart, New StringBuilder()}, {Dest.MarkEnd, New StringBuilder()}}
        Private _cur As Group
        Private _skip As Integer
        Private _hadHeader, _hadFooter As Boolean

        Private Sub Parse(s As String)
            Dim stack As New Stack(Of Group)
            _cur = New Group With {.Dest = Dest.Body, .Uc = 1}
            Dim groupStart = False, star = False
            Dim i = 0
            While i < s.Length
                Dim c = s(i)
                i += 1
                Select Case c
                    Case "{"c
                        stack.Push(_cur) : groupStart = True : star = False
                    Case "}"c
                        If stack.Count = 0 Then Exit While
                        EndGroup(stack.Peek().Dest)
                        _cur = stack.Pop() : groupStart = False
                    Case ChrW(13), ChrW(10)
                    Case "\"c
                        If i >= s.Length Then Exit While
                        Dim n = s(i)
                        If Char.IsLetter(n) Then
                            Dim w = i
                            While i < s.Length AndAlso Char.IsLetter(s(i)) : i += 1 : End While
                            Dim word = s.Substring(w, i - w)
                            Dim p = i
                            If i < s.Length AndAlso s(i) = "-"c Then i += 1
                            While i < s.Length AndAlso Char.IsDigit(s(i)) : i += 1 : End While
                            Dim hasParam = i > p AndAlso s.Substring(p, i - p) <> "-"
                            Dim param = If(hasParam, Integer.Parse(s.Substring(p, i - p)), 0)
                            If i < s.Length AndAlso s(i) = " "c Then i += 1
                            If groupStart Then StartGroup(word, star, stack.Peek().Dest)
                            groupStart = False
                            i = ControlWord(word, param, i)
                        Else
                            i += 1
                            If n <> "*"c Then groupStart = False
                            Select Case n
                                Case "'"c
                                    If i + 2 <= s.Length Then Emit(Cp1252(Convert.ToInt32(s.Substring(i, 2), 16)))
                                    i += 2
                                Case "*"c : star = True
                                Case "\"c, "{"c, "}"c : Emit(n)
                                Case "~"c : Emit(ChrW(160))
                                Case "_"c : Emit("-"c)
                                Case ChrW(13), ChrW(10) : Emit(ChrW(13))
                            End Select
                        End If
                    Case Else
                        Emit(c)
                End Select
                If c <> "{"c AndAlso c <> "\"c Then groupStart = False
            End While
            Body = _out(Dest.Body).ToString()
            Header = _out(Dest.Header).ToString()
            Footer = _out(Dest.Footer).ToString()
        End Sub

        ' The first control word of a group decides where the group's text goes.
        Private Sub StartGroup(word As String, star As Boolean, parent As Dest)
            If _cur.Dest = Dest.Skip Then Return
            If word = "bkmkstart" OrElse word = "bkmkend" Then
                _cur.Dest = If(parent <> Dest.Body, Dest.Skip, If(word = "bkmkstart", Dest.MarkStart, Dest.MarkEnd))
                If _cur.Dest <> Dest.Skip Then _out(_cur.Dest).Clear()
            ElseIf word = "header" OrElse word = "headerr" Then
                _cur.Dest = If(_hadHeader, Dest.Skip, Dest.Header) : _hadHeader = True
            ElseIf word = "footer" OrElse word = "footerr" Then
                _cur.Dest = If(_hadFooter, Dest.Skip, Dest.Footer) : _hadFooter = True
            ElseIf star OrElse Skipped.Contains(word) Then
                _cur.Dest = Dest.Skip
            End If
        End Sub

        Private Sub EndGroup(parent As Dest)
            If (_cur.Dest <> Dest.MarkStart AndAlso _cur.Dest <> Dest.MarkEnd) OrElse parent = _cur.Dest Then Return
            Dim name = _out(_cur.Dest).ToString().Trim()
            Dim pos = _out(Dest.Body).Length
            If _cur.Dest = Dest.MarkStart Then
                Bookmarks(name) = New Integer() {pos, pos}
            ElseIf Bookmarks.ContainsKey(name) Then
                Bookmarks(name)(1) = pos
            End If
        End Sub

        Private Function ControlWord(word As String, param As Integer, i As Integer) As Integer
            Select Case word
                ' Here a row ends with a single CR and a cell with a tab. In Word's document text,
                ' a table cell ends with an end-of-cell mark, which is a CR followed by character
                ' 7.
                Case "par", "row" : Emit(ChrW(13))
                Case "page", "sect" : Emit(ChrW(12))
                Case "line" : Emit(ChrW(11))
                Case "tab", "cell" : Emit(ChrW(9))
                Case "emdash" : Emit(ChrW(&H2014))
                Case "endash" : Emit(ChrW(&H2013))
                Case "bullet" : Emit(ChrW(&H2022))
                Case "lquote" : Emit(ChrW(&H2018))
                Case "rquote" : Emit(ChrW(&H2019))
                Case "ldblquote" : Emit(ChrW(&H201C))
                Case "rdblquote" : Emit(ChrW(&H201D))
                Case "u"
                    Emit(ChrW(If(param < 0, param + 65536, param)))
                    _skip = _cur.Uc
                Case "uc" : _cur.Uc = param
                Case "bin" : Return i + param
            End Select
            Return i
        End Function

        Private Sub Emit(c As Char)
            If _skip > 0 Then _skip -= 1 : Return
            If _cur.Dest <> Dest.Skip Then _out(_cur.Dest).Append(c)
        End Sub
    End Class
End Namespace
