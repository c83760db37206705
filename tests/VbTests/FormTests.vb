Imports System.IO
Imports System.Reflection
Imports PocketSudoku
Imports Xunit

''' <summary>
''' Each test gets a fresh form from the constructor and drives it mostly through its private event
''' handlers, reached by reflection. The tests share Stats.xml, current.sud and Prefs.xml in the
''' base directory, which is why the assembly attribute in GameTests runs tests one at a time.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Private instance members, so tests can reach the form's fields and handlers that it does not
    ''' expose.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    Private ReadOnly frm As frmSudoku

    Public Sub New()
        ' Clearing the statistics first means the played="1" check later counts only the game that
        ' this test finishes.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Stats.xml"))
        frm = New frmSudoku()
        frm.Show()
        ' Every test starts from a new puzzle; the statistics test expects that game to be
        ' recorded at the Beginner level.
        frm.mnuNew0.PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Reads a private field of frm, or of another form when one is passed; an unknown name makes
    ''' GetField return Nothing, and the call then fails.
    ''' </summary>
    Private Function Field(ByVal name As String, Optional ByVal form As frmSudoku = Nothing) As Object
        Return GetType(frmSudoku).GetField(name, Flags).GetValue(If(form, frm))
    End Function

    ''' <summary>
    ''' Goes straight to the toolbar's click handler, not through the button, so a caller that needs
    ''' a toggle state sets Pushed itself first, as the pause test does.
    ''' </summary>
    Private Sub ClickTool(ByVal button As ToolBarButton)
        CallHandler("ToolBar_ButtonClick", New ToolBarButtonClickEventArgs(button))
    End Sub

    ' The keys go to the ToolBar, which holds the focus on the desktop after a click on it or an
    ' arrow key.
    Private Sub KeyToToolBar(ByVal key As Keys)
        ' &H101 is the Windows key-up message, with the key code carried in wParam;
        ' ProcessKeyMessage has the toolbar handle it as if it came from the message loop.
        Dim m As Message = Message.Create(frm.ToolBar.Handle, &H101, New IntPtr(CInt(key)), IntPtr.Zero)
        GetType(Control).GetMethod("ProcessKeyMessage", Flags).Invoke(frm.ToolBar, New Object() {m})
    End Sub

    ' Runs the action, answering each message box it shows with Yes (or OK), as a user would.
    Private Sub AnswerMessageBoxes(ByVal action As Action)
        ' A forms Timer ticks only while a message loop runs, so it fires during the modal loop
        ' the action opens, and it sets DialogResult on the first modal open form to close it.
        Dim answer As New Timer()
        answer.Interval = 100
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If f.Modal Then
                                            f.DialogResult = DialogResult.Yes
                                            Exit For
                                        End If
                                    Next
                                End Sub
        answer.Start()
        action()
        ' Disposing stops the timer, so dialogs opened later in the test are not answered.
        answer.Dispose()
    End Sub

    Private Sub EnterDigit(ByVal row As Integer, ByVal col As Integer, ByVal digit As Integer)
        ' Selects the cell by tapping its right edge, then types the digit as a key-up; Keys.D0 +
        ' digit gives D1 to D9 for 1 to 9.
        Tap("picGrid_MouseUp", Edge(col), Edge(row))
        CallHandler("frmSudoku_KeyUp", New KeyEventArgs(CType(Keys.D0 + digit, Keys)))
    End Sub

    ''' <summary>
    ''' Writes each cell as its value followed by "f" for a given or a space, row by row, so two
    ''' strings match only if every value and every given flag match.
    ''' </summary>
    Private Shared Function Grid(ByVal sud As Sudoku) As String
        Dim s As String = ""
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                s &= sud(row, col).Value.ToString() & If(sud(row, col).Fixed, "f", " ")
            Next
        Next
        Return s
    End Function

    ''' <summary>
    ''' Calls a private handler with the form as its sender, the way the event would.
    ''' </summary>
    Private Sub CallHandler(ByVal name As String, ByVal e As EventArgs)
        GetType(frmSudoku).GetMethod(name, Flags).Invoke(frm, New Object() {frm, e})
    End Sub

    Private Sub Tap(ByVal handler As String, ByVal x As Integer, ByVal y As Integer)
        CallHandler(handler, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    ' The right edge of a cell as PaintCell draws it.
    Private Shared Function Edge(ByVal n As Integer) As Integer
        ' Cells are 26 px apart, with 2 px more after each block of three, plus 1 px of offset and
        ' 24 px to reach the right edge; for n = 4 that is 78 + 2 + 1 + 24 = 105.
        Return (n - 1) * 26 + ((n - 1) \ 3) * 2 + 1 + 24
    End Function

    ''' <summary>
    ''' Scans indexes 0 to 80 in row order, or from 80 back to 0 when fromEnd is set, and returns
    ''' the first empty cell that is not a given, or Nothing when there is none.
    ''' </summary>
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
        ' The assertion below checks that a tap's hit test lands on the same cell that the
        ' painting puts there.
        Tap("picGrid_MouseUp", Edge(cell.Col), Edge(cell.Row))
        Assert.Same(cell, Field("currCell"))
        ' Input buttons are 24 px wide, so x = 4 * 24 + 12 is the middle of the fifth button,
        ' which enters 5.
        Tap("picInput_MouseUp", 4 * 24 + 12, 10)
        Assert.Equal(5S, cell.Value)
        frm.mnuUndo.PerformClick()
        Assert.Equal(0S, cell.Value)
        ' A key still sets the cell after the undo, which shows the grid stays editable.
        CallHandler("frmSudoku_KeyUp", New KeyEventArgs(Keys.D7))
        Assert.Equal(7S, cell.Value)
    End Sub

    <Fact>
    Public Sub PencilMarksToggleInPencilMode()
        Dim sud As Sudoku = CType(Field("Sud"), Sudoku)
        Dim cell As SudCell = FirstOpenCell(sud, False)
        Tap("picGrid_MouseUp", Edge(cell.Col), Edge(cell.Row))
        ' In pencil mode each tap toggles a mark: 1 on, then 3 on, then 1 off, leaving "3" and no
        ' value.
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
                ' Fills every cell except the chosen one, so a single tap finishes the puzzle.
                If Not sud(row, col) Is last Then sud(row, col).Value = sud(row, col).Ans
            Next
        Next
        Tap("picGrid_MouseUp", Edge(last.Col), Edge(last.Row))
        ' (Ans - 1) * 24 + 12 is the middle of the button for the missing digit; completing the
        ' grid is what writes Stats.xml.
        Tap("picInput_MouseUp", (last.Ans - 1) * 24 + 12, 10)
        Dim stats As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Stats.xml"))
        Assert.Contains("level=""Beginner"" besttime=", stats)
        Assert.Contains("played=""1""", stats)
    End Sub

    <Fact>
    Public Sub ManualEntryIsValidatedOnlyWhenItHasAValidSolution()
        ' A classic puzzle with its first given typed as 3, so row 1 holds two 3s.
        Dim givens As String = "33..7....6..195....98....6.8...6...34..8.3..17...2...6.6....28....419..5....8..79"
        frm.mnuManual.PerformClick()
        For i As Integer = 0 To 80
            ' AscW - 48 turns the characters "1" to "9" into 1 to 9; i \ 9 + 1 and i Mod 9 + 1
            ' give the row and column.
            If givens(i) <> "."c Then EnterDigit(i \ 9 + 1, i Mod 9 + 1, AscW(givens(i)) - 48)
        Next
        ' With two 3s in row 1 the pen button must leave the form in input mode; the message boxes
        ' it shows are answered.
        AnswerMessageBoxes(Sub() ClickTool(frm.tbPen))
        Assert.True(CBool(Field("busyInputtingPuzzle")))
        ' Typing 5 over the first given restores the classic puzzle, so the second try is accepted
        ' and yields its known solution.
        EnterDigit(1, 1, 5)
        AnswerMessageBoxes(Sub() ClickTool(frm.tbPen))
        Assert.False(CBool(Field("busyInputtingPuzzle")))
        Assert.Equal("534678912672195348198342567859761423426853791713924856961537284287419635345286179",
                     SudokuTests.Answers(CType(Field("Sud"), Sudoku)))
    End Sub

    <Fact>
    Public Sub KeysReachTheGridWhileTheToolBarHasTheFocus()
        Dim cell As SudCell = FirstOpenCell(CType(Field("Sud"), Sudoku), False)
        Tap("picGrid_MouseUp", Edge(cell.Col), Edge(cell.Row))
        ' The arrow key moves the selection one column along the same row, and the digit then
        ' lands in the newly selected cell.
        KeyToToolBar(Keys.Right)
        KeyToToolBar(Keys.D4)
        Dim moved As SudCell = CType(Field("currCell"), SudCell)
        Assert.NotSame(cell, moved)
        Assert.Equal(cell.Row, moved.Row)
        Assert.Equal(4S, moved.Value)
    End Sub

    <Fact>
    Public Sub PauseShowsTheClockAndResumingGoesOnFromWhereItStood()
        ' Puts the start 75 s back, so one tick shows 1 min 15 s; labClock holds "00:01:" and the
        ' seconds sit in labSeconds.
        GetType(frmSudoku).GetField("startTime", Flags).SetValue(frm, Now.AddSeconds(-75))
        CallHandler("Timer_Tick", EventArgs.Empty)
        frm.tbInfo.Pushed = True
        ClickTool(frm.tbInfo)
        Assert.False(frm.Timer.Enabled)
        Assert.Equal("00:01:", frm.labClock.Text)
        ' Each clock label is drawn to a bitmap, and a pixel that differs from the top-left one
        ' shows that text was painted.
        For Each lab As Label In New Label() {frm.labClock, frm.labSeconds}
            Dim shot As New Bitmap(lab.Width, lab.Height)
            lab.DrawToBitmap(shot, New Rectangle(0, 0, lab.Width, lab.Height))
            Dim drawn As Integer = 0
            For x As Integer = 0 To lab.Width - 1
                For y As Integer = 0 To lab.Height - 1
                    If shot.GetPixel(x, y) <> shot.GetPixel(0, 0) Then drawn += 1
                Next
            Next
            Assert.True(drawn > 0, lab.Name & " shows nothing")
        Next
        ' Moves startTime while paused; resuming must set it back so that 75 s again lie behind
        ' it, with 76 allowing for a second boundary passing.
        GetType(frmSudoku).GetField("startTime", Flags).SetValue(frm, Now.AddSeconds(-500))
        frm.tbInfo.Pushed = False
        ClickTool(frm.tbInfo)
        Assert.True(frm.Timer.Enabled)
        Assert.InRange(DateDiff(DateInterval.Second, CDate(Field("startTime")), Now), 75, 76)
    End Sub

    <Fact>
    Public Sub QuickLoadBringsBackTheQuickSavedGrid()
        Dim cell As SudCell = FirstOpenCell(CType(Field("Sud"), Sudoku), False)
        EnterDigit(cell.Row, cell.Col, 6)
        Dim saved As String = Grid(CType(Field("Sud"), Sudoku))
        frm.mnuQuickSave.PerformClick()
        ' The NotEqual check proves the new game really changed the grid, so the equality after
        ' loading means something.
        frm.mnuNew1.PerformClick()
        Assert.NotEqual(saved, Grid(CType(Field("Sud"), Sudoku)))
        frm.mnuQuickLoad.PerformClick()
        Assert.Equal(saved, Grid(CType(Field("Sud"), Sudoku)))
    End Sub

    <Fact>
    Public Sub ExitWithAutoSaveResumesTheGameAtTheNextStart()
        ' PerformClick toggles the item, so it is clicked only when auto-save is off.
        If Not frm.mnuAutoSave.Checked Then frm.mnuAutoSave.PerformClick()
        Dim cell As SudCell = FirstOpenCell(CType(Field("Sud"), Sudoku), False)
        EnterDigit(cell.Row, cell.Col, 6)
        Dim saved As String = Grid(CType(Field("Sud"), Sudoku))
        frm.mnuExit.PerformClick()
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "current.sud")))
        ' A new form is expected to load current.sud as it shows, bringing back the entered 6.
        Using again As New frmSudoku()
            again.Show()
            Assert.Equal(saved, Grid(CType(Field("Sud", again), Sudoku)))
        End Using
    End Sub

    <Fact>
    Public Sub MalformedPreferencesStartWithTheClassicSkin()
        Dim prefs As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Prefs.xml")
        ' Unclosed elements make the preferences unreadable; the form must still start and have a
        ' cell skin after a new game, and Finally removes the file for the other tests.
        File.WriteAllText(prefs, "<SudokuPrefs><Skin>Classic")
        Try
            Using again As New frmSudoku()
                again.Show()
                again.mnuNew0.PerformClick()
                Assert.NotNull(Field("cellSkin", again))
            End Using
        Finally
            File.Delete(prefs)
        End Try
    End Sub

    <Fact>
    Public Sub SolveOneCellAddsPenaltyOnlyWhenItSolvesOne()
        Dim sud As Sudoku = CType(Field("Sud"), Sudoku)
        ' The first hint on a new puzzle adds 300 to the penalty; once the grid is full no cell is
        ' solved and the penalty stays at 300.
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
