' Holds skin pieces that are built from XML elements and written back to XML text: an image list,
' an input panel, a message area and a timer, plus the shared XMLFunctions helpers they rely on.
' Each constructor reads attributes and child elements through XMLFunctions, which turns strings
' into points, rectangles, colours, booleans and fonts and returns zero-like defaults when parsing
' fails. Each XML method goes the other way, formatting values with the matching ToString helpers
' so the output can be parsed again by the same constructors.
Namespace PocketSudoku
''' <summary>
''' Ordered collection of SkinImage objects that all share one image size, with every bitmap cut
''' from the owning skin's TransBitmap.
''' </summary>
Public Class SkinImageList
Inherits System.Collections.CollectionBase

    Private XMLLib As XMLFunctions
    Private pName As String = ""
    Private pImageSize As Size
    Private baseSkin As SudokuSkin

    Public Sub New(ByVal skin As SudokuSkin, ByVal node As System.Xml.XmlElement)
        Dim img As SkinImage
        Dim subnode As Xml.XmlNode

        baseSkin = skin
        If node.HasAttribute("name") Then pName = node.GetAttribute("name")
        ' A missing or malformed imagesize gives Point(0,0), so every image is requested at size 0
        ' by 0.
        Dim pt As Point = XMLFunctions.GetPointAttrib(node, "imagesize")
        pImageSize = New Size(pt.X, pt.Y)
        Dim sourcerect As Rectangle
        ' Each child element adds one image in document order, so an image's index matches its
        ' position among them.
        For Each subnode In node.ChildNodes
            ' Whitespace, comments and other non-element child nodes are skipped, so they don't
            ' take up an index.
            If Not TypeOf subnode Is Xml.XmlElement Then Continue For
            img = New SkinImage(Me, subnode)
            sourcerect = XMLFunctions.GetRectAttrib(subnode, "sourcerect")
            img.Image = baseSkin.GetBitmap(sourcerect, baseSkin.TransBitmap, CShort(pImageSize.Width), CShort(pImageSize.Height), False)
            List.Add(img)
        Next
    End Sub

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property


    Public Property ImageSize() As Size
        Get
            Return pImageSize
        End Get
        Set(ByVal Value As Size)
            pImageSize = Value
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As SkinImage
        Get
            ' An out-of-range index, negative or too large, gives Nothing instead of raising an
            ' error.
            If index >= 0 And index < Count Then
                Return CType(List(index), SkinImage)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend Sub Add(ByVal img As SkinImage)
        List.Add(img)
    End Sub

    Friend Sub Remove(ByVal img As SkinImage)
        List.Remove(img)
    End Sub

    Friend Sub Insert(ByVal index As Integer, ByVal img As SkinImage)
        List.Insert(index, img)
    End Sub

    ''' <summary>
    ''' Returns -1 when the image is not in the list, as List.IndexOf does.
    ''' </summary>
    Friend ReadOnly Property IndexOf(ByVal img As SkinImage) As Short
        Get
            Return CShort(List.IndexOf(img))
        End Get
    End Property

    Friend Function First() As SkinImage
        If Count > 0 Then
            Return CType(List(0), SkinImage)
        Else
            Return Nothing
        End If
    End Function

    Friend Function Last() As SkinImage
        If Count > 0 Then
            Return CType(List(Count - 1), SkinImage)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' An empty list writes a bare &lt;ImageList/&gt; with no name or imagesize, so reading it back
    ''' gives a blank name and a 0 by 0 image size.
    ''' </summary>
    Friend Function XML() As String
        Dim strXML As String
        If Count = 0 Then
            Return "<ImageList/>"
        Else
            strXML = strXML & "<ImageList name='" & Security.SecurityElement.Escape(pName) & "' imagesize='" & XMLFunctions.SizeToString(pImageSize) & "'>"
            Dim img As SkinImage
            For Each img In List
                strXML += "<image"
                ' Name.Length works as a Boolean here: any non-zero length writes the attribute,
                ' and an empty name leaves it out.
                If img.Name.Length Then strXML += " name='" & Security.SecurityElement.Escape(img.Name) & "'"
                ' A sourcerect attribute is written only when the width is positive, so an empty
                ' rectangle is left out of the output.
                If img.SourceRect.Width > 0 Then strXML += " sourcerect='" & XMLFunctions.RectToString(img.SourceRect) & "'"
                strXML += "/>"
            Next
            Return strXML & vbCrLf & "</ImageList>"
        End If
    End Function

End Class


''' <summary>
''' Input panel skin part: a highlight colour, a font and a flag that picks images over text, each
''' read from its element with a default when absent.
''' </summary>
Public Class SkinInputPanel
Inherits SkinComponent

    Private XMLLib As XMLFunctions
    Private pHiLiteColor As Color = Color.MistyRose
    Private pFont As Font
    Private defaultFont As New System.Drawing.Font("Arial", 10, FontStyle.Regular)

    Public Sub New(ByVal skin As SudokuSkin, ByVal node As System.Xml.XmlElement)
        MyBase.New(skin, node)
        ' The font starts as defaultFont, so XML() can tell by reference whether it was ever
        ' replaced.
        pFont = defaultFont
        ' A Nothing node leaves every default in place: MistyRose highlight, Arial 10 and
        ' UseImages False.
        If node Is Nothing Then Exit Sub
        If node.HasAttribute("hilitecolor") Then pHiLiteColor = XMLFunctions.ConvertToColor(node.GetAttribute("hilitecolor"))
        ' SetFont replaces pFont only when a font child exists; the element's name and size
        ' override those of the current font.
        XMLFunctions.SetFont(XMLFunctions.SelectSingleNode(node, "font"), pFont)
        ' A missing or unparsable useimages attribute gives False.
        pUseImages = XMLFunctions.GetBoolAttrib(node, "useimages")
    End Sub


    Public Property HiLiteColor() As Color
        Get
            Return pHiLiteColor
        End Get
        Set(ByVal Value As Color)
            pHiLiteColor = Value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return pFont
        End Get
        Set(ByVal Value As Font)
            pFont = Value
        End Set
    End Property

    Private pUseImages As Boolean
    Public Property UseImages() As Boolean
        Get
            Return pUseImages
        End Get
        Set(ByVal Value As Boolean)
            pUseImages = Value
        End Set
    End Property


    Public Function XML() As String
        Dim strXML As String
        strXML = "<InputPanel " & XMLAttribs()
        ' When the colour has zero alpha, ColorToString returns an empty string and the attribute
        ' is written with an empty value.
        strXML = strXML & " hilitecolor='" & XMLFunctions.ColorToString(pHiLiteColor) & "'"
        strXML = strXML & " useimages='" & pUseImages.ToString() & "'"
        strXML = strXML & ">"
        ' The font element is written only when pFont is no longer the defaultFont instance, so a
        ' font loaded from XML is written back even if it matches the default values.
        If Not pFont Is defaultFont Then strXML = strXML & "<font fontname='" & pFont.Name & "' fontsize='" & pFont.Size.ToString() & "' fontstyle='" & pFont.Style.ToString() & "'/>"
        Return strXML & vbCrLf & "</InputPanel>"
    End Function

End Class

''' <summary>
''' Message area skin part whose only setting beyond the base component is its font, with MS Sans
''' Serif 14 as the default.
''' </summary>
Public Class SkinMessage
Inherits SkinComponent

    Private XMLLib As XMLFunctions
    Private pFont As Font
    Private defaultFont As New System.Drawing.Font("MS Sans Serif", 14, FontStyle.Regular)

    Public Sub New(ByVal skin As SudokuSkin, ByVal node As System.Xml.XmlElement)
        MyBase.New(skin, node)
        pFont = defaultFont
        If node Is Nothing Then Exit Sub
        XMLFunctions.SetFont(XMLFunctions.SelectSingleNode(node, "font"), pFont)
    End Sub

    Public Property Font() As Font
        Get
            Return pFont
        End Get
        Set(ByVal Value As Font)
            pFont = Value
        End Set
    End Property

    Public Function XML() As String
        Dim strXML As String
        strXML = "<Message " & XMLAttribs()
        ' With a changed font the element gets a font child and a closing tag; otherwise it is
        ' closed on itself.
        If Not pFont Is defaultFont Then
            strXML = strXML & "><font fontname='" & pFont.Name & "' fontsize='" & pFont.Size.ToString() & "' fontstyle='" & pFont.Style.ToString() & "'/>"
            strXML = strXML + "</Message>"
        Else
            strXML = strXML & "/>"
        End If
        Return strXML
    End Function
End Class

''' <summary>
''' Timer skin part that works like SkinMessage but has Arial 14 Bold as its default font.
''' </summary>
Public Class SkinTimer
Inherits SkinComponent

    Private XMLLib As XMLFunctions
    Private pFont As Font
    Private defaultFont As New System.Drawing.Font("Arial", 14, FontStyle.Bold)

    Public Sub New(ByVal skin As SudokuSkin, ByVal node As System.Xml.XmlElement)
        MyBase.New(skin, node)
        pFont = defaultFont
        If node Is Nothing Then Exit Sub
        XMLFunctions.SetFont(XMLFunctions.SelectSingleNode(node, "font"), pFont)
    End Sub

    Public Property Font() As Font
        Get
            Return pFont
        End Get
        Set(ByVal Value As Font)
            pFont = Value
        End Set
    End Property

    Public Function XML() As String
        Dim strXML As String
        strXML = "<Timer " & XMLAttribs()
        ' Same reference test as SkinMessage: a font child is written only when pFont is not the
        ' defaultFont instance.
        If Not pFont Is defaultFont Then
            strXML = strXML & "><font fontname='" & pFont.Name & "' fontsize='" & pFont.Size.ToString() & "' fontstyle='" & pFont.Style.ToString() & "'/>"
            strXML = strXML + "</Timer>"
        Else
            strXML = strXML & "/>"
        End If
        Return strXML
    End Function
End Class

Public Class XMLFunctions
    Const SLASH As Char = "/"c
    Const COMMA As Char = ","c

    ''' <summary>
    ''' Returns an empty string when the base node is Nothing, the path matches nothing, or the
    ''' element has no text.
    ''' </summary>
    Public Shared Function GetNodeText(ByVal BaseNode As Xml.XmlElement, ByVal path As String) As String
        If BaseNode Is Nothing Then Return ""
        Dim Node As Xml.XmlElement = CType(XMLFunctions.SelectSingleNode(BaseNode, path), Xml.XmlElement)
        If Not Node Is Nothing Then
            Return Node.InnerText
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Quietly does nothing when the base node or the target element is missing; elements are never
    ''' created.
    ''' </summary>
    Public Shared Sub SetNodeText(ByVal BaseNode As Xml.XmlElement, ByVal path As String, ByVal newval As String)
        If BaseNode Is Nothing Then Exit Sub
        Dim node As Xml.XmlElement = CType(XMLFunctions.SelectSingleNode(BaseNode, path), Xml.XmlElement)
        If node Is Nothing Then Exit Sub
        node.InnerText = newval
    End Sub

    Public Shared Function GetAttrib(ByVal Node As Xml.XmlElement, ByVal attr As String) As String
        If Node Is Nothing Then Return ""
        If IsDBNull(Node.GetAttribute(attr)) Then
            Return ""
        Else
            Return Node.GetAttribute(attr)
        End If
    End Function

    ''' <summary>
    ''' An empty value removes the attribute instead of setting it to an empty string.
    ''' </summary>
    Public Shared Sub SetAttrib(ByVal Node As Xml.XmlElement, ByVal attr As String, ByVal Value As String)
        If Node Is Nothing Then
            Exit Sub
        Else
            If Value.Length Then
                Node.SetAttribute(attr, Value)
            Else
                Node.RemoveAttribute(attr)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses through CShort, so text outside -32768..32767 or text that isn't numeric gives 0, the
    ''' same as a missing attribute.
    ''' </summary>
    Public Shared Function GetNumAttrib(ByVal Node As System.Xml.XmlElement, ByVal attr As String) As Integer
        Dim strVal As String = GetAttrib(Node, attr)
        If strVal.Length = 0 Then
            Return 0
        Else
            Try
                Return CShort(strVal)
            Catch e As Exception
                Return 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Walks a slash-separated path one level at a time, taking the first child whose Name matches
    ''' each part, and gives Nothing as soon as a level has no match.
    ''' </summary>
    Public Shared Function SelectSingleNode(ByVal BaseNode As System.Xml.XmlNode, ByVal path As String) As System.Xml.XmlNode
        Dim i As Short
        Dim newbase As System.Xml.XmlNode = BaseNode
        Dim found As Boolean
        Dim subnode As System.Xml.XmlNode
        Dim depth As Short
        Dim parts() As String = path.Split(SLASH)
        depth = parts.GetUpperBound(0)
        ' A trailing slash adds an empty last part; lowering depth skips it, so "font/" and "font"
        ' select the same node.
        If path.EndsWith("/") Then depth -= 1
        ' With "a/b", parts are "a" and "b" and depth is 1, so the loop first finds child "a" and
        ' then looks for "b" under it.
        For i = 0 To depth
            found = False
            For Each subnode In newbase.ChildNodes
                If subnode.Name = parts(i) Then
                    newbase = subnode
                    found = True
                    Exit For
                End If
            Next
            If Not found Then Exit For
        Next
        If found Then
            Return newbase
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses CBool, so "True", "False" and numeric strings such as "1" or "0" parse; anything else,
    ''' or no attribute, gives False.
    ''' </summary>
    Public Shared Function GetBoolAttrib(ByVal Node As System.Xml.XmlElement, ByVal attr As String) As Boolean
        Dim strVal As String = GetAttrib(Node, attr)
        If strVal.Length = 0 Then
            Return False
        Else
            Try
                Return CBool(strVal)
            Catch e As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Splits at the first comma: "10,20" gives Point(10,20); text with no comma or with bad
    ''' numbers gives Point(0,0).
    ''' </summary>
    Public Shared Function GetPointAttrib(ByVal Node As System.Xml.XmlElement, ByVal attr As String) As Point
        Dim strVal As String = GetAttrib(Node, attr)
        Dim pos As Short = strVal.IndexOf(",")
        If pos < 0 Then
            Return New Point()
        Else
            Try
                Return New Point(CShort(strVal.Substring(0, pos)), CShort(strVal.Substring(pos + 1)))
            Catch e As Exception
                Return New Point()
            End Try
        End If
    End Function

    Public Shared Function GetRectAttrib(ByVal Node As System.Xml.XmlElement, ByVal attr As String) As Rectangle
        Dim strVal As String = GetAttrib(Node, attr)
        Dim points() As String = strVal.Split(COMMA)
        ' Exactly four comma-separated fields are needed; for example "0, 0, 16, 16" gives
        ' Rectangle(0,0,16,16) once each field is trimmed.
        If points.GetUpperBound(0) <> 3 Then Return New Rectangle()
        Try
            Return New Rectangle(CShort(points(0).Trim()), CShort(points(1).Trim()), CShort(points(2).Trim()), CShort(points(3).Trim()))
        Catch e As Exception
            Return New Rectangle()
        End Try
    End Function

    ''' <summary>
    ''' Commas become spaces before splitting on spaces, so "12,34,56" and "12 34 56" both give RGB
    ''' 12, 34, 56; any other field count gives Color.Empty.
    ''' </summary>
    Public Shared Function ConvertToColor(ByVal colorstr As String) As Color
        If colorstr.Length = 0 Then Return Color.Empty
        Dim vals() As String = Split(colorstr.Replace(COMMA, " "))
        If UBound(vals) = 2 Then
            Return Color.FromArgb(CInt(vals(0)), CInt(vals(1)), CInt(vals(2)))
        Else
            Return Color.Empty
        End If
    End Function

    Public Shared Function ColorToString(ByVal col As Color) As String
        ' Colours with zero alpha, Color.Empty among them, become an empty string, which
        ' ConvertToColor turns back into Color.Empty.
        If col.A > 0 Then
            Return CStr(col.R) & " " & CStr(col.G) & " " & CStr(col.B)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Writes "width,height", the form GetPointAttrib reads back.
    ''' </summary>
    Public Shared Function SizeToString(ByVal siz As Size) As String
        Return CStr(siz.Width) & COMMA & siz.Height
    End Function

    Public Shared Function PointToString(ByVal pt As Point) As String
        Return CStr(pt.X) & COMMA & pt.Y
    End Function

    ''' <summary>
    ''' Writes "x,y,width,height", the four-field form GetRectAttrib reads back.
    ''' </summary>
    Public Shared Function RectToString(ByVal rect As Rectangle) As String
        Return CStr(rect.X) & COMMA & rect.Y & COMMA & rect.Width & COMMA & rect.Height
    End Function

    ''' <summary>
    ''' Replaces the caller's font through ByRef, building a new Font from the node's fontname and
    ''' fontsize and keeping the current font's name or size for any attribute that is absent.
    ''' </summary>
    Public Shared Sub SetFont(ByVal node As Xml.XmlElement, ByRef font As Font)
        If node Is Nothing Then Exit Sub
        Dim fontname As String
        If node.HasAttribute("fontname") Then
            fontname = node.GetAttribute("fontname")
        Else
            fontname = font.Name
        End If
        Dim fontsize As Single
        If node.HasAttribute("fontsize") Then
            fontsize = Convert.ToSingle(node.GetAttribute("fontsize"))
        Else
            fontsize = font.Size
        End If
        ' The style always comes from the current font; no fontstyle attribute is read here.
        Dim style As FontStyle = font.Style
        font = New Font(fontname, fontsize, style)
    End Sub

End Class
End Namespace
