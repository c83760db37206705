' Holds how grid cells are drawn: colours for the background, entered and fixed numbers, the
' highlight and pencil-mark text, plus the cell size, two fonts and optional image lists for
' numbers. The constructor starts from built-in defaults and overrides each one only when the XML
' element has the matching attribute or child. XML writes the settings back as a Cells element.
' Image lists are picked out of the children by their name attribute.
Option Explicit On 
Imports System.Xml
Imports System.Drawing
Namespace PocketSudoku

Public Class SkinCell
    Private XMLLib As XMLFunctions
    Private pBackColor As Color = Color.Transparent
    Private pInputColor As Color = Color.SteelBlue
    Private pFixedColor As Color = Color.Black
    ''' <summary>
    ''' Nothing here gives Color.Empty, so fixed cells have no separate background colour unless the
    ''' XML sets one.
    ''' </summary>
    Private pFixedBackColor As Color = Nothing
    Private pHiLiteColor As Color = Color.MistyRose
    Private pPossibColor As Color = Color.Gray
    Private pTxtFont As Font
    Private pPossibFont As Font
    ''' <summary>
    ''' Cell size in pixels, 26 unless the size attribute gives another value; it is always written
    ''' back.
    ''' </summary>
    Private pSize As Int16 = 26
    Private pUseImages As Boolean
    Private pUseFixedImages As Boolean
    Private pUseImagesPossib As Boolean
    Private pNumberImages As SkinImageList
    Private pFixedNumberImages As SkinImageList
    ''' <summary>
    ''' Each instance creates its own default fonts, and XML compares the current fonts with these
    ''' objects by reference to decide whether to write a font element.
    ''' </summary>
    Private defaultTxtFont As New Font("Arial", 14, FontStyle.Regular)
    Private defaultPossibFont As New Font("Arial", 7, FontStyle.Regular)
    Private baseSkin As SudokuSkin

    Public Property BackColor() As Color
        Get
            Return pBackColor
        End Get
        Set(ByVal Value As Color)
            pBackColor = Value
        End Set
    End Property

    Public Property InputColor() As Color
        Get
            Return pInputColor
        End Get
        Set(ByVal Value As Color)
            pInputColor = Value
        End Set
    End Property

    Public Property FixedColor() As Color
        Get
            Return pFixedColor
        End Get
        Set(ByVal Value As Color)
            pFixedColor = Value
        End Set
    End Property

    Public Property FixedBackColor() As Color
        Get
            Return pFixedBackColor
        End Get
        Set(ByVal Value As Color)
            pFixedBackColor = Value
        End Set
    End Property

    Public Property HiLiteColor() As Color
        Get
            Return pHiLiteColor
        End Get
        Set(ByVal Value As Color)
            pHiLiteColor = Value
        End Set
    End Property

    Public Property PossibColor() As Color
        Get
            Return pPossibColor
        End Get
        Set(ByVal Value As Color)
            pPossibColor = Value
        End Set
    End Property

    Public Property TxtFont() As Font
        Get
            Return pTxtFont
        End Get
        Set(ByVal Value As Font)
            pTxtFont = Value
        End Set
    End Property

    Public Property PossibFont() As Font
        Get
            Return pPossibFont
        End Get
        Set(ByVal Value As Font)
            pPossibFont = Value
        End Set
    End Property

    Public Property Size() As Int16
        Get
            Return pSize
        End Get
        Set(ByVal Value As Int16)
            pSize = Value
        End Set
    End Property

    Public Property UseImages() As Boolean
        Get
            Return pUseImages
        End Get
        Set(ByVal Value As Boolean)
            pUseImages = Value
        End Set
    End Property

    Public Property UseFixedImages() As Boolean
        Get
            Return pUseFixedImages
        End Get
        Set(ByVal Value As Boolean)
            pUseFixedImages = Value
        End Set
    End Property

    Public Property UseImagesPossib() As Boolean
        Get
            Return pUseImagesPossib
        End Get
        Set(ByVal Value As Boolean)
            pUseImagesPossib = Value
        End Set
    End Property

    Public ReadOnly Property NumberImages() As SkinImageList
        Get
            Return pNumberImages
        End Get
    End Property

    Public ReadOnly Property FixedNumberImages() As SkinImageList
        Get
            Return pFixedNumberImages
        End Get
    End Property

    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        baseSkin = skin
        ' Fonts are set before the null check, so a cell built without XML still has fonts to draw
        ' with.
        pTxtFont = defaultTxtFont
        pPossibFont = defaultPossibFont
        ' A missing Cells element leaves every default in place and both image lists Nothing.
        If node Is Nothing Then Exit Sub
        If node.HasAttribute("backcolor") Then
            pBackColor = XMLFunctions.ConvertToColor(node.GetAttribute("backcolor"))
        End If
        If node.HasAttribute("inputcolor") Then
            pInputColor = XMLFunctions.ConvertToColor(node.GetAttribute("inputcolor"))
        End If
        If node.HasAttribute("fixedcolor") Then
            pFixedColor = XMLFunctions.ConvertToColor(node.GetAttribute("fixedcolor"))
        End If
        If node.HasAttribute("fixedbackcolor") Then
            pFixedBackColor = XMLFunctions.ConvertToColor(node.GetAttribute("fixedbackcolor"))
        End If
        If node.HasAttribute("hilitecolor") Then
            pHiLiteColor = XMLFunctions.ConvertToColor(node.GetAttribute("hilitecolor"))
        End If
        If node.HasAttribute("possibcolor") Then
            pPossibColor = XMLFunctions.ConvertToColor(node.GetAttribute("possibcolor"))
        End If
        If node.HasAttribute("size") Then
            ' CType throws if the number does not fit an Int16, e.g. anything above 32767.
            pSize = CType(XMLFunctions.GetNumAttrib(node, "size"), Int16)
        End If
        ' SetFont is handed the current default font; when the textfont or possibfont child is
        ' absent the default object stays, and XML then leaves that font out.
        XMLFunctions.SetFont(CType(XMLFunctions.SelectSingleNode(node, "textfont"), XmlElement), pTxtFont)
        XMLFunctions.SetFont(CType(XMLFunctions.SelectSingleNode(node, "possibfont"), XmlElement), pPossibFont)
        ' The three image flags are read without a HasAttribute check, so whatever GetBoolAttrib
        ' returns for a missing attribute becomes the value.
        pUseImages = XMLFunctions.GetBoolAttrib(node, "useimages")
        pUseFixedImages = XMLFunctions.GetBoolAttrib(node, "usefixedimages")
        pUseImagesPossib = XMLFunctions.GetBoolAttrib(node, "useimagespossib")
        Dim e As XmlNode
        ' Children that are not elements, such as comments, are passed over. The lists are chosen
        ' by their name attribute, not the element name. If two children share a name, the last
        ' one wins.
        For Each e In node.ChildNodes
            If Not TypeOf e Is XmlElement Then Continue For
            If XMLFunctions.GetAttrib(e, "name") = "Numbers" Then
                pNumberImages = New SkinImageList(skin, e)
            End If
            If XMLFunctions.GetAttrib(e, "name") = "FixedNumbers" Then
                pFixedNumberImages = New SkinImageList(skin, e)
            End If
        Next

    End Sub

    ''' <summary>
    ''' All colours, the size, useimages and usefixedimages are always written. useimagespossib
    ''' appears only when True, and each font only when it is not the default. Each image list
    ''' goes on its own line.
    ''' </summary>
    Public Function XML() As String
        ' Every colour is written through ColorToString, including fixedbackcolor while it is
        ' still Color.Empty.
        Dim s As String = "<Cells backcolor='" & XMLFunctions.ColorToString(pBackColor) & "' inputcolor='" & XMLFunctions.ColorToString(pInputColor) & "'"
        s &= " fixedcolor='" & XMLFunctions.ColorToString(pFixedColor) & "' fixedbackcolor='" & XMLFunctions.ColorToString(pFixedBackColor) & "'"
        s &= " hilitecolor='" & XMLFunctions.ColorToString(pHiLiteColor) & "'"
        s &= " possibcolor='" & XMLFunctions.ColorToString(pPossibColor) & "'"
        s &= " size='" & pSize.ToString & "'"
        If pUseImagesPossib Then s &= " useimagespossib='True'"
        s &= " useimages='" & pUseImages.ToString & "' usefixedimages='" & pUseFixedImages.ToString & "'>"
        ' The test is by reference: any Font object other than this instance's default is written
        ' with name, size and style, e.g. fontname='Arial' fontsize='16' fontstyle='Bold', even if
        ' it matches the default.
        If Not pTxtFont Is defaultTxtFont Then s &= "<textfont fontname='" & pTxtFont.Name & "' fontsize='" & pTxtFont.Size.ToString() & "' fontstyle='" & pTxtFont.Style.ToString() & "'/>"
        If Not pPossibFont Is defaultPossibFont Then s &= "<possibfont fontname='" & pPossibFont.Name & "' fontsize='" & pPossibFont.Size.ToString() & "' fontstyle='" & pPossibFont.Style.ToString() & "'/>"
        ' Lists that were never loaded are left out, so a reload keeps them Nothing as well.
        If Not pNumberImages Is Nothing Then s &= vbCrLf & pNumberImages.XML
        If Not pFixedNumberImages Is Nothing Then s &= vbCrLf & pFixedNumberImages.XML
        Return s & vbCrLf & "</Cells>"
    End Function
End Class
End Namespace
