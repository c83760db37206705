' Holds one named rectangle of a skin image together with the list that owns it. The constructor
' reads name and sourcerect from an element, and the bitmap is supplied later through Image.
Imports System.Xml
Imports System.Drawing
Namespace PocketSudoku


Public Class SkinImage
    Private XMLLib As XMLFunctions

    Private pName As String = ""
    Private pSourceRect As Rectangle
    Private pImage As Bitmap
    ''' <summary>
    ''' Set once by the constructor and exposed read-only, so an image cannot be moved to another
    ''' list from outside.
    ''' </summary>
    Private pParent As SkinImageList

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Public Property Image() As Bitmap
        Get
            Return pImage
        End Get
        Set(ByVal Value As Bitmap)
            pImage = Value
        End Set
    End Property

    Public Property SourceRect() As Rectangle
        Get
            Return pSourceRect
        End Get
        Set(ByVal Value As Rectangle)
            pSourceRect = Value
        End Set
    End Property

    Public ReadOnly Property Parent() As SkinImageList
        Get
            Return pParent
        End Get
    End Property

    ''' <summary>
    ''' Only the name and rectangle are read here; Image stays Nothing until something assigns it.
    ''' </summary>
    Public Sub New(ByVal parent As SkinImageList, ByVal node As XmlElement)
        pParent = parent
        pName = XMLFunctions.GetAttrib(node, "name")
        pSourceRect = XMLFunctions.GetRectAttrib(node, "sourcerect")
        If pSourceRect.IsEmpty Then pSourceRect = New Rectangle(0, 0, 0, 0)
    End Sub

End Class
End Namespace
