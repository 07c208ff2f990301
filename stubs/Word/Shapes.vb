' Stands in for Word's interop assembly (Microsoft.Office.Interop.Word) for EDKB09; Word itself
' is not rebuilt. Per-page headers/footers and their text boxes (position in points from the
' page's top-left corner, text, font, margins, border line).

Imports System.Collections
Imports System.Collections.Generic
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word
    ''' <summary>The header or footer of one page: its text (from the template, plus typed text) and text boxes.</summary>
    Public Class HeaderFooter
        Private ReadOnly _isHeader As Boolean
        Private ReadOnly _shapes As Shapes
        Friend Text As String

        Friend Sub New(doc As Document, isHeader As Boolean, text As String)
            _isHeader = isHeader
            Me.Text = text
            _shapes = New Shapes(doc)
        End Sub

        Public ReadOnly Property IsHeader As Boolean
            Get
                Return _isHeader
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return _shapes
            End Get
        End Property
    End Class

    ''' <summary>Text boxes of a header/footer; For Each walks a copy, so shapes may be deleted in the loop.</summary>
    Public Class Shapes
        Implements IEnumerable

        Private ReadOnly _doc As Document
        Friend ReadOnly Items As New List(Of Shape)

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Public Function AddTextbox(Orientation As MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            If Orientation <> MsoTextOrientation.msoTextOrientationHorizontal Then Throw New NotSupportedException("Only horizontal text boxes are supported.")
            Dim shp As New Shape(_doc, Me, _doc.NextShapeName()) With {.Left = Left, .Top = Top, .Width = Width, .Height = Height}
            Items.Add(shp)
            Return shp
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Shape
        Private ReadOnly _doc As Document
        Private ReadOnly _owner As Shapes
        Private ReadOnly _frame As TextFrame
        Friend Text As String = ""
        Friend ReadOnly Font As New Font()
        Friend LineVisible As Boolean = True

        Friend Sub New(doc As Document, owner As Shapes, name As String)
            _doc = doc : _owner = owner : Me.Name = name
            _frame = New TextFrame(Me)
        End Sub

        Public Property Name As String
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single

        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return _frame
            End Get
        End Property

        Public Sub Delete()
            _owner.Items.Remove(Me)
            _doc.App.Selection.ShapeDeleted(Me)
        End Sub

        ''' <summary>Makes this text box the Selection's target (TypeText, Font, ShapeRange).</summary>
        Public Sub [Select]()
            _doc.App.Selection.SelectShape(Me)
        End Sub
    End Class

    ''' <summary>Inner margins (Word's defaults: 7.2 pt left/right, 3.6 pt top/bottom) and the text of a text box.</summary>
    Public Class TextFrame
        Private ReadOnly _shape As Shape
        Friend Sub New(shape As Shape)
            _shape = shape
        End Sub

        Public Property MarginLeft As Single = 7.2F
        Public Property MarginRight As Single = 7.2F
        Public Property MarginTop As Single = 3.6F
        Public Property MarginBottom As Single = 3.6F

        Public ReadOnly Property TextRange As Range
            Get
                Return New Range(_shape)
            End Get
        End Property
    End Class

    ''' <summary>The selected text box, as Selection.ShapeRange.</summary>
    Public Class ShapeRange
        Private ReadOnly _shape As Shape
        Friend Sub New(shape As Shape)
            _shape = shape
        End Sub

        Public ReadOnly Property Line As LineFormat
            Get
                Return New LineFormat(_shape)
            End Get
        End Property

        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return _shape.TextFrame
            End Get
        End Property
    End Class

    ''' <summary>Border of a text box; drawn when Visible is msoTrue (the default).</summary>
    Public Class LineFormat
        Private ReadOnly _shape As Shape
        Friend Sub New(shape As Shape)
            _shape = shape
        End Sub

        Public Property Visible As MsoTriState
            Get
                Return If(_shape.LineVisible, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
            Set(value As MsoTriState)
                _shape.LineVisible = value <> MsoTriState.msoFalse
            End Set
        End Property
    End Class
End Namespace
