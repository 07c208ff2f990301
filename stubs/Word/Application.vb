' Stands in for Word's interop assembly (Microsoft.Office.Interop.Word) for EDKB09; Word itself
' is not rebuilt. Application, its documents, window/pane/view state and the Selection.

Imports System.Collections.Generic

Namespace Microsoft.Office.Interop.Word
    Public Class Application
        Private ReadOnly _openDocuments As New List(Of Document)
        Private _active As Document
        Private ReadOnly _documents As Documents
        Private ReadOnly _selection As Selection
        Private ReadOnly _window As Window

        Public Sub New()
            _documents = New Documents(Me)
            _selection = New Selection(Me)
            _window = New Window(Me)
        End Sub

        Public ReadOnly Property Documents As Documents
            Get
                Return _documents
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return _selection
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return _window
            End Get
        End Property

        ''' <summary>The printer name EDKB09 sets before printing to a file.</summary>
        Public Property ActivePrinter As String = ""

        Public ReadOnly Property ActiveDocument As Document
            Get
                If _active Is Nothing Then Throw New InvalidOperationException("No document is open.")
                Return _active
            End Get
        End Property

        ''' <summary>Closes every open document without saving.</summary>
        Public Sub Quit(Optional SaveChanges As Object = Nothing)
            For Each d In _openDocuments.ToArray()
                d.Close()
            Next
        End Sub

        Friend Sub Opened(doc As Document)
            _openDocuments.Add(doc)
            _active = doc
            _window.View.ResetTo(WdSeekView.wdSeekMainDocument)
            _selection.Reset()
        End Sub

        Friend Sub Closed(doc As Document)
            _openDocuments.Remove(doc)
            If _active Is doc Then
                _active = Nothing
                _selection.Reset()
            End If
        End Sub
    End Class

    ''' <summary>Application as created by EDKB09 (New ApplicationClass()).</summary>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Documents
        Private ReadOnly _app As Application
        Friend Sub New(app As Application)
            _app = app
        End Sub

        ''' <summary>Opens FileName as an RTF file (whatever its extension) and makes it the active document.</summary>
        Public Function Open(FileName As Object) As Document
            Dim doc As New Document(_app, CStr(FileName))
            _app.Opened(doc)
            Return doc
        End Function
    End Class

    Public Class Window
        Private ReadOnly _view As View
        Private ReadOnly _pane As Pane
        Friend Sub New(app As Application)
            _view = New View(app)
            _pane = New Pane(_view, 1)
        End Sub

        Public ReadOnly Property View As View
            Get
                Return _view
            End Get
        End Property

        Public ReadOnly Property ActivePane As Pane
            Get
                Return _pane
            End Get
        End Property

        ''' <summary>Pane 1 is the active pane; pane 2 exists only while the window is split.</summary>
        Public ReadOnly Property Panes(Index As Integer) As Pane
            Get
                If Index = 1 Then Return _pane
                If Index = 2 AndAlso _view.SplitSpecial <> WdSpecialPane.wdPaneNone Then Return New Pane(_view, 2)
                Throw New ArgumentOutOfRangeException(NameOf(Index), "The window has no pane " & Index & ".")
            End Get
        End Property
    End Class

    Public Class Pane
        Private ReadOnly _view As View
        Private ReadOnly _index As Integer
        Friend Sub New(view As View, index As Integer)
            _view = view
            _index = index
        End Sub

        Public ReadOnly Property View As View
            Get
                Return _view
            End Get
        End Property

        ''' <summary>Closing the second pane removes the split.</summary>
        Public Sub Close()
            If _index = 2 Then _view.SplitSpecial = WdSpecialPane.wdPaneNone
        End Sub
    End Class

    ''' <summary>View state shared by the window and its pane.</summary>
    Public Class View
        Private ReadOnly _app As Application
        Private _seek As WdSeekView = WdSeekView.wdSeekMainDocument
        Friend Sub New(app As Application)
            _app = app
        End Sub

        Public Property SplitSpecial As WdSpecialPane = WdSpecialPane.wdPaneNone
        Public Property Type As WdViewType = WdViewType.wdPrintView

        ''' <summary>Header/footer of the selection's current page, or the main document. Header and footer need print view.</summary>
        Public Property SeekView As WdSeekView
            Get
                Return _seek
            End Get
            Set(value As WdSeekView)
                Select Case value
                    Case WdSeekView.wdSeekMainDocument
                    Case WdSeekView.wdSeekCurrentPageHeader, WdSeekView.wdSeekCurrentPageFooter
                        If Type <> WdViewType.wdPrintView Then Throw New InvalidOperationException("Headers and footers can be reached in print view only.")
                        Dim unused = _app.ActiveDocument
                    Case Else
                        Throw New NotSupportedException("SeekView " & CInt(value) & " is not supported.")
                End Select
                ResetTo(value)
            End Set
        End Property

        Friend Sub ResetTo(value As WdSeekView)
            _seek = value
            _app.Selection.Deselect()
        End Sub
    End Class

    ''' <summary>
    ''' The insertion point: a current page, a position in the body text and, after Shape.Select,
    ''' a selected text box. TypeText goes into the selected text box, else into the current
    ''' page's header/footer while that view is active, else into the body at the position.
    ''' </summary>
    Public Class Selection
        Private ReadOnly _app As Application
        Private _page As Integer = 1
        Private _start As Integer
        Private _end As Integer
        Private _shape As Shape

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Friend Sub Reset()
            _page = 1 : _start = 0 : _end = 0 : _shape = Nothing
        End Sub

        Friend Sub Deselect()
            _shape = Nothing
        End Sub

        Friend Sub SelectShape(shp As Shape)
            _shape = shp
        End Sub

        Friend Sub ShapeDeleted(shp As Shape)
            If _shape Is shp Then _shape = Nothing
        End Sub

        Private ReadOnly Property Doc As Document
            Get
                Return _app.ActiveDocument
            End Get
        End Property

        ''' <summary>Moves to the start of page Name (clamped to the document's pages).</summary>
        Public Function [GoTo](Optional What As Object = Nothing, Optional Name As Object = Nothing) As Range
            If What Is Nothing OrElse CInt(What) <> WdGoToItem.wdGoToPage Then Throw New NotSupportedException("Only GoTo wdGoToPage is supported.")
            Dim d = Doc
            _page = Math.Max(1, Math.Min(d.PageCount, CInt(Name)))
            _start = d.PageStart(_page) : _end = _start : _shape = Nothing
            Return New Range(d, _start, _end)
        End Function

        ''' <summary>wdStory: page 1, position 0. wdLine: start of the current line (in a text box: the box stays selected).</summary>
        Public Function HomeKey(Optional Unit As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Dim u = If(Unit Is Nothing, WdUnits.wdLine, CType(CInt(Unit), WdUnits))
            Dim ext = Extend IsNot Nothing AndAlso CInt(Extend) = WdMovementType.wdExtend
            Dim old = _start
            Select Case u
                Case WdUnits.wdStory
                    _shape = Nothing : _page = 1 : _start = 0
                Case WdUnits.wdLine
                    If _shape IsNot Nothing Then Return 0
                    Dim t = Doc.Text
                    While _start > 0 AndAlso Not IsBreak(t(_start - 1))
                        _start -= 1
                    End While
                Case Else
                    Throw New NotSupportedException("HomeKey unit " & CInt(u) & " is not supported.")
            End Select
            If Not ext Then _end = _start
            Return old - _start
        End Function

        Private Shared Function IsBreak(c As Char) As Boolean
            Return c = ChrW(13) OrElse c = ChrW(11) OrElse c = ChrW(12)
        End Function

        Public Sub TypeText(Text As String)
            If _shape IsNot Nothing Then
                _shape.Text &= Text
            ElseIf _app.ActiveWindow.View.SeekView <> WdSeekView.wdSeekMainDocument Then
                HeaderFooter.Text &= Text
            Else
                Doc.Replace(_start, _end, Text)
                _start += Text.Length : _end = _start
            End If
        End Sub

        ''' <summary>Collapses to the start (default, 1) or end (0); inside a text box the box stays selected.</summary>
        Public Sub Collapse(Optional Direction As Object = Nothing)
            If Direction IsNot Nothing AndAlso CInt(Direction) = 0 Then _start = _end Else _end = _start
        End Sub

        ''' <summary>Font of the selected text box's text.</summary>
        Public ReadOnly Property Font As Font
            Get
                Return SelectedShape.Font
            End Get
        End Property

        Public ReadOnly Property ShapeRange As ShapeRange
            Get
                Return New ShapeRange(SelectedShape)
            End Get
        End Property

        ''' <summary>The current page's header or footer, as chosen by ActivePane.View.SeekView.</summary>
        Public ReadOnly Property HeaderFooter As HeaderFooter
            Get
                Select Case _app.ActiveWindow.View.SeekView
                    Case WdSeekView.wdSeekCurrentPageHeader : Return Doc.HeaderFooterOf(_page, True)
                    Case WdSeekView.wdSeekCurrentPageFooter : Return Doc.HeaderFooterOf(_page, False)
                End Select
                Throw New InvalidOperationException("The selection is not in a header or footer.")
            End Get
        End Property

        Private ReadOnly Property SelectedShape As Shape
            Get
                If _shape Is Nothing Then Throw New InvalidOperationException("No text box is selected.")
                Return _shape
            End Get
        End Property
    End Class
End Namespace
