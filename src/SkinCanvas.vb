' Builds one canvas of a skin from a Canvas XML element and writes it back out as XML. The
' constructor reads the canvas's own attributes and cuts its background from the skin's canvas
' bitmap. It then hands each named child element (Grid, InputPanel, Message, PauseMessage,
' CongratMessage and Timer) to its own skin part. XML walks the same parts in the same order and
' wraps their output in a Canvas element.
Option Explicit On 
Imports System.Xml
Imports System.Drawing
Namespace PocketSudoku

Public Class SkinCanvas
    Private XMLLib As XMLFunctions

    Private pName As String = ""
    Private pBackColor As Color = Color.White
    Private pImage As Bitmap
    Private pSize As Size
    Private pSourceRect As Rectangle
    Private pGrid As SkinGrid
    Private pInputPanel As SkinInputPanel
    Private pMessage As SkinMessage
    Private pPauseMess As SkinMessage
    Private pCongratMess As SkinMessage
    Private pTimer As SkinTimer
    Private baseSkin As SudokuSkin

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return pBackColor
        End Get
        Set(ByVal Value As Color)
            pBackColor = Value
        End Set
    End Property

    Public ReadOnly Property Grid() As SkinGrid
        Get
            Return pGrid
        End Get
    End Property

    Public ReadOnly Property InputPanel() As SkinInputPanel
        Get
            Return pInputPanel
        End Get
    End Property

    Public ReadOnly Property Message() As SkinMessage
        Get
            Return pMessage
        End Get
    End Property

    Public ReadOnly Property PauseMess() As SkinMessage
        Get
            Return pPauseMess
        End Get
    End Property

    Public ReadOnly Property CongratMess() As SkinMessage
        Get
            Return pCongratMess
        End Get
    End Property

    Public ReadOnly Property Timer() As SkinTimer
        Get
            Return pTimer
        End Get
    End Property

    Public Property Image() As Bitmap
        Get
            Return pImage
        End Get
        Set(ByVal Value As Bitmap)
            pImage = Value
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

    ''' <summary>
    ''' With no node the canvas keeps its defaults (white background, empty name) and no parts are
    ''' created, so the read-only part properties then return Nothing.
    ''' </summary>
    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        baseSkin = skin
        If node Is Nothing Then Exit Sub
        pName = XMLFunctions.GetAttrib(node, "name")
        ' The size attribute is read as a point and turned into a Size, e.g. an X of 240 and a Y
        ' of 320 give a 240 x 320 canvas.
        Dim p As Point = XMLFunctions.GetPointAttrib(node, "size")
        pSize = New Size(p.X, p.Y)
        If node.HasAttribute("backcolor") Then
            pBackColor = XMLFunctions.ConvertToColor(node.GetAttribute("backcolor"))
        End If
        ' The sourcerect names the area of the skin's canvas bitmap to use, and the cut is scaled
        ' to the canvas size, so it must come after pSize is set. With an empty rectangle pImage
        ' stays Nothing.
        pSourceRect = XMLFunctions.GetRectAttrib(node, "sourcerect")
        If Not pSourceRect.IsEmpty Then
            pImage = baseSkin.GetBitmap(pSourceRect, , CType(pSize.Width, Int16), CType(pSize.Height, Int16))
        End If
        ' Each part is looked up by element name under this node, and every part gets the same
        ' skin, so all of them cut their images from one bitmap.
        pGrid = New SkinGrid(skin, CType(XMLFunctions.SelectSingleNode(node, "Grid"), XmlElement))
        pInputPanel = New SkinInputPanel(skin, CType(XMLFunctions.SelectSingleNode(node, "InputPanel"), XmlElement))
        pMessage = New SkinMessage(skin, CType(XMLFunctions.SelectSingleNode(node, "Message"), XmlElement))
        pPauseMess = New SkinMessage(skin, CType(XMLFunctions.SelectSingleNode(node, "PauseMessage"), XmlElement))
        pCongratMess = New SkinMessage(skin, CType(XMLFunctions.SelectSingleNode(node, "CongratMessage"), XmlElement))
        pTimer = New SkinTimer(skin, CType(XMLFunctions.SelectSingleNode(node, "Timer"), XmlElement))
    End Sub

    Public Function XML() As String
        ' Escape turns an apostrophe in the name into &apos;, so the quote swap at the end only
        ' changes the attribute delimiters built here.
        Dim s As String = "<Canvas name='" & Security.SecurityElement.Escape(pName) & "' size='" & XMLFunctions.SizeToString(pSize) & "'"
        s &= " backcolor='" & XMLFunctions.ColorToString(pBackColor) & "'"
        If Not pSourceRect.IsEmpty Then
            s &= " sourcerect='" & XMLFunctions.RectToString(pSourceRect) & "'"
        End If
        s &= ">" & pGrid.XML() & pInputPanel.XML & pMessage.XML
        ' SkinMessage output is reused, and each "Message" in it is renamed so the element carries
        ' the name the constructor looks up for this part.
        s &= pPauseMess.XML.Replace("Message", "PauseMessage")
        s &= pCongratMess.XML().Replace("Message", "CongratMessage")
        s &= pTimer.XML & "</Canvas>"
        ' Attributes are built with single quotes and switched to double quotes in one pass at the
        ' end.
        Return s.Replace("'", """")
    End Function

End Class
End Namespace
