Namespace PocketSudoku
Partial Class frmSudoku
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents imgTools As System.Windows.Forms.ImageList
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents tbPen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPencil As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbUndo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCheck As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbInfo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbInp As System.Windows.Forms.ToolBarButton
    Friend WithEvents picGrid As System.Windows.Forms.PictureBox
    Friend WithEvents mnuRego As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents mnuSolveLogic As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolveAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClearPossib As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolveCheck As System.Windows.Forms.MenuItem
    Friend WithEvents panBottom As System.Windows.Forms.Panel
    Friend WithEvents labMessage As System.Windows.Forms.Label
    Friend WithEvents labPuzNo As System.Windows.Forms.Label
    Friend WithEvents labClock As System.Windows.Forms.Label
    Friend WithEvents picInput As System.Windows.Forms.PictureBox
    Friend WithEvents mnuPref As System.Windows.Forms.MenuItem
    Friend WithEvents labSeconds As System.Windows.Forms.Label
    Friend WithEvents mnuCellMode As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNumberMode As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolveClue As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAutoSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSkins As System.Windows.Forms.MenuItem
    Friend WithEvents labGridMess As System.Windows.Forms.Label
    Friend WithEvents mnuStats As System.Windows.Forms.MenuItem
    Friend WithEvents mnuQuickLoad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuQuickSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLoad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew0 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuManual As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInpNo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUndo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClearAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolve As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolveHint As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolveOne As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolvePossib1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSolvePossib2 As System.Windows.Forms.MenuItem

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSudoku))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuMain = New System.Windows.Forms.MenuItem
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuNew0 = New System.Windows.Forms.MenuItem
        Me.mnuNew1 = New System.Windows.Forms.MenuItem
        Me.mnuNew2 = New System.Windows.Forms.MenuItem
        Me.mnuNew3 = New System.Windows.Forms.MenuItem
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.mnuManual = New System.Windows.Forms.MenuItem
        Me.mnuInpNo = New System.Windows.Forms.MenuItem
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuLoad = New System.Windows.Forms.MenuItem
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.mnuSolve = New System.Windows.Forms.MenuItem
        Me.mnuSolveCheck = New System.Windows.Forms.MenuItem
        Me.mnuSolveHint = New System.Windows.Forms.MenuItem
        Me.mnuSolveClue = New System.Windows.Forms.MenuItem
        Me.mnuSolveOne = New System.Windows.Forms.MenuItem
        Me.mnuSolvePossib1 = New System.Windows.Forms.MenuItem
        Me.mnuSolvePossib2 = New System.Windows.Forms.MenuItem
        Me.mnuSolveLogic = New System.Windows.Forms.MenuItem
        Me.mnuSolveAll = New System.Windows.Forms.MenuItem
        Me.mnuEdit = New System.Windows.Forms.MenuItem
        Me.mnuUndo = New System.Windows.Forms.MenuItem
        Me.mnuClearPossib = New System.Windows.Forms.MenuItem
        Me.mnuClearAll = New System.Windows.Forms.MenuItem
        Me.mnuPref = New System.Windows.Forms.MenuItem
        Me.mnuCellMode = New System.Windows.Forms.MenuItem
        Me.mnuNumberMode = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuAutoSave = New System.Windows.Forms.MenuItem
        Me.mnuSkins = New System.Windows.Forms.MenuItem
        Me.mnuStats = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuContents = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuRego = New System.Windows.Forms.MenuItem
        Me.imgTools = New System.Windows.Forms.ImageList
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.tbPen = New System.Windows.Forms.ToolBarButton
        Me.tbPencil = New System.Windows.Forms.ToolBarButton
        Me.tbUndo = New System.Windows.Forms.ToolBarButton
        Me.tbCheck = New System.Windows.Forms.ToolBarButton
        Me.tbInfo = New System.Windows.Forms.ToolBarButton
        Me.tbInp = New System.Windows.Forms.ToolBarButton
        Me.ToolBar = New System.Windows.Forms.ToolBar
        Me.picGrid = New System.Windows.Forms.PictureBox
        Me.Timer = New System.Windows.Forms.Timer
        Me.panBottom = New System.Windows.Forms.Panel
        Me.picInput = New System.Windows.Forms.PictureBox
        Me.labPuzNo = New System.Windows.Forms.Label
        Me.labMessage = New System.Windows.Forms.Label
        Me.labClock = New System.Windows.Forms.Label
        Me.labSeconds = New System.Windows.Forms.Label
        Me.labGridMess = New System.Windows.Forms.Label
        Me.mnuQuickLoad = New System.Windows.Forms.MenuItem
        Me.mnuQuickSave = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuMain)
        Me.MainMenu1.MenuItems.Add(Me.mnuHelp)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuNew)
        Me.mnuMain.MenuItems.Add(Me.mnuFile)
        Me.mnuMain.MenuItems.Add(Me.mnuSolve)
        Me.mnuMain.MenuItems.Add(Me.mnuEdit)
        Me.mnuMain.MenuItems.Add(Me.mnuPref)
        Me.mnuMain.MenuItems.Add(Me.mnuSkins)
        Me.mnuMain.MenuItems.Add(Me.mnuStats)
        Me.mnuMain.MenuItems.Add(Me.MenuItem12)
        Me.mnuMain.MenuItems.Add(Me.mnuExit)
        Me.mnuMain.Text = "Menu"
        '
        'mnuNew
        '
        Me.mnuNew.MenuItems.Add(Me.mnuNew0)
        Me.mnuNew.MenuItems.Add(Me.mnuNew1)
        Me.mnuNew.MenuItems.Add(Me.mnuNew2)
        Me.mnuNew.MenuItems.Add(Me.mnuNew3)
        Me.mnuNew.MenuItems.Add(Me.MenuItem21)
        Me.mnuNew.MenuItems.Add(Me.mnuManual)
        Me.mnuNew.MenuItems.Add(Me.mnuInpNo)
        Me.mnuNew.Text = "New Puzzle"
        '
        'mnuNew0
        '
        Me.mnuNew0.Text = "Beginner"
        '
        'mnuNew1
        '
        Me.mnuNew1.Text = "Intermediate"
        '
        'mnuNew2
        '
        Me.mnuNew2.Text = "Advanced"
        '
        'mnuNew3
        '
        Me.mnuNew3.Text = "Supreme"
        '
        'MenuItem21
        '
        Me.MenuItem21.Text = "-"
        '
        'mnuManual
        '
        Me.mnuManual.Text = "Input Manually"
        '
        'mnuInpNo
        '
        Me.mnuInpNo.Text = "Input Puzzle #"
        '
        'mnuFile
        '
        Me.mnuFile.MenuItems.Add(Me.mnuQuickLoad)
        Me.mnuFile.MenuItems.Add(Me.mnuQuickSave)
        Me.mnuFile.MenuItems.Add(Me.MenuItem2)
        Me.mnuFile.MenuItems.Add(Me.mnuLoad)
        Me.mnuFile.MenuItems.Add(Me.mnuSave)
        Me.mnuFile.Text = "File"
        '
        'mnuLoad
        '
        Me.mnuLoad.Text = "Load Puzzle ..."
        '
        'mnuSave
        '
        Me.mnuSave.Enabled = False
        Me.mnuSave.Text = "Save Puzzle ..."
        '
        'mnuSolve
        '
        Me.mnuSolve.Enabled = False
        Me.mnuSolve.MenuItems.Add(Me.mnuSolveCheck)
        Me.mnuSolve.MenuItems.Add(Me.mnuSolveHint)
        Me.mnuSolve.MenuItems.Add(Me.mnuSolveClue)
        Me.mnuSolve.MenuItems.Add(Me.mnuSolveOne)
        Me.mnuSolve.MenuItems.Add(Me.mnuSolvePossib1)
        Me.mnuSolve.MenuItems.Add(Me.mnuSolvePossib2)
        Me.mnuSolve.MenuItems.Add(Me.mnuSolveLogic)
        Me.mnuSolve.MenuItems.Add(Me.mnuSolveAll)
        Me.mnuSolve.Text = "Solve"
        '
        'mnuSolveCheck
        '
        Me.mnuSolveCheck.Text = "Check My Input"
        '
        'mnuSolveHint
        '
        Me.mnuSolveHint.Text = "Hint"
        '
        'mnuSolveClue
        '
        Me.mnuSolveClue.Text = "Clue"
        '
        'mnuSolveOne
        '
        Me.mnuSolveOne.Text = "Solve One Cell"
        '
        'mnuSolvePossib1
        '
        Me.mnuSolvePossib1.Text = "Possibles Level 1"
        '
        'mnuSolvePossib2
        '
        Me.mnuSolvePossib2.Text = "Possibles Level 2"
        '
        'mnuSolveLogic
        '
        Me.mnuSolveLogic.Text = "Solve With Logic"
        '
        'mnuSolveAll
        '
        Me.mnuSolveAll.Text = "Solve With All"
        '
        'mnuEdit
        '
        Me.mnuEdit.Enabled = False
        Me.mnuEdit.MenuItems.Add(Me.mnuUndo)
        Me.mnuEdit.MenuItems.Add(Me.mnuClearPossib)
        Me.mnuEdit.MenuItems.Add(Me.mnuClearAll)
        Me.mnuEdit.Text = "Edit"
        '
        'mnuUndo
        '
        Me.mnuUndo.Text = "Undo"
        '
        'mnuClearPossib
        '
        Me.mnuClearPossib.Text = "Clear Possibles"
        '
        'mnuClearAll
        '
        Me.mnuClearAll.Text = "Clear All Input"
        '
        'mnuPref
        '
        Me.mnuPref.MenuItems.Add(Me.mnuCellMode)
        Me.mnuPref.MenuItems.Add(Me.mnuNumberMode)
        Me.mnuPref.MenuItems.Add(Me.MenuItem3)
        Me.mnuPref.MenuItems.Add(Me.mnuAutoSave)
        Me.mnuPref.Text = "Preferences"
        '
        'mnuCellMode
        '
        Me.mnuCellMode.Checked = True
        Me.mnuCellMode.Text = "Cell Select Mode"
        '
        'mnuNumberMode
        '
        Me.mnuNumberMode.Text = "Number Select Mode"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'mnuAutoSave
        '
        Me.mnuAutoSave.Text = "Auto Save / Load"
        '
        'mnuSkins
        '
        Me.mnuSkins.Text = "Skins"
        '
        'mnuStats
        '
        Me.mnuStats.Text = "Show Stats"
        '
        'MenuItem12
        '
        Me.MenuItem12.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'mnuHelp
        '
        Me.mnuHelp.MenuItems.Add(Me.mnuContents)
        Me.mnuHelp.MenuItems.Add(Me.mnuAbout)
        Me.mnuHelp.MenuItems.Add(Me.MenuItem1)
        Me.mnuHelp.MenuItems.Add(Me.mnuRego)
        Me.mnuHelp.Text = "Help"
        '
        'mnuContents
        '
        Me.mnuContents.Text = "Contents"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnuRego
        '
        Me.mnuRego.Text = "Enter Registration Key"
        '
        'imgTools
        '
        Me.imgTools.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        Me.imgTools.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.imgTools.ImageSize = New System.Drawing.Size(16, 16)
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.FileName = "Puzzle1"
        '
        'picGrid
        '
        Me.picGrid.Size = New System.Drawing.Size(240, 208)
        '
        'Timer
        '
        Me.Timer.Interval = 1000
        '
        'panBottom
        '
        Me.panBottom.Controls.Add(Me.picInput)
        Me.panBottom.Controls.Add(Me.labPuzNo)
        Me.panBottom.Controls.Add(Me.labMessage)
        Me.panBottom.Controls.Add(Me.labClock)
        Me.panBottom.Controls.Add(Me.labSeconds)
        Me.panBottom.Location = New System.Drawing.Point(0, 240)
        Me.panBottom.Size = New System.Drawing.Size(240, 30)
        '
        'picInput
        '
        Me.picInput.Location = New System.Drawing.Point(0, 15)
        Me.picInput.Size = New System.Drawing.Size(240, 29)
        Me.picInput.Visible = False
        '
        'labPuzNo
        '
        Me.labPuzNo.ForeColor = System.Drawing.Color.Gray
        Me.labPuzNo.Location = New System.Drawing.Point(5, 7)
        Me.labPuzNo.Size = New System.Drawing.Size(142, 16)
        Me.labPuzNo.Text = "Puzzle #"
        '
        'labMessage
        '
        Me.labMessage.Location = New System.Drawing.Point(2, 0)
        Me.labMessage.Size = New System.Drawing.Size(237, 30)
        '
        'labClock
        '
        Me.labClock.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular)
        Me.labClock.ForeColor = System.Drawing.Color.Gray
        Me.labClock.Location = New System.Drawing.Point(166, 5)
        Me.labClock.Size = New System.Drawing.Size(50, 20)
        Me.labClock.Text = "0:0:"
        Me.labClock.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'labSeconds
        '
        Me.labSeconds.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular)
        Me.labSeconds.ForeColor = System.Drawing.Color.Gray
        Me.labSeconds.Location = New System.Drawing.Point(215, 5)
        Me.labSeconds.Size = New System.Drawing.Size(20, 20)
        Me.labSeconds.Text = "00"
        '
        'labGridMess
        '
        Me.labGridMess.Location = New System.Drawing.Point(16, 16)
        Me.labGridMess.Size = New System.Drawing.Size(208, 192)
        Me.labGridMess.Visible = False
        '
        'mnuQuickLoad
        '
        Me.mnuQuickLoad.Text = "Quick Load"
        '
        'mnuQuickSave
        '
        Me.mnuQuickSave.Text = "Quick Save"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'frmSudoku
        '
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(240, 298)
        Me.KeyPreview = True
        Me.ToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.labGridMess)
        Me.Controls.Add(Me.panBottom)
        Me.Controls.Add(Me.picGrid)
        Me.Controls.Add(Me.ToolBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "Pocket Sudoku"

    End Sub

End Class
End Namespace
