' Stands in for Word's interop assembly (Microsoft.Office.Interop.Word) for EDKB09; Word itself
' is not rebuilt. Enumerations with the values Word uses, limited to those EDKB09 needs.

Namespace Microsoft.Office.Interop.Word
    Public Enum WdSaveFormat
        wdFormatPDF = 17
    End Enum

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
    End Enum

    Public Enum WdGoToItem
        wdGoToPage = 1
    End Enum

    Public Enum WdUnits
        wdLine = 5
        wdStory = 6
    End Enum

    Public Enum WdMovementType
        wdExtend = 1
    End Enum

    Public Enum WdSpecialPane
        wdPaneNone = 0
    End Enum

    Public Enum WdViewType
        wdNormalView = 1
        wdOutlineView = 2
        wdPrintView = 3
    End Enum

    Public Enum WdSeekView
        wdSeekMainDocument = 0
        wdSeekCurrentPageHeader = 9
        wdSeekCurrentPageFooter = 10
    End Enum
End Namespace

Namespace Microsoft.Office.Core
    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum

    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    ''' <summary>One entry of Document.BuiltInDocumentProperties; Value is computed when asked.</summary>
    Public Class DocumentProperty
        Private ReadOnly _getValue As Func(Of Object)
        Friend Sub New(getValue As Func(Of Object))
            _getValue = getValue
        End Sub
        Public ReadOnly Property Value As Object
            Get
                Return _getValue()
            End Get
        End Property
    End Class
End Namespace
