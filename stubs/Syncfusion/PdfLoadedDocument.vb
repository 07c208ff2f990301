' Stands in for the Syncfusion PDF library for EDKB09, handing the work on to PDFsharp.
' Syncfusion.Pdf.Parsing.PdfLoadedDocument: an existing PDF file opened for page import.

Imports PdfSharp.Pdf.IO

Namespace Syncfusion.Pdf.Parsing

    Public Class PdfLoadedDocument

        Private _doc As PdfSharp.Pdf.PdfDocument
        Private ReadOnly _pages As PdfLoadedPageCollection

        Public Sub New(file As String)
            _doc = PdfReader.Open(file, PdfDocumentOpenMode.Import)
            _pages = New PdfLoadedPageCollection(Me)
        End Sub

        ' Accepted and kept; PDFsharp needs no such switch.
        Public Property EnableMemoryOptimization As Boolean

        Public ReadOnly Property Pages As PdfLoadedPageCollection
            Get
                Return _pages
            End Get
        End Property

        Friend ReadOnly Property Inner As PdfSharp.Pdf.PdfDocument
            Get
                If _doc Is Nothing Then Throw New ObjectDisposedException("PdfLoadedDocument")
                Return _doc
            End Get
        End Property

        ' Pages already imported into a PdfDocument stay there after this.
        Public Sub Close(completely As Boolean)
            If _doc IsNot Nothing Then
                _doc.Close()
                _doc = Nothing
            End If
        End Sub

    End Class

    Public Class PdfLoadedPageCollection

        Private ReadOnly _owner As PdfLoadedDocument

        Friend Sub New(owner As PdfLoadedDocument)
            _owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _owner.Inner.PageCount
            End Get
        End Property

    End Class

End Namespace
