' Runs a Sudoku game form. It draws the 9×9 grid and a ten-slot number panel into off-screen
' bitmaps, turns taps, keys and toolbar or menu commands into cell edits, and hands puzzle
' generation, solving, checking, loading and saving to Sud. Grid painting goes through gr onto bm,
' which PaintSplashScreen creates, so the splash must be painted before any skin is applied or
' grid drawn; changes appear once picGrid.Image is set to bm. Shared flags such as currCell,
' modified, paused and the busy flags decide which handlers act. A clock based on startTime, moved
' for pauses and loaded games, plus penaltyTime for solver help, feeds the statistics kept for
' completed puzzles, and preferences, statistics and auto-saved puzzles are files beside the
' executable.
Imports System.Drawing.Image
Imports System.Drawing.Imaging
Imports System.Drawing.Graphics
Imports System.Drawing.Bitmap
Imports System.Reflection
Imports System.Xml
Imports PocketSudoku

Namespace PocketSudoku
Public Class frmSudoku

    ''' <summary>
    ''' Entry point: runs the message loop on a new instance of this form until the application
    ''' exits.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New frmSudoku())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Variables"
    ''' <summary>
    ''' When True, Load relabels the registration menu and skips the licence check, and the
    ''' registration item only shows a purchase message.
    ''' </summary>
    Const TRIAL_VERSION As Boolean = True
    Private Const RELEASE As String = "3.0"
    Private Const SUPPLIER As String = "www.jalderio.com"
    Private Const CELL_SIZE As Short = 26
    Private Const TEXT_OFFSET As Short = 2
    Private Const DQ As Char = ChrW(34) 'Double-quote
    Dim XMLLib As XMLFunctions
    Private appPath As String
    Private Skin As SudokuSkin
    Private Sud As New Sudoku
    ''' <summary>
    ''' Off-screen image of the grid area. Grid, pause, congratulation and statistics drawing all go
    ''' through gr onto this bitmap, and picGrid shows the result only after picGrid.Image is set
    ''' again.
    ''' </summary>
    Private bm As Bitmap
    ''' <summary>
    ''' Bitmap for the ten-slot number panel, rebuilt by CreateInputPanel whenever a skin is
    ''' applied; grInput draws onto it.
    ''' </summary>
    Private bmInput As Bitmap
    Private gr As Graphics
    Private grInput As Graphics
    ''' <summary>
    ''' Cell that keyboard and panel input act on. It is Nothing after a new puzzle starts, so
    ''' SetCellValue and KeyUp do nothing until a cell is tapped.
    ''' </summary>
    Private currCell As SudCell
    ''' <summary>
    ''' Set by user edits and cleared by saving, starting or finishing a puzzle; OKToStartNew asks
    ''' before discarding only while it is set.
    ''' </summary>
    Private modified As Boolean
    Private busyInputtingPuzzle As Boolean
    Private busySolvingPuzzle As Boolean
    Private inSplashScreen As Boolean
    ''' <summary>
    ''' Set when something other than the puzzle has been drawn over bm (clue frames, statistics),
    ''' so the next tap repaints the whole grid first.
    ''' </summary>
    Private needRefresh As Boolean
    Private paused As Boolean
    ''' <summary>
    ''' Snapshots of cells taken before each change, newest last; UndoLastInput takes from the end.
    ''' </summary>
    Private undoStack As New SudCellList
    ''' <summary>
    ''' Clock origin: elapsed time is computed as Now minus startTime everywhere, so pauses and
    ''' loaded puzzles move this value instead of keeping a separate offset.
    ''' </summary>
    Private startTime As Date
    Private timePuzzle As Boolean = True
    Private busyGeneratingPuzzle As Boolean
    Private activeNumberMode As Boolean
    ''' <summary>
    ''' -1 means no number selected (cell mode), 0 the eraser in the tenth panel slot, and 1 to 9
    ''' the digit written into each tapped cell in number mode.
    ''' </summary>
    Private activeNumber As Short = -1
    Private puzzleNo As Long
    Private prefsDoc As New XmlDocument()
    Private bmTile(8) As Bitmap
    Private autoPuzzleFile As String
    Private currFileName As String
    Private gridSkin As SkinGrid
    Private cellSkin As SkinCell
    ''' <summary>
    ''' Colour key taken from the skin's TransColor, used when drawing number images so that colour
    ''' is transparent.
    ''' </summary>
    Dim imgAttribs As New ImageAttributes
    ''' <summary>
    ''' Seconds added to the solving time for help: hints add 60, clues 120 and solved cells 300,
    ''' while the fill-in and solve commands set it to 1000, above the 900 limit UpdateStats
    ''' accepts.
    ''' </summary>
    Private penaltyTime As Integer
#End Region

#Region "Form Events"

    Private Sub frmSudoku_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Button order fixes the indices ToolBar_ButtonClick switches on: pen 0, pencil 1, undo 2,
        ' check 3, number mode 4, pause 5.
        ToolBar.Buttons.Add(tbPen)
        ToolBar.Buttons.Add(tbPencil)
        ToolBar.Buttons.Add(tbUndo)
        ToolBar.Buttons.Add(tbCheck)
        ToolBar.Buttons.Add(tbInp)
        ToolBar.Buttons.Add(tbInfo)
        ToolBar.ImageList = imgTools

        ' Image 5 is given to no button; CreateInputPanel draws it as the eraser in the panel's
        ' tenth slot.
        tbPen.ImageIndex = 0
        tbPencil.ImageIndex = 1
        tbUndo.ImageIndex = 2
        tbInp.ImageIndex = 3
        tbInfo.ImageIndex = 4
        tbCheck.ImageIndex = 6
        tbPen.Style = ToolBarButtonStyle.ToggleButton
        tbPencil.Style = ToolBarButtonStyle.ToggleButton
        tbInfo.Style = ToolBarButtonStyle.ToggleButton
        tbInp.Style = ToolBarButtonStyle.ToggleButton
        tbPen.Pushed = True

        appPath = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
        autoPuzzleFile = appPath & "\current.sud"
        picGrid.Width = 240
        picGrid.Height = 240
        picInput.Top = 1
        ' The splash screen creates bm and gr, so it must run before LoadPreferences applies a
        ' skin; inSplashScreen also keeps ApplySkin from painting the grid over it. DoEvents lets
        ' the splash appear before skin files are read.
        PaintSplashScreen()
        Application.DoEvents()
        PopulateSkinsMenu()
        LoadPreferences()

        startTime = Now

        If TRIAL_VERSION Then
            mnuRego.Text = "Purchase Information"
        Else
            Try 'Special code for licencing
                ' A failed licence check disables the menu and returns before any auto-saved
                ' puzzle is loaded.
                If Not LicenceCheck() Then
                    mnuMain.Enabled = False
                    Return
                End If
            Catch ex As Exception
                MsgBox(ex.Message, 16)
                Application.Exit()
            End Try
        End If

        ' The auto-saved puzzle is deleted once loaded, so it is restored only on the first start
        ' after the close that wrote it.
        If mnuAutoSave.Checked AndAlso System.IO.File.Exists(autoPuzzleFile) Then
            LoadPuzzle(autoPuzzleFile)
            System.IO.File.Delete(autoPuzzleFile)
        End If

    End Sub

    ''' <summary>
    ''' Resumes a game paused by Deactivate; tbInfo is released first because PauseToggle reads the
    ''' pause state from it.
    ''' </summary>
    Private Sub frmSudoku_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If tbInfo.Pushed Then
            tbInfo.Pushed = False
            PauseToggle()
        End If
    End Sub

    ''' <summary>
    ''' Only a running clock is paused, so losing focus on the splash screen or after a finished
    ''' puzzle changes nothing.
    ''' </summary>
    Private Sub frmSudoku_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        If Timer.Enabled Then
            tbInfo.Pushed = True
            PauseToggle()
        End If
    End Sub

    ''' <summary>
    ''' Preferences are saved even if closing is then cancelled. With auto-save on, the puzzle is
    ''' written unless the splash is showing; otherwise unsaved changes need a Yes before the form
    ''' may close.
    ''' </summary>
    Private Sub frmSudoku_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SavePreferences()
        If mnuAutoSave.Checked Then
            If Not inSplashScreen Then
                SavePuzzle(autoPuzzleFile)
            End If
        Else
            If Not OKToStartNew() Then
                e.Cancel = True
                Return
            End If
        End If
    End Sub

#End Region

#Region "Skins"

    ''' <summary>
    ''' Skin is created on first use. An empty name, or a skin or QVGA canvas that fails to load,
    ''' returns early and keeps the previous grid and cell skins.
    ''' </summary>
    Private Sub ApplySkin(ByVal skinName As String)
        If Skin Is Nothing Then
            Skin = New SudokuSkin
            Skin.AppPath = appPath
        End If
        If skinName = "" Then Exit Sub
        If Not Skin.LoadSkin(skinName) Then Exit Sub
        If Not Skin.LoadCanvas("QVGA") Then Exit Sub
        gridSkin = Skin.Canvas.Grid
        cellSkin = gridSkin.Cells
        ' An empty TransColor leaves the existing colour key in place.
        If Not Skin.TransColor.IsEmpty Then
            imgAttribs.SetColorKey(Skin.TransColor, Skin.TransColor)
        End If
        ' The number panel is redrawn with the new skin before the grid, and the grid is skipped
        ' on the splash screen so the splash stays visible.
        CreateInputPanel()
        With Skin.Canvas.Message
            panBottom.BackColor = .BackColor
            labMessage.ForeColor = .ForeColor
            labClock.ForeColor = .ForeColor
            labSeconds.ForeColor = .ForeColor
            labPuzNo.ForeColor = .ForeColor
        End With
        If Not inSplashScreen Then PaintGrid()
        If activeNumberMode Then SetNewActiveNumber(activeNumber)
        ' Menu items are matched by text, so the checked item is the one whose name equals
        ' skinName.
        For Each menitem As MenuItem In mnuSkins.MenuItems
            menitem.Checked = (menitem.Text = skinName)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid image: background, lines and block bars spaced by the cell skin's
    ''' size, then every cell, and finally shows it.
    ''' </summary>
    Private Sub PaintGrid()
        Dim i As Short
        Dim j As Short
        Dim penThin As New Pen(gridSkin.ThinLineColor)
        Dim penThick As New Pen(gridSkin.ThickLineColor)
        Dim penBlack As New Pen(Color.Black)
        Dim brushBlock As New SolidBrush(gridSkin.ThickLineColor)
        Dim linePen As Pen
        Dim rect1, rect2 As Rectangle
        Dim row, col As Short

        ' Despite the names, row is the x position in the first loop and col the y position in the
        ' second. Each loop steps one cell size per line, and at indices 3 and 6 a 3-pixel bar
        ' adds 2 pixels, so with size 26 lines fall at 0, 26, 52, a bar covers 78 to 80, then 106,
        ' 132, a bar at 158 to 160, up to the last line at 238.
        gr.Clear(gridSkin.Cells.BackColor)
        For i = 0 To 9
            If i = 3 Or i = 6 Then
                row += 1
                Dim rect As New Rectangle(row - 1, 0, 3, bm.Height)
                If i = 3 Then
                    rect1 = rect
                Else
                    rect2 = rect
                End If
                row += 1
            Else
                If i = 0 Or i = 9 Then
                    linePen = penThick
                Else
                    linePen = penThin
                End If
                gr.DrawLine(linePen, row, 0, row, bm.Height)
            End If
            row += CType(cellSkin.Size, Short)
        Next
        For j = 0 To 9
            If j = 3 Or j = 6 Then
                col += 1
                gr.FillRectangle(brushBlock, 0, col - 1, bm.Width, 3)
                col += 1
            Else
                If j = 0 Or j = 9 Then
                    linePen = penThick
                Else
                    linePen = penThin
                End If
                gr.DrawLine(linePen, 1, col, bm.Width - 3, col)
            End If
            col += CType(cellSkin.Size, Short)
        Next
        ' Vertical bars are filled only after the horizontal lines so they cover where thin
        ' horizontal lines cross them.
        gr.FillRectangle(brushBlock, rect1)
        gr.FillRectangle(brushBlock, rect2)
        ' Black right and bottom edges on the bitmap's last pixel column and row.
        gr.DrawLine(penBlack, bm.Width - 1, 0, bm.Width - 1, bm.Height)
        gr.DrawLine(penBlack, 0, bm.Height - 1, bm.Width - 1, bm.Height - 1)
        ' Cells are painted last, each inside its own square between the lines, then the
        ' pending-refresh flag is cleared.
        For row = 1 To 9
            For col = 1 To 9
                PaintCell(Sud(row, col))
            Next
        Next
        picGrid.Image = bm
        needRefresh = False
    End Sub

    ''' <summary>
    ''' Draws one cell: background (skin colour or the matching part of the grid image), an optional
    ''' highlight frame, then pencil marks, a number image or number text. A cell with any pencil
    ''' marks shows only the marks. paintRed marks a wrong entry with a red X on image skins or red
    ''' text on text skins.
    ''' </summary>
    Private Sub PaintCell(ByVal cell As SudCell, Optional ByVal updateGridImage As Boolean = False, Optional ByVal hilite As Boolean = False, Optional ByVal paintRed As Boolean = False)
        Dim redPen As Pen
        Dim txtBrush As SolidBrush
        If cell Is Nothing Then Return
        Dim w As Short = cellSkin.Size
        Dim rect As Rectangle
        Dim j As Short
        Dim s As String
        ' Pixel origin of the cell: each earlier column adds the cell size, each finished block
        ' the 2 extra bar pixels, plus 1 for the outer line. With size 26, column 4 starts at 3*26
        ' + 2 + 1 = 81 and column 7 at 6*26 + 4 + 1 = 161.
        Dim col As Short = CShort((cell.Col - 1) * w + Int((cell.Col - 1) / 3) * 2 + 1)
        Dim row As Short = CShort((cell.Row - 1) * w + Int((cell.Row - 1) / 3) * 2 + 1)

        txtBrush = New SolidBrush(cellSkin.InputColor)
        rect = New Rectangle(col, row, w - 1, w - 1)
        If gridSkin.Image Is Nothing Then
            gr.FillRectangle(New SolidBrush(cellSkin.BackColor), rect)
        Else
            gr.DrawImage(gridSkin.Image, rect, rect, GraphicsUnit.Pixel)
        End If
        If hilite Then
            gr.DrawRectangle(New Pen(cellSkin.HiLiteColor), col, row, w - 2, w - 2)
        End If
        ' Pencil marks sit on a 3×3 grid of 8-pixel slots: digit d goes to column (d-1) Mod 3 and
        ' row Int((d-1)/3), so 5 lands 8 pixels right and 8 down from the cell origin and 9 at 16,
        ' 16.
        If cell.Possible.Length <> 0 Then
            s = cell.Possible : Dim i, x, y, h As Short
            h = 8
            Dim q, r As Rectangle
            If cellSkin.UseImagesPossib Then
                Dim s1 As Short
                For i = 0 To s.Length - 1
                    j = CType(CType(s.Substring(i, 1), Short) - 1, Short)
                    x = CType(col + (j Mod 3) * h, Short)
                    ' Images in the first slot row or column are moved 1 pixel off the grid line;
                    ' each image is scaled from its full square height into the 8-pixel slot.
                    If x = col Then x += 1
                    y = CType(row + (Int(j / 3)) * h, Short)
                    If y = row Then y += 1
                    s1 = CType(cellSkin.NumberImages(j).Image.Height, Short)
                    q = New Rectangle(0, 0, s1, s1)
                    r = New Rectangle(x, y, h, h)
                    gr.DrawImage(cellSkin.NumberImages(j).Image, r, q, GraphicsUnit.Pixel)
                Next
            Else
                txtBrush = New SolidBrush(cellSkin.PossibColor)
                For i = 0 To s.Length - 1
                    j = CType(CType(s.Substring(i, 1), Short) - 1, Short)
                    x = CType(col + (j Mod 3) * h + 2, Short)
                    y = CType(row + (Int(j / 3)) * h - 1, Short)
                    gr.DrawString(s.Substring(i, 1), cellSkin.PossibFont, txtBrush, x, y)
                Next
            End If
        ElseIf cellSkin.UseImages Then
            ' Value 0 leaves just the background; values 1 to 9 index the image arrays at value -
            ' 1.
            If cell.Value > 0 Then
                rect = New Rectangle(col, row, w - 1, w - 1)
                If cell.Fixed And cellSkin.UseFixedImages Then
                    gr.DrawImage(cellSkin.FixedNumberImages(cell.Value - 1).Image, rect, 0, 0, w - 1, w - 1, GraphicsUnit.Pixel, imgAttribs)
                Else
                    gr.DrawImage(cellSkin.NumberImages(cell.Value - 1).Image, rect, 0, 0, w - 1, w - 1, GraphicsUnit.Pixel, imgAttribs)
                    If paintRed Then
                        redPen = New Pen(Color.Red)
                        gr.DrawLine(redPen, col + 2, row + 2, col + w - 4, row + w - 4)
                        gr.DrawLine(redPen, col + 2, row + w - 4, col + w - 4, row + 2)
                    End If
                End If
            End If
        Else
            s = cell.Value.ToString
            ' An empty cell prints an empty string so only the background shows.
            If s = "0" Then s = ""
            If cell.Fixed Then
                txtBrush.Color = cellSkin.FixedColor
            Else
                If paintRed Then txtBrush.Color = Color.Red
            End If
            gr.DrawString(s, cellSkin.TxtFont, txtBrush, col + TEXT_OFFSET + 5, row + TEXT_OFFSET - 1)
        End If
        ' Callers painting many cells leave this False and set picGrid.Image once afterwards.
        If updateGridImage Then picGrid.Image = bm
    End Sub

    ''' <summary>
    ''' Makes cell current and frames it, or with off True removes its frame. It does nothing in
    ''' number mode, and a fixed cell can become current only while a puzzle is being entered. The
    ''' previous cell's frame goes first: image skins repaint that cell, text skins redraw its frame
    ''' in the background colour by calling this method with off True.
    ''' </summary>
    Private Sub HighlightCell(ByVal cell As SudCell, Optional ByVal off As Boolean = False)
        If cell Is Nothing Then Return
        If activeNumberMode Then Return
        If cell.Fixed And Not busyInputtingPuzzle Then Exit Sub
        If cellSkin.UseImages Then
            If Not cell Is currCell AndAlso Not currCell Is Nothing Then
                PaintCell(currCell)
            End If
            PaintCell(cell, True, Not off)
        Else
            If Not cell Is currCell AndAlso Not currCell Is Nothing Then
                HighlightCell(currCell, True)
            End If
            Dim rect As Rectangle
            Dim w As Short = cellSkin.Size
            Dim col As Short = CShort((cell.Col - 1) * w + Int((cell.Col - 1) / 3) * 2 + 1)
            Dim row As Short = CShort((cell.Row - 1) * w + Int((cell.Row - 1) / 3) * 2 + 1)

            rect = New Rectangle(col, row, w - 2, w - 2)
            If off Then
                gr.DrawRectangle(New Pen(cellSkin.BackColor), rect)
            Else
                gr.DrawRectangle(New Pen(cellSkin.HiLiteColor), rect)
            End If
            picGrid.Image = bm
        End If
        ' currCell is updated even when off is True, so a cell whose frame was removed stays
        ' current.
        currCell = cell
    End Sub

    ''' <summary>
    ''' Frames a whole row as a clue; the frame stays on bm until a repaint, which the caller
    ''' arranges through needRefresh.
    ''' </summary>
    Private Sub HighlightRow(ByVal row As Short)
        Dim w As Short = cellSkin.Size
        Dim pix As Short = CShort((row - 1) * w + Int((row - 1) / 3) * 2 + 1)
        gr.DrawRectangle(New Pen(cellSkin.HiLiteColor), 1, pix, w * 9 + 2, w - 2)
        picGrid.Image = bm
    End Sub

    Private Sub HighlightCol(ByVal col As Short)
        Dim w As Short = cellSkin.Size
        Dim pix As Short = CShort((col - 1) * w + Int((col - 1) / 3) * 2 + 1)
        gr.DrawRectangle(New Pen(cellSkin.HiLiteColor), pix, 1, w - 2, w * 9 + 2)
        picGrid.Image = bm
    End Sub

    ''' <summary>
    ''' Scanning in row order finds the block's top-left cell first, and one frame three cells wide
    ''' and high is drawn from there.
    ''' </summary>
    Private Sub HighlightBlock(ByVal block As Short)
        Dim w As Short = cellSkin.Size
        Dim i, j As Short
        Dim cel As SudCell
        For i = 1 To 9
            For j = 1 To 9
                cel = Sud(i, j)
                If cel.Block = block Then
                    Dim col As Short = CShort((cel.Col - 1) * w + Int((cel.Col - 1) / 3) * 2 + 1)
                    Dim row As Short = CShort((cel.Row - 1) * w + Int((cel.Row - 1) / 3) * 2 + 1)
                    gr.DrawRectangle(New Pen(cellSkin.HiLiteColor), col, row, w * 3 - 2, w * 3 - 2)
                    picGrid.Image = bm
                    Return
                End If
            Next
        Next
    End Sub

#End Region

#Region "Form operations"

    ''' <summary>
    ''' difficulty is the level passed to Sud.GenerateNew; seed is 0 from the level menus and the
    ''' typed number from mnuInpNo.
    ''' </summary>
    Private Sub NewPuzzle(Optional ByVal difficulty As Short = 0, Optional ByVal seed As Long = 0)
        Dim alwaysTime As Boolean = True
        If Not OKToStartNew() Then Exit Sub
        ShowMessage("Generating puzzle ...")
        Application.DoEvents()
        busyGeneratingPuzzle = True
        ' A one-second timer during generation makes Timer_Tick add a dot to the message for each
        ' tick handled while busyGeneratingPuzzle is set.
        Timer.Interval = 1000
        Timer.Enabled = True
        If Not Sud.GenerateNew(difficulty, seed) Then
            busyGeneratingPuzzle = False
            Timer.Enabled = False
            MsgBox("Problem generating puzzle - please try again")
            Exit Sub
        End If
        busyGeneratingPuzzle = False
        Timer.Enabled = False
        puzzleNo = Sud.PuzzleNumber
        tbPen.Pushed = True
        tbPencil.Pushed = False

        PaintGrid()
        NewPuzzleStarted()
        labPuzNo.Text = "Puzzle #" & puzzleNo.ToString
        ' With alwaysTime True the clock starts whatever timePuzzle holds; at a 10-second interval
        ' the seconds label refreshes every ten seconds.
        If alwaysTime Or timePuzzle Then
            startTime = Now
            Timer.Interval = 10000
            Timer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Without a name, a file dialog picks one and that file becomes the default for later saves; a
    ''' given name, such as the auto-save file, leaves currFileName as it was.
    ''' </summary>
    Private Sub LoadPuzzle(Optional ByVal fname As String = "")
        If Not OKToStartNew() Then Return
        If fname = "" Then
            With OpenFileDialog
                .Filter = "Sudoku Puzzle(*.sud)|*.sud"
                If .ShowDialog <> DialogResult.OK Then Return
                fname = .FileName
                currFileName = fname
            End With
        End If
        Sud.Load(fname)
        PaintGrid()
        NewPuzzleStarted()
        labPuzNo.Text = "Puzzle #" & Sud.PuzzleNumber.ToString
        If timePuzzle Then
            ' Backdating startTime by the saved elapsed seconds continues the clock, so a puzzle
            ' saved after 125 seconds resumes counting from 125.
            startTime = Now.AddSeconds(-Sud.ElapsedSeconds)
            Timer.Interval = 10000
            Timer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Uses the given name, else the last file loaded by dialog or saved, else asks; a cancelled
    ''' dialog saves nothing. The elapsed seconds are stored with the puzzle so LoadPuzzle can
    ''' resume the clock.
    ''' </summary>
    Private Sub SavePuzzle(Optional ByVal fname As String = "")
        If fname = "" Then fname = currFileName
        If fname = "" Then
            With SaveFileDialog
                .Filter = "Sudoku Puzzle(*.sud)|*.sud"
                If .ShowDialog <> DialogResult.OK Then Return
                fname = .FileName
            End With
        End If
        Sud.ElapsedSeconds = DateDiff(DateInterval.Second, startTime, Now)
        Sud.Save(fname)
        ' The file just written, including the quick-save file, becomes the default for the next
        ' plain save.
        currFileName = fname
        modified = False
    End Sub

    ''' <summary>
    ''' Compares every cell with its stored answer and paints wrong entries red; zero records an
    ''' empty cell and score a wrong one.
    ''' </summary>
    Private Sub CheckPuzzle()
        Dim cel As SudCell
        Dim score As Boolean
        Dim zero As Boolean
        If Sud.NumberFixed() = 0 Then
            MsgBox("Cannot check puzzle until verified")
            Exit Sub
        End If
        Dim x, y As Short
        For x = 1 To 9
            For y = 1 To 9
                cel = Sud(x, y)
                If cel.Value = 0 Then
                    zero = True
                ElseIf cel.Value <> cel.Ans Then
                    PaintCell(cel, True, False, True)
                    score = True
                End If
            Next y
        Next x
        ' Nothing wrong and nothing empty finishes the puzzle; nothing wrong with empties reports
        ' progress; wrong entries in a full grid still finish it when Sud.CheckSolution accepts
        ' the grid; wrong entries with empties end with just the red marks.
        If Not score And Not zero Then
            DisplayCongratulations()
            Exit Sub
        End If
        If Not score And zero Then ShowMessage("Solution correct so far.")
        If score And Not zero Then
            score = Not Sud.CheckSolution
            If Not score Then DisplayCongratulations()
        End If
    End Sub

    ''' <summary>
    ''' Shared reset after generating, loading or starting manual entry: enables the puzzle menus,
    ''' leaves splash and pause states, empties undo history and clears messages, clock labels and
    ''' the penalty. Callers start the clock afterwards.
    ''' </summary>
    Private Sub NewPuzzleStarted()
        modified = False
        mnuSave.Enabled = True
        mnuEdit.Enabled = True
        mnuSolve.Enabled = True
        busyInputtingPuzzle = False
        busySolvingPuzzle = True
        inSplashScreen = False
        paused = False
        tbInfo.Pushed = False
        undoStack.Clear()
        ShowInputPanel()
        labMessage.Text = ""
        labClock.Text = ""
        labSeconds.Text = ""
        penaltyTime = 0
        currCell = Nothing
    End Sub

    ''' <summary>
    ''' Applies num (0 clears) to currCell after pushing an undo snapshot. In pencil mode the value
    ''' is cleared and num toggles in the mark string: marks "37" plus 5 give "375", then 3 gives
    ''' "75". In pen mode entering the value already there clears it, and a value replaces any
    ''' marks. During entry the value also becomes the answer and fixes the cell; while solving each
    ''' entry is tested for a finished grid.
    ''' </summary>
    Private Sub SetCellValue(ByVal num As Short)
        If currCell Is Nothing Then Exit Sub
        AddToUndoStack(currCell)
        If tbPencil.Pushed Then
            currCell.Value = 0
            If num = 0 Then
                currCell.Possible = ""
            Else
                Dim digit As String = num.ToString
                If currCell.Possible.IndexOf(digit) < 0 Then
                    currCell.Possible &= digit
                Else
                    currCell.Possible = currCell.Possible.Replace(digit, "") 'Turn it off
                End If
            End If
            PaintCell(currCell, True)
            HighlightCell(currCell)
        Else
            If currCell.Value = num Then
                num = 0
            End If
            currCell.Value = num : currCell.Possible = ""
            If busyInputtingPuzzle Then
                currCell.Ans = num
                currCell.Fixed = (num > 0)
                PaintCell(currCell, True)
            Else 'Solving puzzle
                PaintCell(currCell, True)
                If Sud.CheckSolution Then
                    DisplayCongratulations()
                    ' A finished puzzle returns before the highlight and the modified flag,
                    ' leaving the congratulation image on screen.
                    Return
                End If
            End If
            HighlightCell(currCell)
            Me.Focus() 'Forces KeyUp to be active?
            modified = True
        End If
    End Sub

    ''' <summary>
    ''' Stores a new cell holding the value, pencil marks, fixed flag and position, so later edits
    ''' to the grid cell leave the snapshot unchanged; the answer is not copied and undo never
    ''' restores it.
    ''' </summary>
    Private Sub AddToUndoStack(ByVal cell As SudCell)
        Dim cel As SudCell = New SudCell
        With cel
            .Value = cell.Value
            .Possible = cell.Possible
            .Fixed = cell.Fixed
            .Col = cell.Col
            .Row = cell.Row
        End With
        undoStack.Add(cel)
    End Sub

    ''' <summary>
    ''' Restores the newest snapshot onto the grid cell at the same row and column, removes it,
    ''' repaints the cell and makes it current. Each SetCellValue or solve-one step pushes one
    ''' snapshot, so each call reverses one such step.
    ''' </summary>
    Private Sub UndoLastInput()
        If undoStack.Count = 0 Then Return
        Dim prevCell As SudCell = undoStack.Last
        undoStack.Remove(prevCell)
        Sud(prevCell.Row, prevCell.Col).Value = prevCell.Value
        Sud(prevCell.Row, prevCell.Col).Possible = prevCell.Possible
        Sud(prevCell.Row, prevCell.Col).Fixed = prevCell.Fixed
        PaintCell(Sud(prevCell.Row, prevCell.Col), True)
        HighlightCell(Sud(prevCell.Row, prevCell.Col))
    End Sub

    ''' <summary>
    ''' Elapsed seconds at the moment of pausing, used to backdate startTime on resume.
    ''' </summary>
    Dim pauseSec As Long
    ''' <summary>
    ''' Follows tbInfo.Pushed rather than toggling, so callers set the button first. Pausing records
    ''' elapsed time, stops the clock, disables the menu and covers the grid; resuming sets
    ''' startTime that many seconds before now, so paused at 300 seconds and resumed ten minutes
    ''' later the clock continues from 300.
    ''' </summary>
    Private Sub PauseToggle()
        paused = tbInfo.Pushed
        If paused Then
            pauseSec = (DateDiff(DateInterval.Second, startTime, Now))
            Timer.Enabled = False
            mnuMain.Enabled = False
            DisplayPause()
        Else
            startTime = Now.AddSeconds(-pauseSec)
            Timer.Enabled = True
            mnuMain.Enabled = True
            PaintGrid()
            ShowInputPanel()
        End If
    End Sub

    ''' <summary>
    ''' A toggle button's Pushed state has already flipped when this runs, so pen and pencil are
    ''' kept opposite by setting the other one. During entry the pen button means entry is finished:
    ''' it stays pushed and the puzzle is validated.
    ''' </summary>
    Private Sub ToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar.ButtonClick
        Select Case ToolBar.Buttons.IndexOf(e.Button)
            Case 0
                If busyInputtingPuzzle Then 'Finished inputting
                    tbPen.Pushed = True
                    ValidateInputPuzzle()
                Else
                    tbPencil.Pushed = Not tbPen.Pushed
                End If
            Case 1
                tbPen.Pushed = Not tbPencil.Pushed
            Case 2
                UndoLastInput()
            Case 3
                CheckPuzzle()
            Case 4
                SetInputMode(tbInp.Pushed)
            Case 5
                ' On the splash screen there is no clock to stop, so the pause button is just
                ' released.
                If inSplashScreen Then
                    tbInfo.Pushed = False
                Else
                    PauseToggle()
                End If
        End Select
    End Sub

    Private Sub picGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGrid.MouseUp
        If inSplashScreen Or paused Then Return
        ' The cell is found by the inverse of PaintCell's formula: each block of three cells is
        ' 3 * size + 2 pixels wide and starts 1 pixel in.
        Dim blockSize As Short = CType(cellSkin.Size * 3 + 2, Short)
        ' With size 26 a block is 80 pixels wide: a tap at x = 90 gives Int(89/80)*3 = 3, plus
        ' Int(9/26) = 0, plus 1, column 4. Taps left of or above the grid give values below 1 and
        ' the range checks drop them.
        Dim col As Short = CType(Int((e.X - 1) / blockSize) * 3 + Int(((e.X - 1) Mod blockSize) / cellSkin.Size) + 1, Short)
        If col < 1 Or col > 9 Then Return
        Dim row As Short = CType(Int((e.Y - 1) / blockSize) * 3 + Int(((e.Y - 1) Mod blockSize) / cellSkin.Size) + 1, Short)
        If row < 1 Or row > 9 Then Return
        If needRefresh Then PaintGrid()
        ShowInputPanel()
        ' In number mode a tap writes the active number straight into the cell instead of
        ' selecting it; fixed cells are skipped unless a puzzle is being entered.
        If Not activeNumberMode Then
            HighlightCell(Sud(row, col))
        Else
            Dim cel As SudCell = Sud(row, col)
            If cel.Fixed And Not busyInputtingPuzzle Then Exit Sub
            currCell = cel
            SetCellValue(activeNumber)
        End If
    End Sub

    Private Sub picInput_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picInput.MouseUp
        If needRefresh Then PaintGrid()
        ' Each panel slot is 24 pixels wide: x = 50 gives Int(50/24) + 1 = 3, and the tenth slot,
        ' from x = 216, is the eraser and maps to 0.
        Dim num As Short = CType(Int(e.X / 24) + 1, Short)
        If num < 1 Or num > 10 Then Exit Sub
        If num = 10 Then num = 0
        ' Cell mode applies the number to the current cell; number mode makes it the active number
        ' for later grid taps.
        If Not activeNumberMode Then
            SetCellValue(num)
        Else
            SetNewActiveNumber(num)
        End If
    End Sub

    Private Sub mnuNew0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew0.Click
        NewPuzzle(0)
    End Sub

    Private Sub mnuNew1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew1.Click
        NewPuzzle(1)
    End Sub

    Private Sub mnuNew2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew2.Click
        NewPuzzle(2)
    End Sub

    Private Sub mnuNew3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew3.Click
        NewPuzzle(3)
    End Sub

    ''' <summary>
    ''' Starts an empty grid for manual entry. busyInputtingPuzzle is set after NewPuzzleStarted
    ''' because that call clears it, and while set every entered value becomes fixed until the pen
    ''' button validates the puzzle.
    ''' </summary>
    Private Sub mnuManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuManual.Click
        If Not OKToStartNew() Then Exit Sub
        Sud.InitializeNewPuzzle()
        PaintGrid()
        NewPuzzleStarted()
        ShowMessage("Enter fixed puzzle numbers. Click the pen icon when done.")
        busyInputtingPuzzle = True
        tbPen.Pushed = True
        tbPencil.Pushed = False
        puzzleNo = 0
    End Sub

    ''' <summary>
    ''' modified is cleared once the user has agreed, so NewPuzzle's own OKToStartNew check does not
    ''' ask again; the number goes to NewPuzzle as the seed at level 0, and an empty entry cancels.
    ''' </summary>
    Private Sub mnuInpNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInpNo.Click
        If Not OKToStartNew() Then Exit Sub
        modified = False
        Dim entry As String = InputBox("Enter Puzzle #", "Puzzle Number", "", 20, 100)
        If entry = "" Then Return
        If Not IsNumeric(entry) Then
            MsgBox("Number must be numeric", MsgBoxStyle.Exclamation)
        Else
            NewPuzzle(0, CType(entry, Long))
        End If
    End Sub

    Private Sub mnuLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoad.Click
        LoadPuzzle()
    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        SavePuzzle()
    End Sub

    ''' <summary>
    ''' Reads the file auto-save uses but, unlike start-up, does not delete it.
    ''' </summary>
    Private Sub mnuQuickLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuickLoad.Click
        If System.IO.File.Exists(autoPuzzleFile) Then
            LoadPuzzle(autoPuzzleFile)
        Else
            MsgBox("No puzzle has been saved by Quick Save", MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub mnuQuickSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuQuickSave.Click
        SavePuzzle(autoPuzzleFile)
    End Sub

    ''' <summary>
    ''' Removes pencil marks from every non-fixed cell; values stay and nothing goes on the undo
    ''' stack.
    ''' </summary>
    Private Sub mnuClearPossib_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearPossib.Click
        Dim x, y As Short
        For x = 1 To 9
            For y = 1 To 9
                If Not Sud(x, y).Fixed Then Sud(x, y).Possible = ""
            Next y
        Next x
        PaintGrid()
    End Sub

    ''' <summary>
    ''' The undo history is emptied along with the cleared input, so clearing cannot be undone.
    ''' </summary>
    Private Sub mnuClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearAll.Click
        Dim x As MsgBoxResult = MsgBox("Are you sure you wish to clear input?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
        If x <> MsgBoxResult.Yes Then Exit Sub
        Sud.ClearDerivedCells()
        undoStack.Clear()
        PaintGrid()
    End Sub

    Private Sub mnuUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUndo.Click
        UndoLastInput()
    End Sub

    ''' <summary>
    ''' The penalty is assigned, not added: 1000 is over the 900 limit, so the finished game's time
    ''' is not recorded.
    ''' </summary>
    Private Sub mnuSolvePossib1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolvePossib1.Click
        Sud.CalculatePossibles()
        PaintGrid()
        penaltyTime = 1000
    End Sub

    Private Sub mnuSolvePossib2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolvePossib2.Click
        Sud.CalculatePossibles()
        Sud.CalcPossiblesLevel2()
        Sud.CalcPossiblesLevel3()
        PaintGrid()
        penaltyTime = 1000
    End Sub

    Private Sub mnuSolveCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolveCheck.Click
        CheckPuzzle()
    End Sub

    ''' <summary>
    ''' SolveOneCell returns an empty string when it finds nothing, text starting with "error" shown
    ''' without its first six characters, or text with the row digit at position 0 and column digit
    ''' at position 2. The hint clears that cell's value without an undo snapshot, makes it current
    ''' and adds 60 seconds.
    ''' </summary>
    Private Sub mnuSolveHint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolveHint.Click
        Dim cell As String = Sud.SolveOneCell()

        If cell = "" Then
            ShowMessage("Sorry, don't know any cells to solve")
        ElseIf cell.StartsWith("error") Then
            ShowMessage(cell.Substring(6))
        Else
            Dim cel As SudCell = Sud(CType(cell.Substring(0, 1), Short), CType(cell.Substring(2, 1), Short))
            cel.Value = 0
            HighlightCell(cel)
            ShowMessage("Look at cell in row " & cel.Row & " col " & cel.Col & ".")
            penaltyTime += 60
        End If
    End Sub

    ''' <summary>
    ''' Uses the clue SolveOneCell leaves in Sud.ClueCell and Sud.ClueDomain: the named row, column
    ''' or block is framed and the message asks where the answer goes. needRefresh makes the next
    ''' tap repaint over the frame. Image skins whose number image has a non-numeric name use that
    ''' name instead of "Number n".
    ''' </summary>
    Private Sub mnuSolveClue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolveClue.Click
        Dim domainNo As Short
        Dim cell As String = Sud.SolveOneCell()

        If cell.StartsWith("error") Then
            ShowMessage(cell.Substring(6))
        ElseIf Sud.ClueCell Is Nothing Then
            ShowMessage("Sorry, no clue")
        Else
            Select Case Sud.ClueDomain
                Case "Row"
                    domainNo = Sud.ClueCell.Row
                    HighlightRow(domainNo)
                Case "Column"
                    domainNo = Sud.ClueCell.Col
                    HighlightCol(domainNo)
                Case "Block"
                    domainNo = Sud.ClueCell.Block
                    HighlightBlock(domainNo)
            End Select
            needRefresh = True
            cell = "Number " & Sud.ClueCell.Ans.ToString
            If cellSkin.UseImages Then
                Dim s As String = cellSkin.NumberImages(Sud.ClueCell.Ans - 1).Name
                If Not IsNumeric(s) Then cell = s
            End If
            ShowMessage("Where does " & cell & " go in " & Sud.ClueDomain & " " & domainNo & "?")
            penaltyTime += 120
        End If
    End Sub

    ''' <summary>
    ''' Writes the digit at position 4 of the result into the cell with an undo snapshot and adds
    ''' 300 seconds. The message reuses the result text from position 4 with "column" shortened; for
    ''' image skins with a non-numeric image name, the digit is replaced by that name and "number "
    ''' removed.
    ''' </summary>
    Private Sub mnuSolveOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolveOne.Click
        Dim cell As String = Sud.SolveOneCell()

        If cell = "" Then
            ShowMessage("Failed to solve any cells")
        ElseIf cell.StartsWith("error") Then
            ShowMessage(cell.Substring(6))
        Else
            Dim cel As SudCell = Sud(CType(cell.Substring(0, 1), Short), CType(cell.Substring(2, 1), Short))
            AddToUndoStack(cel)
            cel.Value = CType(cell.Substring(4, 1), Short)
            cel.Possible = ""
            PaintCell(cel, True)
            HighlightCell(cel)
            Dim s1 As String = "Cell in row " & cel.Row & " col " & cel.Col & " is "
            If cellSkin.UseImages Then
                cell = cell.Replace("column", "col")
                Dim s2 As String = cellSkin.NumberImages(Sud.ClueCell.Ans - 1).Name
                If IsNumeric(s2) Then
                    cell = cell.Substring(4)
                Else
                    cell = s2 & cell.Substring(5)
                    cell = cell.Replace("number ", "")
                End If
                ShowMessage(s1 & cell)
            Else
                ShowMessage(s1 & cell.Substring(4).Replace("column", "col"))
            End If
            modified = True
            penaltyTime += 300
        End If
    End Sub

    ''' <summary>
    ''' Refused while any entry is wrong; otherwise Sud.SolveKnown fills what it can and the penalty
    ''' of 1000 keeps the time out of the statistics.
    ''' </summary>
    Private Sub mnuSolveLogic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolveLogic.Click
        If Sud.NumberIncorrect > 0 Then
            ShowMessage("Puzzle contains incorrect input - solve aborted!")
            Exit Sub
        End If
        Sud.SolveKnown()
        PaintGrid()
        penaltyTime = 1000
    End Sub

    ''' <summary>
    ''' As logical solving, followed by Sud.SolveWithGuess for the cells still open.
    ''' </summary>
    Private Sub mnuSolveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolveAll.Click
        If Sud.NumberIncorrect > 0 Then
            ShowMessage("Puzzle contains incorrect input - solve aborted!")
            Exit Sub
        End If
        Sud.SolveKnown()
        Sud.SolveWithGuess()
        PaintGrid()
        penaltyTime = 1000
    End Sub

    ''' <summary>
    ''' Each mode item flips its own check and passes the resulting mode to SetInputMode, which then
    ''' sets both checks and the toolbar button to agree.
    ''' </summary>
    Private Sub mnuCellMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCellMode.Click
        mnuCellMode.Checked = Not mnuCellMode.Checked
        SetInputMode(Not mnuCellMode.Checked)
    End Sub

    Private Sub mnuNumberMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNumberMode.Click
        mnuNumberMode.Checked = Not mnuNumberMode.Checked
        SetInputMode(mnuNumberMode.Checked)
    End Sub

    ''' <summary>
    ''' ok is always True, so checking the option returns at once, while unchecking it shows the
    ''' trial message and leaves it off.
    ''' </summary>
    Private Sub mnuAutoSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAutoSave.Click
        Dim ok As Boolean = True

        mnuAutoSave.Checked = Not mnuAutoSave.Checked
        If ok And mnuAutoSave.Checked = True Then Return
        DisplayTrialMessage("Trial version does not allow this option")
        mnuAutoSave.Checked = False
    End Sub

    ''' <summary>
    ''' Order matters because HighlightCell does nothing in number mode. Entering it, the cell frame
    ''' is removed while cell mode is still set and the eraser becomes active; leaving it, -1 clears
    ''' the panel frame and, once the flag is off, the current cell is framed again.
    ''' </summary>
    Private Sub SetInputMode(ByVal numMode As Boolean)
        If numMode Then
            HighlightCell(currCell, True)
            SetNewActiveNumber(0)
        Else
            SetNewActiveNumber(-1)
        End If
        activeNumberMode = numMode
        HighlightCell(currCell)
        mnuNumberMode.Checked = numMode
        mnuCellMode.Checked = Not numMode
        tbInp.Pushed = numMode
    End Sub

    Private Sub mnuContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContents.Click
        ShowHelp()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim s As String = "Pocket Sudoku Release " & RELEASE & vbCrLf
        s &= "(c) 2005 GALDEVIO Software" & vbCrLf
        s &= SUPPLIER
        MsgBox(s, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' With auto-save on, a puzzle is written only while one is being solved, so the splash screen
    ''' or a finished puzzle writes no auto-save file; otherwise unsaved changes need confirmation.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        If mnuAutoSave.Checked Then
            If busySolvingPuzzle Then SavePuzzle(autoPuzzleFile)
        Else
            If Not OKToStartNew() Then Exit Sub
        End If
        SavePreferences()
        Application.Exit()
    End Sub

    Private Sub mnuRego_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRego.Click
        If TRIAL_VERSION Then
            DisplayTrialMessage("You are currently using a trial version of Pocket Sudoku")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Shared handler for the skin items PopulateSkinsMenu creates; the item text is the skin name.
    ''' </summary>
    Private Sub MenuSkinClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim mnu As MenuItem
        mnu = CType(sender, MenuItem)
        ApplySkin(mnu.Text)
    End Sub

    ''' <summary>
    ''' Reapplies only when the dialog reports a change and Classic is the skin in use, with the
    ''' skin's name cleared first.
    ''' </summary>
    Private Sub MenuDefineSkinClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim frm As New frmSkinProps
        frm.ShowDialog()
        If frm.changed AndAlso Skin.Name = "Classic" Then
            Skin.Name = ""
            ApplySkin("Classic")
        End If
    End Sub

    Private Sub mnuStats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStats.Click
        ShowStats()
    End Sub

    ''' <summary>
    ''' Tapping the message area dismisses the message and brings back the number panel.
    ''' </summary>
    Private Sub panBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles panBottom.Click
        If labMessage.Visible Then ShowInputPanel()
    End Sub

    ''' <summary>
    ''' Arrow keys move to the next non-fixed cell that way, wrapping from 9 to 1 and back, and do
    ''' nothing if every other cell in that row or column is fixed; fixed cells are skipped during
    ''' entry too. Digit keys map to 1 to 9 by subtracting Keys.D0, and Delete, Space or Backspace
    ''' clear the cell.
    ''' </summary>
    Private Sub frmSudoku_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If currCell Is Nothing Then Exit Sub
        Dim c As Short = currCell.Col
        Dim r As Short = currCell.Row
        Dim cel As SudCell
        Select Case e.KeyCode
            Case Keys.Up
                Do
                    r -= 1
                    If r < 1 Then
                        r = 9
                    End If
                    If r = currCell.Row Then Exit Sub
                    cel = Sud(r, c)
                Loop While cel.Fixed
                HighlightCell(cel)
            Case Keys.Down
                Do
                    r += 1
                    If r > 9 Then
                        r = 1
                    End If
                    If r = currCell.Row Then Exit Sub
                    cel = Sud(r, c)
                Loop While cel.Fixed
                HighlightCell(cel)
            Case Keys.Left
                Do
                    c -= 1
                    If c < 1 Then
                        c = 9
                    End If
                    If c = currCell.Col Then Exit Sub
                    cel = Sud(r, c)
                Loop While cel.Fixed
                HighlightCell(cel)
            Case Keys.Right
                Do
                    c += 1
                    If c > 9 Then
                        c = 1
                    End If
                    If c = currCell.Col Then Exit Sub
                    cel = Sud(r, c)
                Loop While cel.Fixed
                HighlightCell(cel)
            Case Keys.D1 To Keys.D9
                SetCellValue(CType(e.KeyCode - Keys.D0, Short))
            Case Keys.Delete, Keys.Space, Keys.Back
                SetCellValue(0)
        End Select
    End Sub

#End Region

#Region "Image routines"

    ''' <summary>
    ''' Moves the panel frame: the old slot's frame is redrawn in the background colour, then the
    ''' new slot's in the highlight colour. Slot n starts at n*24 - 23, so 3 is framed at x = 49; 0
    ''' uses slot 10 at x = 217, and -1 draws no frame.
    ''' </summary>
    Private Sub SetNewActiveNumber(ByVal num As Short)
        Dim currNum As Short
        If activeNumber = 0 Then
            currNum = 10
        Else
            currNum = activeNumber
        End If
        Dim txtBrush As New SolidBrush(Skin.Canvas.InputPanel.ForeColor)
        Dim x As Short = CType((currNum * 24) - 23, Short)
        If currNum > 0 Then grInput.DrawRectangle(New Pen(Skin.Canvas.InputPanel.BackColor), x, 1, 22, 25)
        activeNumber = num
        If activeNumber = 0 Then
            currNum = 10
        Else
            currNum = activeNumber
        End If
        x = CType((currNum * 24) - 23, Short)
        If currNum > 0 Then grInput.DrawRectangle(New Pen(Skin.Canvas.InputPanel.HiLiteColor), x, 1, 22, 25)
        picInput.Image = bmInput
    End Sub

    Private Sub ShowHelp()
        Dim proc As New Process
        proc.CreateProc("Iexplore.exe", appPath & "\SudokuHelp.htm", Nothing)
    End Sub

    ''' <summary>
    ''' The bottom panel shows either the number panel or the message label; ShowMessage,
    ''' ShowInfoPanel and ShowNone hide the number panel, and ShowInputPanel brings it back and
    ''' releases the pause button.
    ''' </summary>
    Private Sub ShowMessage(ByVal mess As String)
        picInput.Visible = False
        labMessage.Text = mess
        labMessage.Visible = True
        labMessage.BringToFront()
    End Sub

    ''' <summary>
    ''' Keeps the entry instructions visible during manual entry; otherwise neither panel nor
    ''' message shows.
    ''' </summary>
    Private Sub ShowInfoPanel()
        picInput.Visible = False
        labMessage.Visible = busyInputtingPuzzle
    End Sub

    Private Sub ShowInputPanel()
        labMessage.Visible = False
        picInput.Visible = True
        tbInfo.Pushed = False
    End Sub

    Private Sub ShowNone()
        picInput.Visible = False
        labMessage.Text = ""
        labMessage.Visible = True
        labMessage.BringToFront()
    End Sub

    ''' <summary>
    ''' Covers the band from y 81 to 157 across the 240-pixel grid with the pause message;
    ''' PauseToggle repaints the grid on resume.
    ''' </summary>
    Private Sub DisplayPause()
        Dim txtBrush As SolidBrush
        With Skin.Canvas.PauseMess
            txtBrush = New SolidBrush(.ForeColor)
            gr.FillRectangle(New SolidBrush(.BackColor), 0, 81, 240, 77)
            gr.DrawString("Paused", .Font, txtBrush, 70, 100)
        End With
        picGrid.Image = bm
        ShowInfoPanel()
    End Sub

    ''' <summary>
    ''' Statistics are updated first, while startTime and penaltyTime still describe the finished
    ''' game. Then the clock stops, paused blocks grid taps, and busySolvingPuzzle is cleared so
    ''' exiting with auto-save does not save the finished puzzle.
    ''' </summary>
    Private Sub DisplayCongratulations()
        UpdateStats()
        Dim fnt As New Font("Tahoma", 16, FontStyle.Regular)
        Dim txtBrush As SolidBrush
        With Skin.Canvas.CongratMess
            txtBrush = New SolidBrush(.ForeColor)
            gr.FillRectangle(New SolidBrush(.BackColor), 0, 81, 240, 77)
            gr.DrawString("Congratulations!", fnt, txtBrush, 50, 95)
        End With
        fnt = New Font("Tahoma", 12, FontStyle.Regular)
        gr.DrawString("You have solved the puzzle", fnt, txtBrush, 20, 125)
        picGrid.Image = bm
        Timer.Enabled = False
        modified = False
        paused = True
        busySolvingPuzzle = False
        ShowInfoPanel()
    End Sub

    ''' <summary>
    ''' Returns True without asking when nothing changed; otherwise only Yes allows it, and No or
    ''' Cancel both keep the current puzzle.
    ''' </summary>
    Private Function OKToStartNew() As Boolean 'Checks if puzzle being solved has been modified or not
        If Not modified Then Return True
        Dim i As MsgBoxResult
        i = MsgBox("OK To End Existing Puzzle?", MsgBoxStyle.YesNoCancel)
        If i = MsgBoxResult.Yes Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Tests the entered givens by solving them. On success every solved value becomes the cell's
    ''' answer, the puzzle number is 0 and the clock starts with a penalty of 1000, keeping the time
    ''' out of the statistics. Either way ClearDerivedCells then removes the solver's cells and the
    ''' grid is repainted.
    ''' </summary>
    Private Sub ValidateInputPuzzle()
        Dim alwaysTime As Boolean = True
        Dim i As MsgBoxResult = MsgBox("Finished Entering Puzzle?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question)

        If i <> MsgBoxResult.Yes Then Exit Sub
        Sud.SolveKnown()
        ' Logic is tried first, and guessing only if cells remain. All 81 cells known and a valid
        ' grid means the entered puzzle has a solution.
        If Sud.KnownCells < 81 Then Sud.SolveWithGuess()
        If Sud.KnownCells = 81 AndAlso Sud.CheckSolution Then
            HighlightCell(currCell, True)
            MsgBox("Puzzle has been validated! Ready to solve", MsgBoxStyle.Information)
            busyInputtingPuzzle = False
            busySolvingPuzzle = True
            labMessage.Text = ""
            Dim x, y As Short
            For x = 1 To 9
                For y = 1 To 9
                    Sud(x, y).Ans = Sud(x, y).Value
                Next
            Next
            puzzleNo = 0 'No puzzle no for manually input puzzles
            labPuzNo.Text = "Puzzle #" & puzzleNo.ToString
            ShowInputPanel()
            If alwaysTime Or timePuzzle Then
                startTime = Now
                Timer.Interval = 10000
                Timer.Enabled = True
            End If
            penaltyTime = 1000
        Else
            MsgBox("Puzzle does not appear to be valid", MsgBoxStyle.Exclamation)
        End If
        Sud.ClearDerivedCells()
        PaintGrid()
    End Sub

    Private Sub PaintSplashScreen()
        Dim i As Short
        Dim penBlue As New Pen(Color.LightSteelBlue)
        Dim penThickBlue As New Pen(Color.SteelBlue)
        Dim penGray As New Pen(Color.Gray)
        Dim txtBrush As New SolidBrush(Color.SteelBlue)

        bm = New Bitmap(picGrid.Width, picGrid.Height)
        gr = Graphics.FromImage(bm)
        gr.FillRectangle(New SolidBrush(Color.AliceBlue), 0, 0, picGrid.Width, picGrid.Height)
        Dim fnt As New Font("Tahoma", 16, FontStyle.Bold)

        Dim s As String
        Dim x1 As Short = 7
        Dim y1 As Short = 70
        For i = 1 To 3
            gr.DrawLine(penBlue, x1, y1, x1 + 225, y1)
            y1 += 35
        Next
        gr.DrawLine(penGray, x1 + 2, 141, x1 + 225, 141)
        y1 = 70
        For i = 1 To 10
            If i = 4 Or i = 7 Then
                gr.DrawLine(penThickBlue, x1, y1, x1, y1 + 70)
                gr.DrawLine(penThickBlue, x1 + 1, y1, x1 + 1, y1 + 70)
            Else
                gr.DrawLine(penBlue, x1, y1, x1, y1 + 70)
            End If
            x1 += 25
        Next
        gr.DrawLine(penGray, x1 - 24, y1 + 2, x1 - 24, y1 + 71)
        s = "POCKET"
        y1 = 75
        x1 = 12
        For i = 0 To 5
            gr.DrawString(s.Substring(i, 1), fnt, txtBrush, x1, y1)
            x1 += 25
        Next
        s = "SUDOKU"
        y1 = 110
        x1 = 87
        For i = 0 To 5
            gr.DrawString(s.Substring(i, 1), fnt, txtBrush, x1, y1)
            x1 += 25
        Next
        fnt = New Font("Tahoma", 9, FontStyle.Regular)
        s = "Release " & RELEASE
        gr.DrawString(s, fnt, txtBrush, 80, 200)
        gr.DrawString("Copyright 2005 GALDEVIO Software", fnt, txtBrush, 40, 215)
        picGrid.Image = bm
        ' The message area is blanked and inSplashScreen set, which keeps grid taps, pausing and
        ' skin painting away from the splash.
        ShowNone()
        inSplashScreen = True
    End Sub

    ''' <summary>
    ''' Splits elapsed seconds into hours, minutes and seconds: 3725 seconds gives 62 minutes and 5
    ''' seconds, then 1 hour and 2 minutes, shown as 01:02: and 05. The clock label is written only
    ''' when its text changes.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        If busyGeneratingPuzzle Then
            labMessage.Text = labMessage.Text & "."
            Application.DoEvents()
            Exit Sub
        End If
        Dim hold As Date = Now
        Dim sec As Long
        Dim min As Long
        Dim hours As Short
        Dim s As String
        sec = DateDiff(DateInterval.Second, startTime, Now)
        min = CType(Int(sec / 60), Long)
        sec = CType(sec Mod 60, Long)
        hours = CType(Int(min / 60), Short)
        min = CType(min Mod 60, Long)
        labSeconds.Text = sec.ToString("00")
        s = hours.ToString("00") & ":" & min.ToString("00") & ":"
        If s <> labClock.Text Then labClock.Text = s
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds the number panel as ten 24-pixel slots: digits 1 to 9 as skin images or text, and
    ''' toolbar image 5 as the eraser in slot 10, drawn with a fixed colour key that makes that
    ''' colour transparent. The bitmap takes picInput's current size.
    ''' </summary>
    Private Sub CreateInputPanel()
        Dim borderPen As New Pen(Color.Black)
        Dim num As Short
        Dim x As Short = 0
        Dim [char] As Char
        Dim rect As Rectangle
        Dim inputPanelSkin As SkinInputPanel = Skin.Canvas.InputPanel
        Dim txtBrush As New SolidBrush(inputPanelSkin.ForeColor)

        bmInput = New Bitmap(picInput.Width, picInput.Height)
        grInput = Graphics.FromImage(bmInput)
        grInput.Clear(inputPanelSkin.BackColor)
        Dim attribs As New ImageAttributes
        attribs.SetColorKey(Color.FromArgb(255, 250, 255), Color.FromArgb(255, 250, 255))
        For num = 1 To 10
            If inputPanelSkin.DrawBorder Then grInput.DrawRectangle(borderPen, x, 0, 24, 27)
            rect = New Rectangle(x + 4, 6, 16, 16)
            If inputPanelSkin.UseImages Then
                If num < 10 Then
                    Dim s As Short = CType(cellSkin.NumberImages(num - 1).Image.Height, Short)
                    grInput.DrawImage(cellSkin.NumberImages(num - 1).Image, rect, 0, 0, s, s, GraphicsUnit.Pixel, imgAttribs)
                Else
                    grInput.DrawImage(imgTools.Images(5), rect, 0, 0, 16, 16, GraphicsUnit.Pixel, attribs)
                End If
            Else
                If num < 10 Then
                    [char] = CType(num.ToString, Char)
                    grInput.DrawString([char], inputPanelSkin.Font, txtBrush, x + 9, 6)
                Else
                    grInput.DrawImage(imgTools.Images(5), rect, 0, 0, 16, 16, GraphicsUnit.Pixel, attribs)
                End If
            End If
            x += 24
        Next
        ' The new bitmap has no frame yet, so the active number is framed again.
        If activeNumberMode Then SetNewActiveNumber(activeNumber)
        picInput.Image = bmInput
    End Sub

#End Region

#Region "File functions"

    ''' <summary>
    ''' Lists each .skn file in the Skins folder by its name without extension, then a separator and
    ''' the Classic skin editor item. A missing folder ends the application.
    ''' </summary>
    Private Sub PopulateSkinsMenu()
        mnuSkins.MenuItems.Clear()
        Try
            Dim skinDir As New IO.DirectoryInfo(appPath & "\Skins")
            Dim files() As IO.FileInfo = skinDir.GetFiles
            Dim item As MenuItem
            Dim ext As String
            For Each file As System.IO.FileInfo In files
                ext = file.Extension
                If ext.ToLower = ".skn" Then
                    item = New MenuItem
                    ' Replace removes every occurrence of the extension text, matched
                    ' case-sensitively.
                    item.Text = file.Name.Replace(ext, "")
                    AddHandler item.Click, AddressOf MenuSkinClick
                    mnuSkins.MenuItems.Add(item)
                End If
            Next
            item = New MenuItem
            item.Text = "-"
            mnuSkins.MenuItems.Add(item)
            item = New MenuItem
            item.Text = "Edit 'Classic' Skin ..."
            AddHandler item.Click, AddressOf MenuDefineSkinClick
            mnuSkins.MenuItems.Add(item)
        Catch e As Exception
            MsgBox("Error: No skins found", MsgBoxStyle.Critical)
            Application.Exit()
        End Try
    End Sub

#End Region

#Region "Preferences"

    ''' <summary>
    ''' Without Prefs.xml the defaults stay and Classic is applied. Number mode read from the file
    ''' also sets the active number to 0 (eraser) or -1. If loading fails, or the named skin never
    ''' set cellSkin, Classic is applied as a fallback.
    ''' </summary>
    Private Sub LoadPreferences()
        Dim fileName As String = appPath & "\Prefs.xml"
        Dim s As String = ""
        Try
            If System.IO.File.Exists(fileName) Then 'Use defaults if no preferences saved yet
                prefsDoc.XmlResolver = Nothing
                prefsDoc.Load(fileName)
                activeNumberMode = ToBool(XMLFunctions.GetNodeText(prefsDoc.DocumentElement, "ActiveNumber"))
                mnuNumberMode.Checked = activeNumberMode
                mnuCellMode.Checked = Not activeNumberMode
                tbInp.Pushed = activeNumberMode
                If activeNumberMode Then
                    activeNumber = 0
                Else
                    activeNumber = -1
                End If
                mnuAutoSave.Checked = ToBool(XMLFunctions.GetNodeText(prefsDoc.DocumentElement, "AutoSave"))
                s = XMLFunctions.GetNodeText(prefsDoc.DocumentElement, "Skin")
            End If
            If s = "" Then s = "Classic"
            ApplySkin(s)
        Catch ex As Exception
            ' A malformed file keeps the defaults; the Classic skin is applied below.
        End Try
        If cellSkin Is Nothing Then ApplySkin("Classic")
    End Sub

    ''' <summary>
    ''' Booleans are written as True or False, which ToBool reads back case-insensitively. With no
    ''' skin the Skin element is left out, so the next load falls back to Classic. Write errors are
    ''' ignored.
    ''' </summary>
    Private Sub SavePreferences()
        Dim fileName As String = appPath & "\Prefs.xml"
        Dim s As String = "<SudokuPrefs>"
        s &= "<ActiveNumber>" & activeNumberMode.ToString & "</ActiveNumber>"
        s &= "<AutoSave>" & mnuAutoSave.Checked.ToString & "</AutoSave>"
        If Not Skin Is Nothing Then s &= "<Skin>" & Skin.Name & "</Skin>"
        s &= "</SudokuPrefs>"
        Dim e As Exception
        Try
            prefsDoc.InnerXml = s
            prefsDoc.Save(fileName)
        Catch e
            'Ignore error
        End Try
    End Sub

    ''' <summary>
    ''' Anything other than a case-insensitive "true", including an empty string, gives False.
    ''' </summary>
    Private Function ToBool(ByVal flag As String) As Boolean
        Return (flag.ToLower = "true")
    End Function

#End Region

#Region "Statistics"

    ''' <summary>
    ''' Draws a table over the grid bitmap, one row per Stat element 40 pixels apart below the
    ''' headings, with times from FormatTime; needRefresh makes the next tap repaint the puzzle. A
    ''' missing or unreadable file shows a message instead.
    ''' </summary>
    Private Sub ShowStats()
        Dim txtBrush As SolidBrush
        Dim fileName As String
        Dim fnt As Font
        Dim attrib As XmlElement
        Dim statDoc As New XmlDocument
        statDoc.XmlResolver = Nothing
        fileName = appPath & "\Stats.xml"
        If Not System.IO.File.Exists(fileName) Then
            MsgBox("No statistics accumulated yet", MsgBoxStyle.Information)
            Exit Sub
        End If
        Try
            statDoc.Load(fileName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        fnt = New Font("Arial", 10, FontStyle.Bold)
        gr.Clear(Color.AliceBlue)
        txtBrush = New SolidBrush(Color.MidnightBlue)
        Dim y As Short = 30
        gr.DrawString("Level", fnt, txtBrush, 8, y)
        gr.DrawString("Play", fnt, txtBrush, 82, y)
        gr.DrawString("Ave", fnt, txtBrush, 132, y)
        gr.DrawString("Best", fnt, txtBrush, 192, y)
        gr.DrawString("Time", fnt, txtBrush, 132, y + 15)
        gr.DrawString("Time", fnt, txtBrush, 192, y + 15)

        fnt = New Font("Arial", 10, FontStyle.Regular)
        For Each attrib In statDoc.DocumentElement.ChildNodes
            y += 40
            gr.DrawString(XMLFunctions.GetAttrib(attrib, "level"), fnt, txtBrush, 8, y)
            gr.DrawString(XMLFunctions.GetNumAttrib(attrib, "played").ToString("00"), fnt, txtBrush, 92, y)
            gr.DrawString(FormatTime(XMLFunctions.GetNumAttrib(attrib, "averagetime")), fnt, txtBrush, 120, y)
            gr.DrawString(FormatTime(XMLFunctions.GetNumAttrib(attrib, "besttime")), fnt, txtBrush, 180, y)
        Next
        picGrid.Image = bm
        ShowNone()
        needRefresh = True
    End Sub

    ''' <summary>
    ''' Adds the finished game to the Stat element whose level attribute equals Sud.Difficulty's
    ''' name; if none matches, nothing is saved.
    ''' </summary>
    Private Sub UpdateStats()
        If penaltyTime > 900 Then Exit Sub 'Something wrong - not recording this time

        Dim statDoc As New XmlDocument
        statDoc.XmlResolver = Nothing
        Dim timeScore As Long
        Dim fileName As String
        timeScore = DateDiff(DateInterval.Second, startTime, Now)
        fileName = appPath & "\Stats.xml"
        Try
            statDoc.Load(fileName)
        Catch ex As Exception
            'Stats file does not exist - create it
            Dim s As String = "<SudokuStats>"
            ' A missing or unreadable file is replaced by one empty Stat element per level from
            ' Beginner to Supreme.
            For i As Sudoku.level = Sudoku.level.Beginner To Sudoku.level.Supreme
                s &= vbCrLf & "  <Stat level=" & DQ & i.ToString & DQ & "/>"
            Next
            s &= vbCrLf & "</SudokuStats>"
            Try
                statDoc.LoadXml(s)
            Catch ex2 As Exception
                MsgBox("Error updating statistics", MsgBoxStyle.Exclamation)
                Exit Sub
            End Try
        End Try
        For Each attrib As XmlElement In statDoc.DocumentElement.ChildNodes
            If attrib.GetAttribute("level") = Sud.Difficulty.ToString Then
                Dim played As Short = XMLFunctions.GetNumAttrib(attrib, "played")
                Dim avgeTime As Integer = XMLFunctions.GetNumAttrib(attrib, "averagetime")
                Dim bestTime As Integer = XMLFunctions.GetNumAttrib(attrib, "besttime")
                ' The penalty is added before comparing. The best time is replaced when lower or
                ' still 0, and the running average is recomputed: 4 games averaging 300 plus a
                ' 400-second game give Int((300*4 + 400)/5) = 320.
                timeScore += penaltyTime
                If timeScore < bestTime Or bestTime = 0 Then attrib.SetAttribute("besttime", timeScore.ToString)
                avgeTime = CType(Int((avgeTime * played + timeScore) / (played + 1)), Integer)
                attrib.SetAttribute("averagetime", avgeTime.ToString)
                attrib.SetAttribute("played", (played + 1).ToString)
                statDoc.Save(fileName)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Formats seconds as hh:mm:ss, or under an hour as mm:ss after three spaces: 3725 gives
    ''' 01:02:05 and 125 gives "   02:05".
    ''' </summary>
    Private Function FormatTime(ByVal secs As Integer) As String
        Dim min, hr As Short
        min = CType(Int(secs / 60), Short)
        secs = secs Mod 60
        hr = CType(Int(min / 60), Short)
        min = CType(min Mod 60, Short)
        If hr = 0 Then
            Return "   " & min.ToString("00") & ":" & secs.ToString("00")
        End If
        Return hr.ToString("00") & ":" & min.ToString("00") & ":" & secs.ToString("00")
    End Function

#End Region

#Region "Registration"

    ''' <summary>
    ''' Runs only when TRIAL_VERSION is False. A stored key is checked against the device owner
    ''' name; with no stored key the user is asked for one. A failed check shows the error over the
    ''' grid and returns False, which makes Load disable the menu.
    ''' </summary>
    Private Function LicenceCheck() As Boolean
        Dim fileName As String = appPath & "\RegKey.txt"
        Dim regClass As New Licencing
        Dim key As String = regClass.ReadLicenceKey(fileName)
        If key.Length <> 0 Then
            Dim ownerName As String = GetOwnerName()
            If regClass.ValidKey(ownerName, key) Then
                Return True
            Else
                DisplayRegoError(ownerName, key)
                Return False
            End If
        Else
            Return InputLicence()
        End If
    End Function

    ''' <summary>
    ''' Blanks the grid and asks Licencing for a key for the owner name and key file; a valid key
    ''' hides the error label and restores the splash screen.
    ''' </summary>
    Private Function InputLicence() As Boolean
        Dim fileName As String = appPath & "\RegKey.txt"
        Dim regClass As New Licencing
        Dim ownerName As String = GetOwnerName()
        gr.Clear(Color.White)
        picGrid.Image = bm
        Dim key As String = regClass.InputLicenceKey(fileName, ownerName)
        If regClass.ValidKey(ownerName, key) Then
            MsgBox("Thank you for purchasing this program.", 64)
            labGridMess.Visible = False
            PaintSplashScreen()
            Return True
        Else 'Invalid key
            DisplayRegoError(ownerName, key)
            Return False
        End If
    End Function

    ''' <summary>
    ''' An empty owner name gets instructions to set one; otherwise the message quotes the rejected
    ''' key and the owner name it was checked against. The text appears in labGridMess over a
    ''' cleared grid.
    ''' </summary>
    Private Sub DisplayRegoError(ByVal id As String, ByVal key As String)
        Dim fnt As New Font("Tahoma", 9, FontStyle.Regular)
        Dim fnt2 As New Font("Tahoma", 9, FontStyle.Bold)
        Dim txtBrush As New SolidBrush(Color.Black)
        Dim mess As String
        If id.Length = 0 Then
            mess = "The registration works on the Owner Name in your Pocket PC and you do not appear to have entered one."
            mess &= vbCrLf & "Please enter a name as per your order."
        Else
            mess = key & " is an invalid registration key for the Owner Name " & DQ & id & DQ
            mess &= ". The registration works on the Owner Name as stored in this Pocket PC. "
            mess &= "Most likely you specified a different Owner Name on your order form."
            mess &= vbCrLf & vbCrLf & "Please contact the company you purchased from quoting the name "
            mess &= DQ & id & DQ & " to get a new key."
            mess &= vbCrLf & vbCrLf & "Sorry for the inconvenience."
        End If
        gr.Clear(Color.AliceBlue)
        picGrid.Image = bm
        labGridMess.Text = mess
        labGridMess.Visible = True
    End Sub

    ''' <summary>
    ''' Reads the Owner value under ControlPanel\Owner in the current user's registry hive; licence
    ''' keys are checked against this name.
    ''' </summary>
    Private Function GetOwnerName() As String
        Dim reg As New Registry
        Return reg.GetString(Registry.RootKey.CurrentUser, "ControlPanel\Owner", "Owner")
    End Function

    ''' <summary>
    ''' Appends the purchase sentence to mess and shows it in an information box (style 64).
    ''' </summary>
    Private Sub DisplayTrialMessage(ByVal mess As String)
        mess &= ". If you like the program, please purchase a copy at www.jalderio.com"
        MsgBox(mess, 64)
    End Sub

#End Region

End Class
End Namespace
