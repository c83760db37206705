' SudCell holds the state of one Sudoku square: Value and Ans as Int16 numbers, a Fixed flag, its
' Col, Row and Block, and a Possible string. SudCellList is a typed list of these cells built on
' CollectionBase.
Namespace PocketSudoku

Public Class SudCell
    Private pValue As Int16
    Private pAns As Int16
    Private pFixed As Boolean = False
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string members can be called on it before
    ''' it is ever set.
    ''' </summary>
    Private pPossible As String = ""
    Private pCol As Int16
    Private pRow As Int16
    Private pBlock As Int16

    Public Property Ans() As Int16
        Get
            Return pAns
        End Get
        Set(ByVal Value As Int16)
            pAns = Value
        End Set
    End Property

    Public Property Value() As Int16
        Get
            Return pValue
        End Get
        Set(ByVal Value As Int16)
            pValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Fixed and the position and Possible properties are Friend, so only this assembly can read or
    ''' set them; Value and Ans are public.
    ''' </summary>
    Friend Property Fixed() As Boolean
        Get
            Return pFixed
        End Get
        Set(ByVal Value As Boolean)
            pFixed = Value
        End Set
    End Property

    Friend Property Col() As Int16
        Get
            Return pCol
        End Get
        Set(ByVal Value As Int16)
            pCol = Value
        End Set
    End Property
    Friend Property Row() As Int16
        Get
            Return pRow
        End Get
        Set(ByVal Value As Int16)
            pRow = Value
        End Set
    End Property
    Friend Property Block() As Int16
        Get
            Return pBlock
        End Get
        Set(ByVal Value As Int16)
            pBlock = Value
        End Set
    End Property
    Friend Property Possible() As String
        Get
            Return pPossible
        End Get
        Set(ByVal Value As String)
            pPossible = Value
        End Set
    End Property

End Class

''' <summary>
''' Add, Remove and Insert are Friend, so code outside the assembly can only read cells by index.
''' </summary>
Public Class SudCellList
    Inherits CollectionBase
    Friend Sub Add(ByVal cell As SudCell)
        Me.List.Add(cell)
    End Sub
    Friend Sub Remove(ByVal cell As SudCell)
        Me.List.Remove(cell)
    End Sub
    Friend Sub Insert(ByVal index As Integer, ByVal cell As SudCell)
        Me.List.Insert(index, cell)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As SudCell
        Get
            ' The list stores Object and the value is converted back to SudCell on return; an
            ' index outside 0 to Count - 1 throws.
            Return Me.List.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Returns the final cell, or Nothing for an empty list, because the function then ends without
    ''' a Return.
    ''' </summary>
    Friend Function Last() As SudCell
        If Me.List.Count > 0 Then
            Return Me.List.Item(Me.List.Count - 1)
        End If
    End Function
End Class
End Namespace
