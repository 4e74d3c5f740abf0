' Stand-in for the CAD program's API (namespace Inventor), with no geometry. A document is a JSON file that
' Documents.Open reads; the file names in it are relative to its folder. Collections count from 1.
Imports System.IO
Imports Newtonsoft.Json

Namespace Inventor

    ''' <summary>
    ''' Numbered from zero here rather than with Inventor's own values, and with only these four of
    ''' its members.
    ''' </summary>
    Public Enum DocumentTypeEnum
        kUnknownDocumentObject
        kPartDocumentObject
        kAssemblyDocumentObject
        kDrawingDocumentObject
    End Enum

    Public Enum MassPropertiesAccuracyEnum
        kMediumAccuracy
    End Enum

    Public Class Items(Of T)
        Inherits List(Of T)

        Default Public Shadows ReadOnly Property Item(index As Integer) As T
            Get
                Return MyBase.Item(index - 1)
            End Get
        End Property
    End Class

    Public Class InventorServer
        Public ReadOnly Property Documents As New Documents
    End Class

    Public Class Documents

        Private Shared ReadOnly DocumentClasses As New Dictionary(Of DocumentTypeEnum, Type) From {
            {DocumentTypeEnum.kPartDocumentObject, GetType(PartDocument)},
            {DocumentTypeEnum.kAssemblyDocumentObject, GetType(AssemblyDocument)},
            {DocumentTypeEnum.kDrawingDocumentObject, GetType(DrawingDocument)}}

        Public Shared Function DocumentTypeOf(fullDocumentName As String) As DocumentTypeEnum
            Select Case Path.GetExtension(fullDocumentName).ToLowerInvariant()
                Case ".idw", ".dwg"
                    Return DocumentTypeEnum.kDrawingDocumentObject
                Case ".iam"
                    Return DocumentTypeEnum.kAssemblyDocumentObject
                ' Every other extension, .ipn included, counts as a part here, whereas Inventor
                ' opens an .ipn file as a presentation document.
                Case Else
                    Return DocumentTypeEnum.kPartDocumentObject
            End Select
        End Function

        Public Function Open(fullDocumentName As String, Optional openVisible As Boolean = True) As Document
            Dim doc As Document = JsonConvert.DeserializeObject(File.ReadAllText(fullDocumentName), DocumentClasses(DocumentTypeOf(fullDocumentName)))
            doc.FullDocumentName = Path.GetFullPath(fullDocumentName)
            Dim folder = Path.GetDirectoryName(doc.FullDocumentName)
            For Each sheet In If(TryCast(doc, DrawingDocument)?.Sheets, New Items(Of Sheet))
                For Each view In sheet.DrawingViews
                    view.ReferencedDocumentDescriptor.FullDocumentName = Path.GetFullPath(view.ReferencedDocumentDescriptor.FullDocumentName, folder)
                Next
                For Each referencedFile In sheet.PartsLists.SelectMany(Function(list) list.PartsListRows).SelectMany(Function(row) row.ReferencedFiles)
                    If Not String.IsNullOrWhiteSpace(referencedFile.FullFileName) Then
                        referencedFile.FullFileName = Path.GetFullPath(referencedFile.FullFileName, folder)
                    End If
                Next
            Next
            Return doc
        End Function
    End Class

    Public Class Document
        Public Property FullDocumentName As String
        Public Property PropertySets As New PropertySets
        Public Property ComponentDefinition As ComponentDefinition
    End Class

    Public Class PartDocument
        Inherits Document
    End Class

    Public Class AssemblyDocument
        Inherits Document
    End Class

    Public Class DrawingDocument
        Inherits Document
        Public Property Sheets As New Items(Of Sheet)
    End Class

    Public Class PropertySets
        Inherits Items(Of PropertySet)
    End Class

    Public Class PropertySet
        Inherits Items(Of [Property])
    End Class

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class ComponentDefinition
        Public Property MassProperties As New MassProperties
    End Class

    Public Class MassProperties
        Public Property Accuracy As MassPropertiesAccuracyEnum
        ''' <summary>
        ''' Taken as stored in the document's JSON, whereas Inventor computes the mass from the
        ''' geometry; Accuracy has no effect on it.
        ''' </summary>
        Public Property Mass As Double
    End Class

    Public Class Sheet
        Public Property DrawingViews As New Items(Of DrawingView)
        Public Property PartsLists As New Items(Of PartsList)
    End Class

    Public Class DrawingView
        Public Property ReferencedDocumentDescriptor As New DocumentDescriptor
    End Class

    Public Class DocumentDescriptor
        Public Property FullDocumentName As String
    End Class

    Public Class PartsList
        Public Property PartsListColumns As New Items(Of PartsListColumn)
        Public Property PartsListRows As New Items(Of PartsListRow)
    End Class

    Public Class PartsListColumn
        Public Property Title As String
    End Class

    Public Class PartsListRow
        Public Property Values As New List(Of String)
        Public Property ReferencedFiles As New Items(Of FileDescriptor)

        Default Public ReadOnly Property Item(index As Integer) As PartsListCell
            Get
                Return New PartsListCell With {.Value = Values(index - 1)}
            End Get
        End Property
    End Class

    Public Class PartsListCell
        Public Property Value As String
    End Class

    Public Class FileDescriptor
        Public Property FullFileName As String
    End Class

End Namespace
