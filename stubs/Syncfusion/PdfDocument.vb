' Stands in for the Syncfusion PDF library for EDKB09, handing the work on to PDFsharp.
' Syncfusion.Pdf.PdfDocument: a new, empty output document into which pages are imported.

Namespace Syncfusion.Pdf

    Public Class PdfDocument

        Private ReadOnly _doc As New PdfSharp.Pdf.PdfDocument()

        ' Accepted and kept; PDFsharp needs no such switch.
        Public Property EnableMemoryOptimization As Boolean

        ' Imports the pages startIndex..endIndex (inclusive, zero-based) of ldDoc, in order.
        Public Sub ImportPageRange(ldDoc As Parsing.PdfLoadedDocument, startIndex As Integer, endIndex As Integer)
            If ldDoc Is Nothing Then Throw New ArgumentNullException(NameOf(ldDoc))
            Dim src As PdfSharp.Pdf.PdfDocument = ldDoc.Inner
            If startIndex < 0 OrElse endIndex >= src.PageCount OrElse (endIndex < startIndex AndAlso endIndex <> startIndex - 1) Then
                Throw New ArgumentOutOfRangeException(NameOf(startIndex), "Page range " & startIndex & ".." & endIndex & " outside 0.." & (src.PageCount - 1) & ".")
            End If
            For i As Integer = startIndex To endIndex
                _doc.AddPage(src.Pages(i))
            Next
        End Sub

        Public Sub Save(fileName As String)
            _doc.Save(fileName)
        End Sub

        Public Sub Close(Optional completely As Boolean = False)
            _doc.Close()
        End Sub

    End Class

End Namespace
