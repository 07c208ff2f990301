' Stands in for Word's interop assembly (Microsoft.Office.Interop.Word) for EDKB09; Word itself
' is not rebuilt. Writes a document as PostScript on A4 pages: each page's body lines
' (Helvetica 11 pt, left margin 72 pt), header/footer text and text boxes, one showpage per page.
' Fonts are reencoded with ISOLatin1Encoding so characters up to 255 print.

Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text

Namespace Microsoft.Office.Interop.Word
    Friend Module PostScript
        Private Const PageW As Single = 595, PageH As Single = 842, Margin As Single = 72
        Private Const BodyFont As String = "Helvetica", BodySize As Single = 11, WrapAt As Integer = 85

        ' The standard PostScript fonts with a Latin alphabet; any other font prints as Courier.
        Private ReadOnly StandardFonts As String() = (
            "Times-Roman Times-Bold Times-Italic Times-BoldItalic Helvetica Helvetica-Bold Helvetica-Oblique " &
            "Helvetica-BoldOblique Helvetica-Narrow Helvetica-Narrow-Bold Helvetica-Narrow-Oblique " &
            "Helvetica-Narrow-BoldOblique Courier Courier-Bold Courier-Oblique Courier-BoldOblique " &
            "AvantGarde-Book AvantGarde-BookOblique AvantGarde-Demi AvantGarde-DemiOblique Bookman-Demi " &
            "Bookman-DemiItalic Bookman-Light Bookman-LightItalic NewCenturySchlbk-Roman NewCenturySchlbk-Bold " &
            "NewCenturySchlbk-Italic NewCenturySchlbk-BoldItalic Palatino-Roman Palatino-Bold Palatino-Italic " &
            "Palatino-BoldItalic ZapfChancery-MediumItalic").Split(" "c)

        Friend Sub Write(doc As Document, path As String)
            Dim pages = doc.PageCount
            Dim ps As New StringBuilder()
            Dim body As New StringBuilder()
            Dim fonts As New HashSet(Of String) From {BodyFont}
            For p = 1 To pages
                body.AppendLine("%%Page: " & p & " " & p)
                Dim y = PageH - Margin - BodySize
                ' Body lines never move to a following page: when a page's text runs past the
                ' bottom margin, y keeps falling below it. Word moves overflowing text onto new
                ' pages.
                For Each line In Wrap(doc.PageText(p))
                    Text(body, BodyFont, BodySize, 0, Margin, y, line)
                    y -= BodySize * 1.2F
                Next
                For Each isHeader In {True, False}
                    Dim hf = doc.HeaderFooterOf(p, isHeader)
                    Dim hy = If(isHeader, PageH - 36 - BodySize, 36.0F)
                    For Each line In Wrap(hf.Text)
                        Text(body, BodyFont, BodySize, 0, Margin, hy, line)
                        hy -= BodySize * 1.2F
                    Next
                    For Each shp In hf.Shapes.Items
                        Dim f = FontOf(shp.Font.Name)
                        fonts.Add(f)
                        Dim fr = shp.TextFrame
                        Dim ty = PageH - shp.Top - fr.MarginTop - shp.Font.Size
                        ' Text-box lines are split only at line breaks and are never wrapped to
                        ' the box's Width. Word wraps the text inside a text box to the box's
                        ' width.
                        For Each line In Lines(shp.Text)
                            If shp.Font.AllCaps <> 0 Then line = line.ToUpperInvariant()
                            Text(body, f, shp.Font.Size, shp.Font.Spacing, shp.Left + fr.MarginLeft, ty, line)
                            ty -= shp.Font.Size * 1.2F
                        Next
                        If shp.LineVisible Then body.AppendLine(String.Format(CultureInfo.InvariantCulture,
                            "0.75 setlinewidth {0} {1} {2} {3} rectstroke", N(shp.Left), N(PageH - shp.Top - shp.Height), N(shp.Width), N(shp.Height)))
                    Next
                Next
                body.AppendLine("showpage")
            Next
            ps.AppendLine("%!PS-Adobe-3.0")
            ps.AppendLine("%%Pages: " & pages)
            ps.AppendLine("%%BoundingBox: 0 0 " & N(PageW) & " " & N(PageH))
            ps.AppendLine("%%EndComments")
            ps.AppendLine("<< /PageSize [" & N(PageW) & " " & N(PageH) & "] >> setpagedevice")
            ps.AppendLine("/RE { findfont dup length dict begin { 1 index /FID ne { def } { pop pop } ifelse } forall")
            ' ISOLatin1Encoding puts /minus at 45; /hyphen keeps "-" a hyphen in the PDF text.
            ps.AppendLine("  /Encoding ISOLatin1Encoding 256 array copy dup 45 /hyphen put def currentdict end definefont pop } bind def")
            For Each f In fonts
                ps.AppendLine("/" & f & "-L1 /" & f & " RE")
            Next
            ps.Append(body)
            ps.AppendLine("%%EOF")
            File.WriteAllText(path, ps.ToString(), Encoding.ASCII)
        End Sub

        Private Function FontOf(name As String) As String
            Dim f = StandardFonts.FirstOrDefault(Function(s) String.Equals(s, name, StringComparison.OrdinalIgnoreCase))
            Return If(f, "Courier")
        End Function

        Private Sub Text(sb As StringBuilder, font As String, size As Single, spacing As Single, x As Single, y As Single, s As String)
            If s.Length = 0 Then Return
            sb.AppendLine(String.Format(CultureInfo.InvariantCulture, "/{0}-L1 findfont {1} scalefont setfont {2} {3} moveto {4} 0 ({5}) ashow",
                font, N(size), N(x), N(y), N(spacing), Escape(s)))
        End Sub

        Private Function N(v As Single) As String
            Return v.ToString("0.##", CultureInfo.InvariantCulture)
        End Function

        ' ( ) \ are escaped; characters outside printable ASCII as octal (Latin-1), others as "?".
        Private Function Escape(s As String) As String
            Dim sb As New StringBuilder()
            For Each c In s
                Dim code = AscW(c)
                If c = "("c OrElse c = ")"c OrElse c = "\"c Then
                    sb.Append("\"c).Append(c)
                ElseIf code >= 32 AndAlso code < 127 Then
                    sb.Append(c)
                ElseIf code < 256 Then
                    sb.Append("\"c).Append(Convert.ToString(code, 8).PadLeft(3, "0"c))
                Else
                    sb.Append("?"c)
                End If
            Next
            Return sb.ToString()
        End Function

        Private Function Lines(s As String) As String()
            Return s.Replace(vbCrLf, vbCr).Split(ChrW(13), ChrW(10), ChrW(11))
        End Function

        ' Body lines: tabs as spaces, long lines broken at a space before WrapAt characters.
        Private Iterator Function Wrap(s As String) As IEnumerable(Of String)
            For Each line In Lines(s.Replace(vbTab, "    "))
                While line.Length > WrapAt
                    Dim cut = line.LastIndexOf(" "c, WrapAt)
                    If cut <= 0 Then cut = WrapAt
                    Yield line.Substring(0, cut)
                    line = line.Substring(cut).TrimStart()
                End While
                Yield line
            Next
        End Function
    End Module
End Namespace
