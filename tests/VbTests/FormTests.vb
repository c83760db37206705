Imports System.IO
Imports System.Reflection
Imports PocketSudoku
Imports Xunit

Public Class FormTests

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    Private ReadOnly frm As frmSudoku

    Public Sub New()
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Stats.xml"))
        frm = New frmSudoku()
        frm.Show()
        frm.mnuNew0.PerformClick()
    End Sub

    Private Function Field(ByVal name As String) As Object
        Return GetType(frmSudoku).GetField(name, Flags).GetValue(frm)
    End Function

    Private Sub CallHandler(ByVal name As String, ByVal e As EventArgs)
        GetType(frmSudoku).GetMethod(name, Flags).Invoke(frm, New Object() {frm, e})
    End Sub

    Private Sub Tap(ByVal handler As String, ByVal x As Integer, ByVal y As Integer)
        CallHandler(handler, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ' The right edge of a cell as PaintCell draws it.
    Private Shared Function Edge(ByVal n As Integer) As Integer
        Return (n - 1) * 26 + ((n - 1) \ 3) * 2 + 1 + 24
    End Function

    Private Function FirstOpenCell(ByVal sud As Sudoku, ByVal fromEnd As Boolean) As SudCell
        For i As Integer = 0 To 80
            Dim k As Integer = If(fromEnd, 80 - i, i)
            Dim cell As SudCell = sud(CShort(k \ 9 + 1), CShort(k Mod 9 + 1))
            If Not cell.Fixed And cell.Value = 0 Then Return cell
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub TapSelectsCellDrawnThereAndUndoLeavesGridEditable()
        Dim sud As Sudoku = CType(Field("Sud"), Sudoku)
        Dim cell As SudCell = FirstOpenCell(sud, True)
        Tap("picGrid_MouseUp", Edge(cell.Col), Edge(cell.Row))
        Assert.Same(cell, Field("currCell"))
        Tap("picInput_MouseUp", 4 * 24 + 12, 10)
        Assert.Equal(5S, cell.Value)
        frm.mnuUndo.PerformClick()
        Assert.Equal(0S, cell.Value)
        CallHandler("frmSudoku_KeyUp", New KeyEventArgs(Keys.D7))
        Assert.Equal(7S, cell.Value)
    End Sub

    <Fact>
    Public Sub PencilMarksToggleInPencilMode()
        Dim sud As Sudoku = CType(Field("Sud"), Sudoku)
        Dim cell As SudCell = FirstOpenCell(sud, False)
        Tap("picGrid_MouseUp", Edge(cell.Col), Edge(cell.Row))
        frm.tbPencil.Pushed = True
        Tap("picInput_MouseUp", 12, 10)
        Tap("picInput_MouseUp", 2 * 24 + 12, 10)
        Tap("picInput_MouseUp", 12, 10)
        Assert.Equal("3", cell.Possible)
        Assert.Equal(0S, cell.Value)
    End Sub

    <Fact>
    Public Sub SolvingThePuzzleIsRecordedInStatistics()
        Dim sud As Sudoku = CType(Field("Sud"), Sudoku)
        Dim last As SudCell = FirstOpenCell(sud, False)
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                If Not sud(row, col) Is last Then sud(row, col).Value = sud(row, col).Ans
            Next
        Next
        Tap("picGrid_MouseUp", Edge(last.Col), Edge(last.Row))
        Tap("picInput_MouseUp", (last.Ans - 1) * 24 + 12, 10)
        Dim stats As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Stats.xml"))
        Assert.Contains("level=""Beginner"" besttime=", stats)
        Assert.Contains("played=""1""", stats)
    End Sub

    <Fact>
    Public Sub SolveOneCellAddsPenaltyOnlyWhenItSolvesOne()
        Dim sud As Sudoku = CType(Field("Sud"), Sudoku)
        frm.mnuSolveOne.PerformClick()
        Assert.Equal(300, CInt(Field("penaltyTime")))
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                sud(row, col).Value = sud(row, col).Ans
            Next
        Next
        frm.mnuSolveOne.PerformClick()
        Assert.Equal(300, CInt(Field("penaltyTime")))
    End Sub

End Class
