' Base for skin parts placed on the canvas. It reads the shared attributes (size, location,
' colours, border flag and source rectangle) and cuts the part's image from the skin's canvas
' bitmap. Derived parts call this constructor first and then read their own attributes. XMLAttribs
' gives them the shared attribute text to put inside their own element.
Option Explicit On 
Imports System.Xml
Imports System.Drawing

Namespace PocketSudoku
Public Class SkinComponent

    Private XMLLib As XMLFunctions
    Private pBackColor As Color
    Private pForeColor As Color
    Private pSize As Size
    Private pLocation As Point
    Private pSourceRect As Rectangle
    Private pDrawBorder As Boolean
    Private pImage As Bitmap
    Private baseskin As SudokuSkin

    Public Property BackColor() As Color
        Get
            Return pBackColor
        End Get
        Set(ByVal Value As Color)
            pBackColor = Value
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return pForeColor
        End Get
        Set(ByVal Value As Color)
            pForeColor = Value
        End Set
    End Property

    Public Property Size() As Size
        Get
            Return pSize
        End Get
        Set(ByVal Value As Size)
            pSize = Value
        End Set
    End Property

    Public Property Location() As Point
        Get
            Return pLocation
        End Get
        Set(ByVal Value As Point)
            pLocation = Value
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

    Public Property DrawBorder() As Boolean
        Get
            Return pDrawBorder
        End Get
        Set(ByVal Value As Boolean)
            pDrawBorder = Value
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

    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        baseskin = skin
        ' Defaults are set before the null check, so a part with no XML element still has a
        ' control-coloured background and black text.
        pBackColor = SystemColors.Control
        pForeColor = Color.Black
        If node Is Nothing Then Exit Sub
        Dim p As Point = XMLFunctions.GetPointAttrib(node, "size")
        pSize = New Size(p.X, p.Y)
        pLocation = XMLFunctions.GetPointAttrib(node, "location")
        If node.HasAttribute("backcolor") Then
            pBackColor = XMLFunctions.ConvertToColor(node.GetAttribute("backcolor"))
        End If
        If node.HasAttribute("forecolor") Then
            pForeColor = XMLFunctions.ConvertToColor(node.GetAttribute("forecolor"))
        End If
        pDrawBorder = XMLFunctions.GetBoolAttrib(node, "drawborder")
        pSourceRect = XMLFunctions.GetRectAttrib(node, "sourcerect")
        If Not pSourceRect.IsEmpty Then
            ' The cut is scaled to the part's size, e.g. sourcerect 0,0,40,20 with size 80,40
            ' gives an 80 x 40 image. A zero width or height falls back to the rectangle's own.
            pImage = baseskin.GetBitmap(pSourceRect, , CType(pSize.Width, Int16), CType(pSize.Height, Int16))
        End If

    End Sub

    ''' <summary>
    ''' Returns attributes only, without the element name or closing bracket, which the caller adds.
    ''' The image is not written; it is cut again from sourcerect on load.
    ''' </summary>
    Protected Function XMLAttribs() As String
        Dim s As String = "size='" & XMLFunctions.SizeToString(pSize) & "' location='" & XMLFunctions.PointToString(pLocation) & "'"
        ' A colour with alpha 0, such as Color.Transparent or Color.Empty, is left out, and a
        ' reload then falls back to SystemColors.Control.
        If pBackColor.A > 0 Then s &= " backcolor='" & XMLFunctions.ColorToString(pBackColor) & "'"
        ' Black (0,0,0) is left out because the constructor already defaults to it; any colour
        ' with a non-zero channel is written.
        If pForeColor.R > 0 Or pForeColor.G > 0 Or pForeColor.B > 0 Then s &= " forecolor='" & XMLFunctions.ColorToString(pForeColor) & "'"
        If pDrawBorder Then s &= " drawborder='True'"
        If Not pSourceRect.IsEmpty Then s &= " sourcerect='" & XMLFunctions.RectToString(pSourceRect) & "'"
        Return s
    End Function

End Class
End Namespace
