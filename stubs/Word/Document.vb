' Stands in for Word's interop assembly (Microsoft.Office.Interop.Word) for EDKB09; Word itself
' is not rebuilt. A document: body text read from an RTF file (paragraphs as Chr(13), page
' breaks as Chr(12)), bookmarks as character positions, per-page headers/footers; output as
' PostScript (PrintOut) or PDF (SaveAs, through ps2pdf).

Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO

Namespace Microsoft.Office.Interop.Word
    Public Class Document
        Private ReadOnly _app As Application
        Private _text As String
        Private ReadOnly _bookmarks As Bookmarks
        Private ReadOnly _headers As New Dictionary(Of Integer, HeaderFooter)
        Private ReadOnly _footers As New Dictionary(Of Integer, HeaderFooter)
        Private ReadOnly _headerText As String
        Private ReadOnly _footerText As String
        Private _shapeCount As Integer

        Friend Sub New(app As Application, path As String)
            _app = app
            Dim rtf = RtfReader.Read(path)
            _text = rtf.Body
            _headerText = rtf.Header
            _footerText = rtf.Footer
            _bookmarks = New Bookmarks(Me, rtf.Bookmarks)
        End Sub

        Friend ReadOnly Property App As Application
            Get
                Return _app
            End Get
        End Property

        Friend ReadOnly Property Text As String
            Get
                Return _text
            End Get
        End Property

        Friend ReadOnly Property PageCount As Integer
            Get
                ' Word counts laid-out pages; here only Chr(12) breaks split pages, so body text
                ' that would overflow a printed page still counts as one page.
                Return _text.Split(ChrW(12)).Length
            End Get
        End Property

        Friend Function PageStart(page As Integer) As Integer
            Dim pos = 0
            For p = 2 To page
                pos = _text.IndexOf(ChrW(12), pos) + 1
            Next
            Return pos
        End Function

        Friend Function PageText(page As Integer) As String
            Return _text.Split(ChrW(12))(page - 1)
        End Function

        Friend Function HeaderFooterOf(page As Integer, isHeader As Boolean) As HeaderFooter
            Dim map = If(isHeader, _headers, _footers)
            ' Each page gets its own header or footer, started from the file's text, so an edit
            ' shows on that page only. In Word, headers and footers belong to a section, and an
            ' edit shows on every page of it.
            If Not map.ContainsKey(page) Then map(page) = New HeaderFooter(Me, isHeader, If(isHeader, _headerText, _footerText))
            Return map(page)
        End Function

        Friend Function NextShapeName() As String
            _shapeCount += 1
            Return "Text Box " & _shapeCount
        End Function

        ''' <summary>Replaces [start, end) with s; bookmarks after it move, a bookmark around it (or empty at start) wraps the new text.</summary>
        Friend Sub Replace(start As Integer, [end] As Integer, s As String)
            start = Math.Max(0, Math.Min(start, _text.Length))
            [end] = Math.Max(start, Math.Min([end], _text.Length))
            _text = _text.Substring(0, start) & s & _text.Substring([end])
            Dim delta = s.Length - ([end] - start)
            For Each b In _bookmarks.All
                Dim bs = b.Start, be = b.End
                If bs > start Then b.Start = If(bs >= [end], bs + delta, start + s.Length)
                If be > start OrElse (be = start AndAlso bs = start) Then b.End = If(be >= [end], be + delta, start + s.Length)
            Next
        End Sub

        Public ReadOnly Property Bookmarks As Bookmarks
            Get
                Return _bookmarks
            End Get
        End Property

        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            Dim s = If(Start Is Nothing, 0, CInt(Start))
            Dim e = If([End] Is Nothing, _text.Length, CInt([End]))
            If s < 0 OrElse e < s OrElse e > _text.Length Then Throw New ArgumentOutOfRangeException(NameOf(Start), "Range " & s & "-" & e & " lies outside the document.")
            Return New Range(Me, s, e)
        End Function

        ''' <summary>Supports "NUMBER OF PAGES" (pages are separated by page breaks).</summary>
        Public ReadOnly Property BuiltInDocumentProperties(Index As Object) As Object
            Get
                If String.Equals(CStr(Index), "NUMBER OF PAGES", StringComparison.OrdinalIgnoreCase) Then
                    Return New Microsoft.Office.Core.DocumentProperty(Function() PageCount)
                End If
                Throw New ArgumentException("Unknown built-in document property: " & CStr(Index))
            End Get
        End Property

        ''' <summary>Writes a PDF: PostScript to a temporary file, then ps2pdf (waited for).</summary>
        Public Sub SaveAs(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing)
            ' Word saves in its default format when FileFormat is omitted and accepts many
            ' formats; this stub throws for everything but PDF.
            If FileFormat Is Nothing OrElse CInt(FileFormat) <> WdSaveFormat.wdFormatPDF Then Throw New NotSupportedException("Only wdFormatPDF can be saved.")
            Dim ps = Path.Combine(Path.GetTempPath(), "edkb09-word-" & Guid.NewGuid().ToString("N") & ".ps")
            Try
                PostScript.Write(Me, ps)
                Run("ps2pdf", ps, CStr(FileName))
            Finally
                File.Delete(ps)
            End Try
        End Sub

        ''' <summary>Prints to a file: PostScript to OutputFileName (EDKB09 always prints with PrintToFile).</summary>
        Public Sub PrintOut(Optional OutputFileName As Object = Nothing, Optional PrintToFile As Object = Nothing)
            ' PrintToFile and ActivePrinter are ignored, and PostScript always goes to
            ' OutputFileName. Word prints to the active printer unless PrintToFile is True.
            PostScript.Write(Me, CStr(OutputFileName))
        End Sub

        Private Shared Sub Run(exe As String, ParamArray args() As String)
            Dim psi As New ProcessStartInfo(exe, String.Join(" ", Array.ConvertAll(args, Function(a) """" & a.Replace("""", "\""") & """")))
            psi.UseShellExecute = False
            Using p = Process.Start(psi)
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New IOException(exe & " failed with exit code " & p.ExitCode & ".")
            End Using
        End Sub

        ''' <summary>Closes without saving (wdDoNotSaveChanges) and clears ActiveDocument.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CInt(SaveChanges) <> WdSaveOptions.wdDoNotSaveChanges Then Throw New NotSupportedException("Only wdDoNotSaveChanges is supported.")
            _app.Closed(Me)
        End Sub
    End Class

    Public Class Bookmarks
        Private ReadOnly _items As New Dictionary(Of String, Bookmark)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(doc As Document, marks As Dictionary(Of String, Integer()))
            For Each kv In marks
                _items(kv.Key) = New Bookmark(doc, kv.Value(0), kv.Value(1))
            Next
        End Sub

        Friend ReadOnly Property All As IEnumerable(Of Bookmark)
            Get
                Return _items.Values
            End Get
        End Property

        Public Function Exists(Name As String) As Boolean
            Return _items.ContainsKey(Name)
        End Function

        ''' <summary>
        ''' Word also accepts a numeric index here; this stub turns any index into a string, so 1
        ''' looks for a bookmark named "1".
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As Bookmark
            Get
                Dim b As Bookmark = Nothing
                If Not _items.TryGetValue(CStr(Index), b) Then Throw New ArgumentException("The bookmark '" & CStr(Index) & "' does not exist.")
                Return b
            End Get
        End Property
    End Class

    Public Class Bookmark
        Private ReadOnly _doc As Document
        Friend Start As Integer
        Friend [End] As Integer

        Friend Sub New(doc As Document, s As Integer, e As Integer)
            _doc = doc : Start = s : [End] = e
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(_doc, Start, [End])
            End Get
        End Property
    End Class

    ''' <summary>A stretch of the body text, or (TextFrame.TextRange) the whole text of a text box.</summary>
    Public Class Range
        Private ReadOnly _doc As Document
        Private ReadOnly _box As Shape
        Private ReadOnly _start As Integer
        Private _end As Integer

        Friend Sub New(doc As Document, s As Integer, e As Integer)
            _doc = doc : _start = s : _end = e
        End Sub

        Friend Sub New(box As Shape)
            _box = box
        End Sub

        Public ReadOnly Property Start As Integer
            Get
                Return If(_box Is Nothing, _start, 0)
            End Get
        End Property

        Public ReadOnly Property [End] As Integer
            Get
                Return If(_box Is Nothing, _end, _box.Text.Length)
            End Get
        End Property

        ''' <summary>Setting replaces the text in the document; a bookmark around the range stays around the new text.</summary>
        Public Property Text As String
            Get
                If _box IsNot Nothing Then Return _box.Text
                Dim t = _doc.Text
                Dim s = Math.Min(_start, t.Length)
                Return t.Substring(s, Math.Min(_end, t.Length) - s)
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If _box IsNot Nothing Then
                    _box.Text = value
                Else
                    ' In Word, assigning text to a bookmark's whole range deletes the bookmark;
                    ' Replace here keeps the bookmark around the new text.
                    _doc.Replace(_start, _end, value)
                    _end = _start + value.Length
                End If
            End Set
        End Property

        ''' <summary>Font of a text box's text (body text has no modelled font).</summary>
        Public ReadOnly Property Font As Font
            Get
                If _box Is Nothing Then Throw New NotSupportedException("Fonts are kept for text box text only.")
                Return _box.Font
            End Get
        End Property
    End Class

    ''' <summary>Character formatting of a text box's text, used when it is written out.</summary>
    Public Class Font
        Public Property Name As String = "Helvetica"
        Public Property Size As Single = 10
        Public Property Spacing As Single
        ''' <summary>Nonzero (True = -1) prints the text in capitals.</summary>
        Public Property AllCaps As Integer
    End Class
End Namespace
