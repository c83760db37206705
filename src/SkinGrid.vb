' Describes the puzzle grid as a placed skin part. The base class reads its position and image.
' This class adds the thin and thick line colours and a SkinCell settings object from the nested
' Cells element. XML writes all of it as a Grid element that contains the Cells element.
Option Explicit On 
Imports System.Xml
Imports System.Drawing
Namespace PocketSudoku

Public Class SkinGrid
    Inherits SkinComponent
    Private XMLLib As XMLFunctions
    Private pThinLineColor As Color = Color.LightSteelBlue
    Private pThickLineColor As Color = Color.SteelBlue
    Private pCells As SkinCell

    Public Property ThinLineColor() As Color
        Get
            Return pThinLineColor
        End Get
        Set(ByVal Value As Color)
            pThinLineColor = Value
        End Set
    End Property
    Public Property ThickLineColor() As Color
        Get
            Return pThickLineColor
        End Get
        Set(ByVal Value As Color)
            pThickLineColor = Value
        End Set
    End Property
    Public ReadOnly Property Cells() As SkinCell
        Get
            Return pCells
        End Get
    End Property

    Public Sub New(ByVal skin As SudokuSkin, ByVal node As XmlElement)
        ' Base attributes are read first; with no node both levels keep their defaults and pCells
        ' stays Nothing.
        MyBase.New(skin, node)
        If node Is Nothing Then Exit Sub
        If node.HasAttribute("thincolor") Then
            pThinLineColor = XMLFunctions.ConvertToColor(node.GetAttribute("thincolor"))
        End If
        If node.HasAttribute("thickcolor") Then
            pThickLineColor = XMLFunctions.ConvertToColor(node.GetAttribute("thickcolor"))
        End If
        ' The node variable is reused for the Cells child; if the lookup yields Nothing, SkinCell
        ' keeps its own defaults.
        node = CType(XMLFunctions.SelectSingleNode(node, "Cells"), XmlElement)
        pCells = New SkinCell(skin, node)

    End Sub

    Public Function XML() As String
        Dim s As String = "<Grid " & XMLAttribs()
        ' Both line colours are always written, even while they still hold the defaults.
        s &= " thincolor='" & XMLFunctions.ColorToString(pThinLineColor) & "' thickcolor='" & XMLFunctions.ColorToString(pThickLineColor) & "'>"
        s &= pCells.XML() & "</Grid>"
        Return s
    End Function
End Class
End Namespace
