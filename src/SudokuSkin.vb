' Loads a skin XML file, keeps its document, and serves bitmaps cut from the skin's canvas image
' to the skin parts. LoadSkin must run before LoadCanvas, since LoadCanvas needs the root element
' that LoadSkin sets. The canvas parts then call GetBitmap while they are being built. Save folds
' the edited canvas back into the document through UpdateSkinDocFromCanvas before writing. XML
' builds a skin document from the file references and the canvas alone.
Option Strict On
Imports System.Xml
Imports System.Drawing
Imports System.IO
Namespace PocketSudoku

Public Class SudokuSkin
    Public AppPath As String
    Private XMLLib As XMLFunctions
    Private pCanvasFile As String = ""
    Private pCanvasBitmap As Bitmap
    Private pTransFile As String = ""
    Private pTransBitmap As Bitmap
    Private pTransColor As Color
    Private skinFile As String
    Private skinDoc As New XmlDocument
    Private root As XmlElement
    Private pName As String
    Private pCanvas As SkinCanvas
    Private filePath As String
    Private pCanvasName As String = ""

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Public Property Canvas() As SkinCanvas
        Get
            Return pCanvas
        End Get
        Set(ByVal Value As SkinCanvas)
            pCanvas = Value
        End Set
    End Property

    Public Property CanvasFile() As String
        Get
            Return pCanvasFile
        End Get
        Set(ByVal Value As String)
            pCanvasFile = Value
        End Set
    End Property

    Public Property TransFile() As String
        Get
            Return pTransFile
        End Get
        Set(ByVal Value As String)
            pTransFile = Value
        End Set
    End Property

    Public ReadOnly Property CanvasBitmap() As Bitmap
        Get
            Return pCanvasBitmap
        End Get
    End Property

    Public ReadOnly Property TransBitmap() As Bitmap
        Get
            Return pTransBitmap
        End Get
    End Property

    Public ReadOnly Property CanvasName() As String
        Get
            Return pCanvasName
        End Get
    End Property

    Public ReadOnly Property TransColor() As Color
        Get
            Return pTransColor
        End Get
    End Property

    Public ReadOnly Property SkinDocument() As XmlDocument
        Get
            Return skinDoc
        End Get
    End Property

    Friend Function LoadSkin(ByVal name As String) As Boolean
        ' Asking again for the loaded skin returns at once without reading anything. After
        ' LoadSkin("D:\Skins\Blue.skn") pName is "Blue", so a later LoadSkin("Blue") also returns
        ' True without loading.
        If pName = name Then Return True
        ' A name containing a backslash is a full path; a bare name maps into the Skins folder,
        ' e.g. "Blue" becomes AppPath\Skins\Blue.skn.
        If name.IndexOf("\") >= 0 Then
            skinFile = name
            filePath = Path.GetDirectoryName(skinFile)
            pName = Path.GetFileNameWithoutExtension(skinFile)
        Else
            filePath = AppPath & "\Skins"
            skinFile = filePath & "\" & name & ".skn"
            pName = name
        End If
        Try
            skinDoc.Load(skinFile)
            root = skinDoc.DocumentElement
            LoadSourceImages()
            Return True
        Catch ex As Exception
            MsgBox("Unable to load skin - error: " & ex.Message, MsgBoxStyle.Exclamation)
            root = Nothing
            pName = ""
            Return False
        End Try
    End Function

    Friend Sub Save(Optional ByVal name As String = "", Optional ByVal includeImages As Boolean = False)
        ' The document is refreshed first so that changes made to the canvas objects are part of
        ' what gets saved.
        UpdateSkinDocFromCanvas()
        ' An empty name writes over the file the skin was loaded from.
        If name = "" Then name = skinFile
        Try
            skinDoc.Save(name)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Friend Sub UpdateSkinDocFromCanvas()
        Dim path As String = "Canvases"
        Dim newinner As String = ""
        Dim e As XmlElement = CType(XMLFunctions.SelectSingleNode(root, path), XmlElement)
        Try
            ' Only the first child of Canvases is examined, and newinner ends up holding at most
            ' that one element. A first child that is not an element fails the cast, which the
            ' Catch below reports.
            Dim node As XmlElement = CType(e.FirstChild, XmlElement)
            If node.Name = "Canvas" Then
                ' The canvas is matched by the name last passed to LoadCanvas, not by a name held
                ' in the canvas object.
                If node.GetAttribute("name") = pCanvasName Then
                    newinner &= pCanvas.XML()
                Else
                    newinner &= node.OuterXml
                End If
            End If
            e.InnerXml = newinner
            ' Reparsing the whole document turns the new inner XML into real nodes, and root must
            ' be fetched again because LoadXml replaces the document element.
            skinDoc.LoadXml(skinDoc.InnerXml)
            root = skinDoc.DocumentElement
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub LoadSourceImages()
        Dim e As XmlElement = CType(XMLFunctions.SelectSingleNode(root, "CanvasImage"), XmlElement)
        pCanvasFile = XMLFunctions.GetAttrib(e, "src")
        ' Base64 image data inside the element takes priority, and the src file is read only when
        ' the element has no inner text.
        pCanvasBitmap = LoadImageFromNode(e)
        If pCanvasBitmap Is Nothing Then pCanvasBitmap = LoadImageFromFile(pCanvasFile)
        e = CType(XMLFunctions.SelectSingleNode(root, "TransImage"), XmlElement)
        ' TransImage is optional; without it the trans file, bitmap and colour keep whatever
        ' values they already had.
        If e Is Nothing Then Exit Sub
        pTransFile = XMLFunctions.GetAttrib(e, "src")
        pTransBitmap = LoadImageFromNode(e)
        If pTransBitmap Is Nothing Then pTransBitmap = LoadImageFromFile(pTransFile)
        If e.HasAttribute("transcolor") Then
            pTransColor = XMLFunctions.ConvertToColor(e.GetAttribute("transcolor"))
        End If
    End Sub

    Private Function LoadImageFromNode(ByVal imgnode As XmlElement) As Bitmap
        Dim bitstring As String
        If imgnode Is Nothing Then Return Nothing
        If imgnode.InnerText.Length = 0 Then Return Nothing
        bitstring = imgnode.InnerText
        ' Text that is not valid Base64 throws FormatException, which reaches the Try in LoadSkin.
        Dim bitstream As New System.IO.MemoryStream(System.Convert.FromBase64String(bitstring))
        Return New Bitmap(bitstream)
    End Function

    Private Function LoadImageFromFile(ByVal src As String) As Bitmap
        If src.Length = 0 Then Return Nothing
        ' A path without a colon counts as relative to the skin's folder, e.g. "canvas.png"
        ' becomes filePath\canvas.png. A missing file returns Nothing.
        If src.IndexOf(":") < 0 Then src = filePath & "\" & src
        If File.Exists(src) Then Return New Bitmap(src)
    End Function

    Friend Function LoadCanvas(ByVal name As String) As Boolean
        If root Is Nothing Then
            MsgBox("No skin loaded")
            Return False
        End If
        ' The first Canvas under Canvases is loaded whatever name is passed; the name is only
        ' recorded for UpdateSkinDocFromCanvas to match against.
        Dim e As XmlElement = CType(XMLFunctions.SelectSingleNode(root, "Canvases/Canvas"), XmlElement)
        pCanvas = New SkinCanvas(Me, e)
        pCanvasName = name
        Return True
    End Function

    Friend Function GetNode(ByVal path As String) As XmlElement
        If root Is Nothing Then Return Nothing
        Return CType(XMLFunctions.SelectSingleNode(root, path), XmlElement)
    End Function

    ''' <summary>
    ''' Cuts srcRect out of the canvas bitmap, or out of srcBitmap if one is given, and scales it to
    ''' width x height. A zero width or height means use the size of srcRect. A zero result width
    ''' returns Nothing. makeTransparent leaves out the colour of the top-left pixel of srcRect.
    ''' </summary>
    Friend Function GetBitmap(ByVal srcRect As Rectangle, Optional ByVal srcBitmap As Bitmap = Nothing, Optional ByVal width As Int16 = 0, Optional ByVal height As Int16 = 0, Optional ByVal makeTransparent As Boolean = False) As Bitmap
        If srcBitmap Is Nothing Then srcBitmap = pCanvasBitmap
        If srcBitmap Is Nothing Then Return Nothing
        ' With no width or height given, the rectangle is copied at its own size, e.g. 30 x 20;
        ' passing 60 and 40 doubles it.
        If width = 0 Then width = CType(srcRect.Width, Int16)
        If height = 0 Then height = CType(srcRect.Height, Int16)
        If width = 0 Then Return Nothing
        Dim bmdest As New Bitmap(width, height)
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmdest)
        Dim destRect As New Rectangle(0, 0, width, height)
        Dim imgatts As New Drawing.Imaging.ImageAttributes
        If makeTransparent Then
            Dim newcolor As Color = srcBitmap.GetPixel(srcRect.X, srcRect.Y)
            ' A key range of a single colour makes exactly that colour transparent in the copy.
            imgatts.SetColorKey(newcolor, newcolor)
            g.DrawImage(srcBitmap, destRect, srcRect.X, srcRect.Y, srcRect.Width, srcRect.Height, GraphicsUnit.Pixel, imgatts)
        Else
            g.DrawImage(srcBitmap, destRect, srcRect, GraphicsUnit.Pixel)
        End If
        ' The Graphics and the attributes are released here, and the returned bitmap belongs to
        ' the caller.
        g.Dispose()
        imgatts.Dispose()
        Return bmdest
    End Function

    Friend Function XML() As String
        ' Only file references are written, never embedded image data, and TransImage appears only
        ' when a trans file name is set.
        Dim s As String = "<SudokuSkin><CanvasImage src='" & Security.SecurityElement.Escape(pCanvasFile) & "'/>"
        If pTransFile.Length > 0 Then s &= "<TransImage src='" & Security.SecurityElement.Escape(pTransFile) & "' transcolor='" & XMLFunctions.ColorToString(pTransColor) & "'/>"
        s &= "<Canvases>" & pCanvas.XML & "</Canvases>"
        s &= "</SudokuSkin>"
        Return s.Replace("'", """")
    End Function

End Class
End Namespace
