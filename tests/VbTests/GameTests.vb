Imports System.Reflection
Imports PocketSudoku
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Exercises the Sudoku model directly, without the form.
''' </summary>
Public Class SudokuTests

    ''' <summary>
    ''' The 81 answer digits in row order; FormTests also uses this to compare solutions.
    ''' </summary>
    Friend Shared Function Answers(ByVal sud As Sudoku) As String
        Dim s As String = ""
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                s &= sud(row, col).Ans.ToString()
            Next
        Next
        Return s
    End Function

    <Fact>
    Public Sub NewPuzzleHasValidAnswerAndMatchingGivens()
        Dim sud As New Sudoku
        Assert.True(sud.GenerateNew(0, 1230))
        ' The number of givens must lie between 17 and 40.
        Assert.InRange(sud.NumberFixed(), 17, 40)
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                ' Givens must show their answer, and a grid filled with every Ans must pass
                ' CheckSolution.
                If sud(row, col).Fixed Then Assert.Equal(sud(row, col).Ans, sud(row, col).Value)
                sud(row, col).Value = sud(row, col).Ans
            Next
        Next
        Assert.True(sud.CheckSolution())
    End Sub

    <Fact>
    Public Sub AdvancedPuzzleKeepsNoGivenPairThatDeductionCanDoWithout()
        ' Every pair of givens in rows 1 to 4 has been tried for removal, so taking one away now
        ' leaves a grid that deduction alone cannot fill.
        For seed As Long = 1 To 10
            Dim sud As New Sudoku
            Assert.True(sud.GenerateNew(0, seed * 10 + 2))
            For row As Short = 1 To 4
                For col As Short = 1 To 9
                    If sud(row, col).Fixed Then
                        ' The partner is the point-symmetric cell; rows 1 to 4 map to rows 6 to 9,
                        ' so a cell is never paired with itself.
                        Dim cell As SudCell = sud(row, col), partner As SudCell = sud(CShort(10 - row), CShort(10 - col))
                        cell.Fixed = False
                        partner.Fixed = False
                        sud.ClearDerivedCells()
                        Assert.False(sud.SolveKnown(), "seed " & seed & " row " & row & " col " & col)
                        cell.Fixed = True
                        partner.Fixed = True
                        ' Values go back with the Fixed flags, so the next pair is tried against
                        ' the full set of givens.
                        cell.Value = cell.Ans
                        partner.Value = partner.Ans
                    End If
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub SamePuzzleNumberGivesSameGrid()
        Dim first As New Sudoku, second As New Sudoku
        first.GenerateNew(0, 4441)
        ' With the same number 4441, the first argument changes neither the answers nor, for 2,
        ' the Intermediate level checked below.
        second.GenerateNew(2, 4441)
        Assert.Equal(Answers(first), Answers(second))
        Assert.Equal(Sudoku.level.Intermediate, second.Difficulty)
    End Sub

    <Fact>
    Public Sub LevelOfPuzzleNumberSurvivesSaveAndLoad()
        Dim sud As New Sudoku
        sud.GenerateNew(0, 12345)
        Assert.Equal(Sudoku.level.Advanced, sud.Difficulty)
        ' Elapsed time and pencil marks are set so the XML round trip is shown to carry them.
        sud.ElapsedSeconds = 77
        sud(1, 1).Possible = "12"
        Dim loaded As New Sudoku
        loaded.Load(sud.XML())
        Assert.Equal(Sudoku.level.Advanced, loaded.Difficulty)
        Assert.Equal(77L, loaded.ElapsedSeconds)
        Assert.Equal(Answers(sud), Answers(loaded))
        Assert.Equal("12", loaded(1, 1).Possible)
    End Sub

    <Fact>
    Public Sub LastColumnStartsSomeRows()
        ' Digit 1 is placed first, on an empty grid, so row 1 holds it at the drawn start column.
        Dim found As Boolean
        For seed As Long = 1 To 40
            Dim sud As New Sudoku
            sud.GenerateNew(0, seed * 10)
            If sud(1, 9).Ans = 1 Then found = True
        Next
        Assert.True(found)
    End Sub

    <Fact>
    Public Sub SolveAllGivesValidSolutionForEveryLevel()
        ' Each level, with numbers 500 to 503, must be filled completely by deduction followed by
        ' guessing, and the result must check.
        For level As Short = 0 To 3
            Dim sud As New Sudoku
            Assert.True(sud.GenerateNew(level, 500 + level))
            sud.SolveKnown()
            sud.SolveWithGuess()
            Assert.Equal(81S, sud.KnownCells())
            Assert.True(sud.CheckSolution())
        Next
    End Sub

    <Fact>
    Public Sub GuessIsKeptOnlyWhenItGivesAValidGrid()
        ' Entered by hand, as Input Manually does; a wrong guess here lets SolveKnown fill a
        ' row twice with one digit.
        Dim givens As String = "....4...936...5...194...5.8.....3.....5.2...7..9.6.4.....48..9.87..19.4.9.1..2..3"
        Dim sud As New Sudoku
        ' Starts from an empty grid; each given has its Ans set to its value, since the real
        ' answers are not known.
        sud.InitializeNewPuzzle()
        For i As Integer = 0 To 80
            If givens(i) <> "."c Then
                Dim cell As SudCell = sud(CShort(i \ 9 + 1), CShort(i Mod 9 + 1))
                cell.Value = CShort(givens.Substring(i, 1))
                cell.Ans = cell.Value
                cell.Fixed = True
            End If
        Next
        sud.SolveKnown()
        sud.SolveWithGuess()
        ' Passes when the grid is left unfinished, or when every cell it filled is valid.
        Assert.True(sud.KnownCells() < 81 OrElse sud.CheckSolution())
    End Sub

    <Fact>
    Public Sub HintsFindCellsAndReportWrongInput()
        Dim sud As New Sudoku
        sud.GenerateNew(0, 7770)
        Dim hint As String = sud.SolveOneCell()
        ' The hint holds the row, column and value as single digits at positions 0, 2 and 4.
        Dim row As Short = CShort(hint.Substring(0, 1)), col As Short = CShort(hint.Substring(2, 1))
        Assert.Equal(sud(row, col).Ans, CShort(hint.Substring(4, 1)))
        ' Ans Mod 9 + 1 always differs from Ans: 9 becomes 1, 3 becomes 4.
        sud(row, col).Value = CShort(sud(row, col).Ans Mod 9 + 1)
        Assert.Equal("error=There is one incorrect cell.", sud.SolveOneCell())
    End Sub

End Class
