/*
 * Runs a Sudoku game window: it draws the current Board through a back buffer, turns taps and long
 * presses on the grid into number entries, pencil-mark toggles or cell colouring, and drives
 * solving, hints, files, undo/redo and settings from menus and a toolbar. A background thread
 * builds the next puzzle into nextBoard from the menu check marks while the player works, and New
 * swaps it in and starts another. Commands that change the board first snapshot it with
 * PushToUndo. Drawing relies on GridCache and pencilImageCache, which must be reset whenever grid
 * size, shape, cell size or the board changes. ClearType is switched on and off around activation,
 * deactivation and closing according to Settings.
 */
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Collections.Generic;
using System;
using System.Reflection;
using System.Threading;

namespace PocketSudoku
{
	public class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// The game in play. It is replaced by new games, undo and redo, so code must not keep an
		/// older reference to it.
		/// </summary>
		private Board Board = new Board();
		/// <summary>
		/// Filled by the generator thread. It is read only after NewBoardReady is true, and
		/// UseGenerated clones it so play never shares the thread's object.
		/// </summary>
		private Board nextBoard = new Board();
		/// <summary>
		/// Set false when generation starts and true only after Generate has finished, so New and
		/// closing never use a half-built puzzle.
		/// </summary>
		private bool NewBoardReady;
		/// <summary>
		/// Colour 1 to 4 that a tap paints in colour mode; it matches tbColour1 to tbColour4 and
		/// the four fill colours in DrawGrid.
		/// </summary>
		private byte CurrentColour = 1;
		/// <summary>
		/// Hint on display; while set and colour mode is off, DrawGrid paints its highlights in
		/// place of the player's cell colours.
		/// </summary>
		private Hint CurrentHint = null;
		/// <summary>
		/// Off-screen bitmap the size of pictureBox1; dropped on resize so the next paint rebuilds
		/// it at the new size.
		/// </summary>
		private Bitmap backBuffer = null;
		/// <summary>
		/// Grid lines, sector borders and diagonals drawn once and reused; set to null whenever the
		/// size, shape or board changes so DrawGrid rebuilds it.
		/// </summary>
		private Bitmap GridCache = null;
		/// <summary>
		/// While true the board is hidden, the clock is stopped and the next tap on the grid only
		/// unpauses.
		/// </summary>
		private bool Paused;

		/// <summary>
		/// Numbers highlighted on the board. Tap entry and long-press actions need exactly one; a
		/// hint can put several in.
		/// </summary>
		private List<Byte> SelectedNumbers;

		/// <summary>
		/// When true, taps colour cells instead of entering numbers, and long presses are ignored.
		/// </summary>
		private bool ColoursEnabled;

		#region Designer Variables

		/// <summary>
		/// Set just before this form opens one of its own dialogs, so frmMain_Deactivate leaves
		/// ClearType alone; that handler resets it to false.
		/// </summary>
		protected bool IsInternalDeactivate;
		private System.Windows.Forms.OpenFileDialog openFileDialog;
		private System.Windows.Forms.Timer clearTimer;
		/// <summary>
		/// True once the long-press timer has fired for the current press, so the release that
		/// follows does not also enter a number.
		/// </summary>
		private bool m_bCleared;
		/// <summary>
		/// Column and row under the last press, kept for SecondMouseAction when the timer fires.
		/// </summary>
		private byte m_iColumn;
		private byte m_iRow;
		private System.Windows.Forms.SaveFileDialog saveFileDialog;
		/// <summary>
		/// Generator thread; StartGenerating aborts and replaces it.
		/// </summary>
		private System.Threading.Thread threadGenerate;
		/// <summary>
		/// Undo holds snapshots of earlier states and Redo those undone since the last new action;
		/// UseSettings caps both at Settings.UndoDepth.
		/// </summary>
		private UndoStack Undo = new UndoStack();
		private UndoStack Redo = new UndoStack();
		private System.ComponentModel.IContainer components;

        #endregion

		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem fileOpen;
		private System.Windows.Forms.MenuItem fileSave;
		private System.Windows.Forms.MenuItem filePrefs;
		private System.Windows.Forms.MenuItem fileStatistics;
		private System.Windows.Forms.MenuItem fileQuit;
		private System.Windows.Forms.MenuItem menuGame;
		private System.Windows.Forms.MenuItem menuLevel;
		private System.Windows.Forms.MenuItem gameLevel_VE;
		private System.Windows.Forms.MenuItem gameLevel_E;
		private System.Windows.Forms.MenuItem gameLevel_M;
		private System.Windows.Forms.MenuItem gameLevel_H;
		private System.Windows.Forms.MenuItem gameLevel_VH;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem gameClear;
		private System.Windows.Forms.MenuItem gameNew;
		private System.Windows.Forms.MenuItem gameSetOriginal;
		private System.Windows.Forms.MenuItem gameRestart;
		private System.Windows.Forms.MenuItem gamePause;
		private System.Windows.Forms.MenuItem gameSolve;
		private System.Windows.Forms.MenuItem gameSolveIntelligent;
		private System.Windows.Forms.MenuItem gameSolveBrute;
		private System.Windows.Forms.MenuItem gamePencilMarks;
		private System.Windows.Forms.MenuItem gameUndoStart;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton tbUndo;
		private System.Windows.Forms.ToolBarButton tbRedo;
		private System.Windows.Forms.ImageList imgsToolbar;
		private System.Windows.Forms.MenuItem gameHint;
		private System.Windows.Forms.ToolBarButton tbHint;
		private System.Windows.Forms.MenuItem gameSolveCheck;
		private System.Windows.Forms.ContextMenu menuDraw;
		private System.Windows.Forms.MenuItem menuDrawClear;
		private System.Windows.Forms.Timer timerTime;
		private System.Windows.Forms.MenuItem fileOpen1;
		private System.Windows.Forms.MenuItem fileOpen2;
		private System.Windows.Forms.MenuItem fileOpen3;
		private System.Windows.Forms.MenuItem fileOpen4;
		private System.Windows.Forms.MenuItem fileOpen5;
		private System.Windows.Forms.MenuItem menuItem7;
		private System.Windows.Forms.MenuItem fileOpenFile;
		private System.Windows.Forms.MenuItem fileSave1;
		private System.Windows.Forms.MenuItem fileSave2;
		private System.Windows.Forms.MenuItem fileSave3;
		private System.Windows.Forms.MenuItem fileSave4;
		private System.Windows.Forms.MenuItem fileSave5;
		private System.Windows.Forms.MenuItem menuItem14;
		private System.Windows.Forms.MenuItem fileSaveFile;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem gameSquiggly;
		private System.Windows.Forms.MenuItem menuGridSize;
		private System.Windows.Forms.MenuItem gridSize22;
		private System.Windows.Forms.MenuItem gridSize23;
		private System.Windows.Forms.MenuItem gridSize32;
		private System.Windows.Forms.MenuItem gridSize33;
		private System.Windows.Forms.MenuItem gridSize34;
		private System.Windows.Forms.MenuItem gridSize44;
		private System.Windows.Forms.MenuItem gridSize43;
		private System.Windows.Forms.MenuItem gameDiagonals;
		private System.Windows.Forms.MenuItem gamePencilMarksManual;
		private System.Windows.Forms.MenuItem gamePencilMarksSemiAutomatic;
		private System.Windows.Forms.MenuItem gamePencilMarksAutomatic;
		private System.Windows.Forms.MenuItem menuItem8;
		private System.Windows.Forms.MenuItem gamePencilMarksReset;
		private System.Windows.Forms.MenuItem gameVerticalSymmetry;
		private System.Windows.Forms.MenuItem gameHorizontalSymmetry;
		private PocketSudoku.SudokuPictureBox pictureBox1;
		private string AppPath = "";
        private Settings Settings;
        private XmlFile Language;
        private System.Windows.Forms.MenuItem gameLevel_EX;
		private ScrollingLabel lblStatus;
		private ScrollingLabel lblNumber;
        private ToolBarButton tbColours;
        private ToolBarButton tbColour1;
        private ToolBarButton tbColour2;
        private ToolBarButton tbColour3;
        private ToolBarButton tbColour4;
        private MenuItem menuHelp;
        private MenuItem helpAbout;
        private MenuItem helpHelp;
        /// <summary>
        /// Pencil-mark bitmaps indexed by mark-pattern hash and selected number, allocated lazily
        /// as [2^Dimension, Dimension + 1], for a 9-wide grid 512 by 10.
        /// </summary>
        private Bitmap[,] pencilImageCache;
        /// <summary>
        /// ClearType state captured when the form is built, before it changes anything, so later
        /// code only switches ClearType off if it was off at start.
        /// </summary>
        private bool m_bOriginalClearType = ClearType.IsEnabled();

		/// <summary>
		/// Builds the controls, reads settings and language, restores the last game from
		/// current.sud, then starts generating the next puzzle.
		/// </summary>
		public frmMain()
		{
            // If control setup throws NotSupportedException the form reports it, asks the
            // application to exit and returns before any other field is set up.
            try
            {
                //
                // Required for Windows Form Designer support
                //
                InitializeComponent();
            }
            catch (NotSupportedException) {
                System.Windows.Forms.MessageBox.Show("Sorry - your device is not supported.", "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1
                );
                Application.Exit();
                return;
            }

			SelectedNumbers = new List<byte>();

			// AppPath becomes the folder of the running module with a trailing backslash;
			// settings, languages, current.sud, the grid slots and statistics all live there.
			AppPath = System.Reflection.Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName;
			AppPath = Path.GetDirectoryName(AppPath) + "\\";

			// Load settings
			Settings = new Settings(AppPath + "pocketsudoku.xml");

            // Load only English so we can check ClearType
            if (Settings.ClearType == ClearTypeAction.Null) {
                // Only reached while the ClearType choice is still unset. Narrow screens load
                // English early so the CheckClearType dialog has text; wider ones are set to
                // LeaveDisabled without asking.
                if (this.Width < 400) { // They enabled clearType themselves, probably
                    Language = new XmlFile(AppPath + "Languages\\English.xml", "Language");
                    CheckClearType();
                }
                else {
                    Settings.ClearType = ClearTypeAction.LeaveDisabled;
                }
            }

            // Runs after the ClearType choice so it can apply it; it also replaces Language with
            // the configured language file.
            UseSettings();
			
			
			// Load statistics
			if (Board.LoadFromFile(AppPath + "current.sud"))
			{
				// Menu checks are synced to the restored board because the generator thread reads
				// them, so the puzzle StartGenerating builds below matches the loaded game's size,
				// level and options.
				gridSize22.Checked = (Board.SectorWidth == 2 & Board.SectorHeight == 2);
				gridSize23.Checked = (Board.SectorWidth == 2 & Board.SectorHeight == 3);
				gridSize32.Checked = (Board.SectorWidth == 3 & Board.SectorHeight == 2);
				gridSize33.Checked = (Board.SectorWidth == 3 & Board.SectorHeight == 3);
				gridSize34.Checked = (Board.SectorWidth == 3 & Board.SectorHeight == 4);
				gridSize43.Checked = (Board.SectorWidth == 4 & Board.SectorHeight == 3);
				gridSize44.Checked = (Board.SectorWidth == 4 & Board.SectorHeight == 4);

				gameLevel_VE.Checked = (Board.Difficulty == Difficulty.VeryEasy);
				gameLevel_E.Checked = (Board.Difficulty == Difficulty.Easy);
				gameLevel_M.Checked = (Board.Difficulty == Difficulty.Medium);
				gameLevel_H.Checked = (Board.Difficulty == Difficulty.Hard);
				gameLevel_VH.Checked = (Board.Difficulty == Difficulty.VeryHard);
				gameLevel_EX.Checked = (Board.Difficulty == Difficulty.Expert);
				

				gamePencilMarksAutomatic.Checked = (Board.PencilMarkMode == PencilMarkMode.Automatic);
				gamePencilMarksSemiAutomatic.Checked = (Board.PencilMarkMode == PencilMarkMode.SemiAutomatic);
				gamePencilMarksManual.Checked = (Board.PencilMarkMode == PencilMarkMode.Manual);

                gameDiagonals.Checked = Board.HasDiagonals;
                gameSquiggly.Checked = Board.Squiggly;
				gameVerticalSymmetry.Checked = Board.VerticalNumberSymmetry;
				gameHorizontalSymmetry.Checked = Board.HorizontalNumberSymmetry;

                GridCache = null;
				pictureBox1.Invalidate();
			}
			
			// Called after the menu sync for that reason; SetCurrentNumber(1) then fills the
			// number label for the first time.
			StartGenerating();
			SetCurrentNumber(1);
		}

        /// <summary>
        /// Copies translated strings onto the menu items and toolbar tooltips; the GridN and
        /// ColourN entries are format strings that receive the slot or colour number.
        /// </summary>
        private void UseLanguage() {
            menuFile.Text = Language["File"];
            fileOpen.Text = Language["FileOpen"];
            fileOpen1.Text = String.Format(Language["FileOpenGridN"], 1);
            fileOpen2.Text = String.Format(Language["FileOpenGridN"], 2);
            fileOpen3.Text = String.Format(Language["FileOpenGridN"], 3);
            fileOpen4.Text = String.Format(Language["FileOpenGridN"], 4);
            fileOpen5.Text = String.Format(Language["FileOpenGridN"], 5);
            fileOpenFile.Text = Language["FileOpenFile"];
            fileSave.Text = Language["FileSave"];
            fileSave1.Text = String.Format(Language["FileSaveGridN"], 1);
            fileSave2.Text = String.Format(Language["FileSaveGridN"], 2);
            fileSave3.Text = String.Format(Language["FileSaveGridN"], 3);
            fileSave4.Text = String.Format(Language["FileSaveGridN"], 4);
            fileSave5.Text = String.Format(Language["FileSaveGridN"], 5);
            fileSaveFile.Text = Language["FileSaveFile"];
            filePrefs.Text = Language["FilePreferences"];
            fileStatistics.Text = Language["FileStatistics"];
            fileQuit.Text = Language["FileQuit"];
            menuGame.Text = Language["Game"];
            gameNew.Text = Language["GameNew"];
            menuLevel.Text = Language["GameLevel"];
            gameLevel_VE.Text = Language["VeryEasy"];
            gameLevel_E.Text = Language["Easy"];
            gameLevel_M.Text = Language["Medium"];
            gameLevel_H.Text = Language["Hard"];
            gameLevel_VH.Text = Language["VeryHard"];
            gameLevel_EX.Text = Language["Expert"];
            gameDiagonals.Text = Language["GameDiagonals"];
            gameSquiggly.Text = Language["GameSquiggly"];
            menuGridSize.Text = Language["GameGridSize"];
            gameVerticalSymmetry.Text = Language["GameVerticalSymmetry"];
            gameHorizontalSymmetry.Text = Language["GameHorizontalSymmetry"];
            gamePencilMarks.Text = Language["GamePencilMarks"];
            gamePencilMarksManual.Text = Language["Manual"];
            gamePencilMarksSemiAutomatic.Text = Language["SemiAutomatic"];
            gamePencilMarksAutomatic.Text = Language["Automatic"];
            gamePencilMarksReset.Text = Language["GamePencilMarksReset"];
            gameSolve.Text = Language["GameSolve"];
            gameSolveCheck.Text = Language["GameSolveCheckProgress"];
            gameSolveIntelligent.Text = Language["GameSolveIntelligent"];
            gameSolveBrute.Text = Language["GameSolveBruteForce"];
            gameHint.Text = Language["GameHint"];
            gameRestart.Text = Language["GameRestart"];
            gameClear.Text = Language["GameClear"];
            gameSetOriginal.Text = Language["GameMakeStartingGrid"];
            gamePause.Text = Language["GamePause"];
            gameUndoStart.Text = Language["GameUndoToStart"];
            menuHelp.Text = Language["Help"];
            helpHelp.Text = Language["HelpHelp"];
            helpAbout.Text = Language["HelpAbout"];
            tbUndo.ToolTipText = Language["Undo"];
            tbRedo.ToolTipText = Language["Redo"];
            tbHint.ToolTipText = Language["GameHint"];
            tbColours.ToolTipText = Language["ColourSolving"];
            tbColour1.ToolTipText = String.Format(Language["ColourN"], 1);
            tbColour2.ToolTipText = String.Format(Language["ColourN"], 2);
            tbColour3.ToolTipText = String.Format(Language["ColourN"], 3);
            tbColour4.ToolTipText = String.Format(Language["ColourN"], 4);      
        }
		#region Drawing
		/// <summary>
		/// Centres text on (cx, cy) by measuring it and moving back half its size; a 20 by 10
		/// string at (50, 50) is drawn from (40, 45).
		/// </summary>
		private void TextCenter(String str, Graphics grph, Font fnt, Brush brsh, float cx, float cy)
		{
			SizeF sz = grph.MeasureString(str, fnt);
			float x = cx - sz.Width / 2;
			float y = cy - sz.Height / 2;

			grph.DrawString(str, fnt, brsh, x, y);
		}

        /// <summary>
        /// Paints one full frame in layers: white, then either hint highlights or cell colours,
        /// then the cached grid, then numbers or pencil marks. Every pen, brush and font made here
        /// is disposed at the end.
        /// </summary>
        private void DrawGrid(Graphics gfx)
        {
            Size pictureBoxSize = pictureBox1.ClientSize;
            int width = pictureBoxSize.Width;
            int height = pictureBox1.ClientSize.Height;
            float cells_width = (float)width / (float)Board.Width;
            float cells_height = (float)height / (float)Board.Height;

            Pen black = new Pen(Color.Black);
            Pen gray = new Pen(Color.LightGray, 2f);
            gray.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
            SolidBrush blackBrush = new SolidBrush(Color.Black);
            SolidBrush blueBrush = new SolidBrush(Color.FromArgb(30, 113, 184));
            SolidBrush redBrush = new SolidBrush(Color.Red);

            // Font size follows cell height scaled by 192 over the form's DPI scale. At 96 DPI a
            // 9-row grid 240 pixels high has cells about 26.7 high, so numbers get 26.7 * 2 / 3,
            // about 17.8, and pencil marks a third of that.
            float rCorrection = (192f / this.CurrentAutoScaleDimensions.Height);

            Font fnt = new Font("Arial", cells_height * rCorrection / 3f, FontStyle.Regular);
            Font fnt2 = new Font("Arial", cells_height * rCorrection / 3f, FontStyle.Bold);
            Font fnt3 = new Font("Courier", cells_height * rCorrection / 9f, FontStyle.Regular);
            Font fnt4 = new Font("Courier", cells_height * rCorrection / 9f, FontStyle.Bold);

            gfx.Clear(Color.White);

            // Highlight for hints
            if (CurrentHint != null && !ColoursEnabled)
            {
                // Exactly one of the two fill passes runs: hint highlights when a hint is shown
                // outside colour mode, otherwise the player's cell colours.
                foreach (Highlight highlight in CurrentHint.Highlights)
                {
                    Color c = highlight.Color;
                    Brush brush = new SolidBrush(c);

                    foreach (CellPosition cell in highlight.Cells)
                    {
                        gfx.FillRectangle(brush, (int)(cell.X * cells_width), (int)(cell.Y * cells_height), (int)cells_width, (int)cells_height);
                    }
                    brush.Dispose();
                }
            }

            // Draw the colours
            if (ColoursEnabled || CurrentHint == null)
            {
                for (byte i = 0; i < Board.Width; ++i)
                {
                    for (byte j = 0; j < Board.Height; ++j)
                    {
                        // Colour 0, or any value outside 1 to 4, stays Transparent and fills
                        // nothing.
                        Color c = Color.Transparent;
                        if (Board[i, j].Colour == 1)
                        {
                            c = Color.FromArgb(255, 178, 178);
                        }
                        else if (Board[i, j].Colour == 2)
                        {
                            c = Color.FromArgb(178, 178, 255);
                        }
                        else if (Board[i, j].Colour == 3)
                        {
                            c = Color.FromArgb(255, 255, 178);
                        }
                        else if (Board[i, j].Colour == 4)
                        {
                            c = Color.FromArgb(178, 255, 178);
                        }

                        if (c != Color.Transparent)
                        {
                            using (SolidBrush brush = new SolidBrush(c))
                                gfx.FillRectangle(brush, (int)(i * cells_width), (int)(j * cells_height), (int)cells_width, (int)cells_height);
                        }
                    }
                }
            }

            /////////////////////////////////////////////////
            // Prepare the grid cache if not ready

            if (GridCache == null)
            {
                // One pixel larger than the box so the diagonals ending at width and height stay
                // inside the bitmap.
                GridCache = new Bitmap(width + 1, height + 1);
                using (Graphics cacheGfx = Graphics.FromImage(GridCache))
                {
                    cacheGfx.Clear(Color.Transparent);
                    // First the normal grid
                    for (int i = 1; i < Board.Width; ++i)
                    {
                        // Only inner lines, starting at 1; the box edges are not drawn.
                        cacheGfx.DrawLine(black, (int)(i * cells_width), 0, (int)(i * cells_width), height);
                    }

                    for (int j = 1; j < Board.Height; ++j)
                    {
                        cacheGfx.DrawLine(black, 0, (int)(j * cells_height), width, (int)(j * cells_height));
                    }

                    // Now the sector boders
                    for (byte i = 0; i < Board.Width; ++i)
                    {
                        for (byte j = 0; j < Board.Height; ++j)
                        {
                            // A 3-pixel bar is drawn wherever two neighbouring cells lie in
                            // different sectors, so irregular sectors get their outline too. The
                            // last column and row are skipped because they have no right or lower
                            // neighbour.
                            if (i != Board.Width - 1 && Board[i, j].Sector != Board[i + 1, j].Sector)
                            {
                                cacheGfx.FillRectangle(blackBrush, (int)((i + 1) * cells_width) - 1, (int)(j * cells_height) - 1, 3, (int)cells_height + 2);
                            }

                            if (j != Board.Height - 1 && Board[i, j].Sector != Board[i, j + 1].Sector)
                            {
                                cacheGfx.FillRectangle(blackBrush, (int)(i * cells_width) - 1, (int)((j + 1) * cells_height) - 1, (int)cells_width + 2, 3);
                            }
                        }
                    }

                    if (Board.HasDiagonals)
                    {
                        cacheGfx.DrawLine(gray, 0, 0, width, height);
                        cacheGfx.DrawLine(gray, width, 0, 0, height);
                    }
                }
            }

            /////////////////////////////////////////////////
            // Put in the cache

            ImageAttributes transparentEdgesAttribute = new ImageAttributes();
            // Pixels left Transparent in the cache are keyed out, so the colour and highlight
            // fills beneath stay visible.
            transparentEdgesAttribute.SetColorKey(Color.Transparent, Color.Transparent);
            // Makes sure there are no white borders
            gfx.DrawImage(GridCache, new Rectangle(0, 0, GridCache.Width, GridCache.Height), 0, 0, GridCache.Width, GridCache.Height, GraphicsUnit.Pixel, transparentEdgesAttribute);

            /////////////////////////////////////////////////
            // Draw numbers / pencil marks

            for (byte i = 0; i < Board.Width; ++i)
            {
                for (byte j = 0; j < Board.Height; ++j)
                {
                    int n = Board[i, j].Number;

                    if (n != 0)
                    {
                        if (Board[i, j].Starting)
                        {
                            // Starting numbers are bold, entered ones regular, and any cell
                            // holding the current number is drawn in blue.
                            TextCenter(n.ToString(), gfx, fnt2, (n == GetCurrentNumber()) ? blueBrush : blackBrush, (float)((i + 0.5) * cells_width), (float)((j + 0.5) * cells_height));
                        }
                        else
                        {
                            TextCenter(n.ToString(), gfx, fnt, (n == GetCurrentNumber()) ? blueBrush : blackBrush, (float)((i + 0.5) * cells_width), (float)((j + 0.5) * cells_height));
                        }
                    }
                    else // Draw pencil marks
                    {
                        // The pencil image is one pixel smaller than the cell and placed one pixel
                        // down, so it does not cover the grid lines.
                        Bitmap image = GetPencilImage(i, j, cells_width - 1, cells_height - 1, fnt3, fnt4, blackBrush, redBrush);


                        // Draw the cached image of pencil marks
                        gfx.DrawImage(image, new Rectangle((int)(i * cells_width), (int)(j * cells_height) + 1, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, transparentEdgesAttribute);
                        // only the images of one selected number are kept in the cache
                        if (SelectedNumbers.Count != 1) image.Dispose();
                    }
                }
            }

            // The grid lines stay in GridCache; only this call's drawing objects are released
            // here.
            black.Dispose(); gray.Dispose();
            blackBrush.Dispose(); blueBrush.Dispose(); redBrush.Dispose();
            fnt.Dispose(); fnt2.Dispose(); fnt3.Dispose(); fnt4.Dispose();
            transparentEdgesAttribute.Dispose();
        }

        /// <summary>
        /// With exactly one selected number it returns a shared cached bitmap that the caller must
        /// not dispose; otherwise it draws a fresh bitmap that the caller owns and disposes.
        /// </summary>
        private Bitmap GetPencilImage(byte i, byte j, float cellSideX, float cellSideY, Font fontPencil, Font fontPencilBold, SolidBrush brushBlack, SolidBrush brushPencil)
        {
            if (pencilImageCache == null)
            {
                // Sized from the current Dimension, so the cache must be nulled whenever the grid
                // size changes.
                pencilImageCache = new Bitmap[(int)Math.Pow(2, Board.Dimension), Board.Dimension + 1];
            }

            bool[] pencilMarks = Board[i, j].PencilMarks.Get();

            if (SelectedNumbers.Count == 1)
            {
                byte n = SelectedNumbers[0];

                // Packs the marks into bits with the first mark highest; on a 9-wide grid with
                // only 1 and 9 marked, hash = 256 + 1 = 257.
                int hash = 0;
                for (int k = 0; k < pencilMarks.Length; k++)
                {
                    hash = (hash << 1) + (pencilMarks[k] ? 1 : 0);
                }

                // The key holds the mark pattern and the selected number but not the cell size,
                // which is why resize, new games and loads null the cache.
                if (pencilImageCache[hash, n] == null)
                {
                    Bitmap bmp = new Bitmap((int)cellSideX, (int)cellSideY);
                    // Mark k goes in column k % sX and row k / sX, centred at 0.2 plus its
                    // fraction of the cell. On a 3 by 3 grid mark 5 (k = 4) sits in column 1, row
                    // 1, at 0.53 of the cell width.
                    int sX = Board.SectorHeight, sY = Board.SectorWidth;
                    using (Graphics cacheGfx = Graphics.FromImage(bmp))
                    {
                        cacheGfx.Clear(Color.Transparent);
                        for (int k = 0; k < pencilMarks.Length; k++)
                        {
                            if (pencilMarks[k])
                            {
                                TextCenter((k + 1).ToString(), cacheGfx, ((k + 1) == GetCurrentNumber()) ? fontPencilBold : fontPencil,
                                    (k + 1 != GetCurrentNumber()) ? brushBlack : brushPencil,
                                    (float)((0.2 + (float)(k % sX) / (float)(sX)) * cellSideX),
                                    (float)((0.2 + (float)(k / sX) / (float)(sY)) * cellSideY));
                            }
                        }
                    }
                    pencilImageCache[hash, n] = bmp;
                }
                return pencilImageCache[hash, n];
            }
            else
            {
                // With several numbers selected, each selected mark is bold in the pencil colour,
                // so all hint numbers stand out at once.
                Bitmap bmp = new Bitmap((int)cellSideX, (int)cellSideY);
                int sX = Board.SectorHeight, sY = Board.SectorWidth;
                using (Graphics cacheGfx = Graphics.FromImage(bmp))
                {
                    cacheGfx.Clear(Color.Transparent);
                    for (int k = 0; k < pencilMarks.Length; k++)
                    {
                        if (pencilMarks[k])
                        {
                            if (SelectedNumbers.Contains((byte)(k+1)))
                            {
                                TextCenter((k + 1).ToString(), cacheGfx, fontPencilBold, brushPencil,
                                    (float)((0.2 + (float)(k % sX) / (float)(sX)) * cellSideX),
                                    (float)((0.2 + (float)(k / sX) / (float)(sY)) * cellSideY));
                            }
                            else
                            {
                                TextCenter((k + 1).ToString(), cacheGfx, fontPencil, brushBlack,
                                    (float)((0.2 + (float)(k % sX) / (float)(sX)) * cellSideX),
                                    (float)((0.2 + (float)(k / sX) / (float)(sY)) * cellSideY));
                            }
                        }
                    }
                }
                return bmp;
            }
        }
        #endregion

        /// <summary>
        /// Draws into the back buffer and copies it to the screen in one call. When paused, only
        /// the translated "Paused" text is shown, so the puzzle stays hidden.
        /// </summary>
        private void pictureBox1_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            if (backBuffer == null)
            {
                backBuffer = new Bitmap(pictureBox1.ClientSize.Width, pictureBox1.ClientSize.Height);
            }
            Graphics bfgfx = Graphics.FromImage(backBuffer);

            if (Paused)
            {
                using (SolidBrush white = new SolidBrush(Color.White), black = new SolidBrush(Color.Black))
                using (Font font = new Font("Arial", pictureBox1.ClientSize.Width / 10, FontStyle.Bold))
                {
                    bfgfx.FillRectangle(white, pictureBox1.ClientRectangle);
                    TextCenter(Language["Paused"], bfgfx, font, black,
                        pictureBox1.ClientSize.Width / 2, pictureBox1.ClientSize.Height / 2);
                }
            }
            else
            {
                DrawGrid(bfgfx);
            }
            bfgfx.Dispose();

            e.Graphics.DrawImage(backBuffer, 0, 0);
        }

		/// <summary>
		/// First selected number, or 0 when none is selected.
		/// </summary>
		private int GetCurrentNumber()
		{
			if (SelectedNumbers.Count == 0)
			{
				return 0;
			}
			return SelectedNumbers[0];
		}

		/// <summary>
		/// Replaces the whole selection with one number, then repaints and updates the label.
		/// Values are cast to byte.
		/// </summary>
		private void SetCurrentNumber(int Value)
		{
			SelectedNumbers.Clear();
			SelectedNumbers.Add((byte)Value);
			pictureBox1.Invalidate();
			ShowSelectedNumbers();
		}

		/// <summary>
		/// Rebuilds the label as a comma list, for example "3, 7" after a hint selects two numbers.
		/// </summary>
		private void ShowSelectedNumbers()
		{
			lblNumber.Text = "";
			foreach (byte n in SelectedNumbers)
			{
				if (lblNumber.Text != "")
				{
					lblNumber.Text += ", ";
				}
				lblNumber.Text += n.ToString();
			}
		}
	#region Mouse Click Handlers
		
		/// <summary>
		/// Drops the back buffer and both caches so the next paint rebuilds them at the new cell
		/// size.
		/// </summary>
		private void pictureBox1_Resize(object sender, System.EventArgs e)
		{
			Size pictureBoxSize = pictureBox1.ClientSize;

			// A zero-sized box is ignored, because no Bitmap can be made with zero width or
			// height.
			if (pictureBoxSize.Width==0 | pictureBox1.ClientSize.Height==0)
			{
				return;
			}

			backBuffer = null;
            pencilImageCache = null;
			GridCache = null;
			pictureBox1.Invalidate();
		}

		/// <summary>
		/// Starts a long press: it records the cell and starts clearTimer. If the release comes
		/// first, MouseReleased stops the timer and treats the press as a tap.
		/// </summary>
		private void MousePressed(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (ColoursEnabled)
			{
				return;
			}

			if (this.Paused)
			{
				return;
			}

			int width = pictureBox1.ClientSize.Width;
			int height = pictureBox1.ClientSize.Height;

			// Maps pixels to cells; with 240 pixels and 9 columns, x = 100 gives 900 / 240 = 3.
			m_iColumn = (byte)(e.X * Board.Width / width);
			m_iRow = (byte)(e.Y * Board.Height / height);
			m_bCleared = false;

			clearTimer.Enabled = true;
		}

		/// <summary>
		/// Fires when the press is held past the delay: it runs the long-press action once and
		/// marks it done so the release is ignored.
		/// </summary>
		private void clearTimer_Tick(object sender, System.EventArgs e)
		{
			SecondMouseAction();
			m_bCleared = true;
			clearTimer.Enabled = false;
		}

		/// <summary>
		/// Long-press action on the recorded cell. It needs exactly one selected number and a cell
		/// inside the grid.
		/// </summary>
		private void SecondMouseAction()
		{
			if (SelectedNumbers.Count != 1)
			{
				return;
			}
			if (m_iColumn >= Board.Width || m_iRow >= Board.Height)
			{
				return;
			}

			int width = pictureBox1.ClientSize.Width;
			int height = pictureBox1.ClientSize.Height;

			byte i = m_iColumn;
			byte j = m_iRow;

			// Clear
			if (Board[i, j].Empty)
			{
				// An empty cell toggles the pencil mark for the current number, and only that
				// cell's rectangle is repainted; with width 240 and 9 columns, column 4 repaints
				// from x = 106, 26 pixels wide.
				PushToUndo();
				Board[i, j].PencilMarks.Switch(GetCurrentNumber());
				CheckCurrentHint();
				pictureBox1.Invalidate(new Rectangle(i * width / Board.Width, j * height / Board.Height, width / Board.Width, height / Board.Height));
			}
			else if (!Board[i, j].Starting)
			{
				// A filled cell that is not a starting number is cleared and the whole board
				// repainted; starting numbers are never touched.
				PushToUndo();
				Board[i, j].Clear();
				pictureBox1.Invalidate();
			}
		}

        /// <summary>
        /// The main click handler of the board
        /// </summary>
		private void MouseReleased(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// A tap while paused only resumes, so a tap made without seeing the board changes
			// nothing.
			if (Paused)
			{
				UnPause();
				return;
			}

            // Releasing before the delay cancels the pending long press.
            clearTimer.Enabled = false;

			int width = pictureBox1.ClientSize.Width;
			int height = pictureBox1.ClientSize.Height;

			byte i = (byte)(e.X * Board.Width / width);
			byte j = (byte)(e.Y * Board.Height / height);

			// Colour mode
			if (ColoursEnabled)
			{
				// In colour mode a tap inside the grid toggles the current colour on the cell, and
				// a tap outside does nothing.
				if (i >= Board.Width | j >= Board.Height)
				{
					return;
				}
				if (Board[i, j].Colour == CurrentColour)
				{
					Board[i, j].Colour = 0;
				}
				else
				{
					Board[i, j].Colour = CurrentColour;
				}
				pictureBox1.Invalidate();
				return;
			}

			// Left click
			if (m_bCleared)
			{
				// The long press already acted on this cell.
				return;
			}
			
			// A tap in the part of the box past the last cell moves to the next number.
			if (i >= Board.Width | j >= Board.Height)
			{
				ClickedOutside();
				return;
			}


			// Entry happens on a non-starting cell that is empty, or on any non-starting cell when
			// the current number is 0, which writes 0 and so clears it. Otherwise the tap selects
			// the cell's number.
			if ((GetCurrentNumber() == 0 | Board[i, j].Number == 0) && !Board[i, j].Starting)
			{
				if (SelectedNumbers.Count != 1)
				{
					return;
				}


				// The snapshot is pushed first so a rejected move can drop it again; Redo is
				// already cleared by then.
				PushToUndo();
				byte oldNumber = Board[i, j].Number;
				Board[i, j].Number = (byte)GetCurrentNumber();
			
				// With mistakes disallowed, a move that breaks a rule is reverted and its undo
				// entry removed, leaving the board as it was.
				if (!Settings.AllowMistakes && !Board.RuleCheck())
				{
					Board[i, j].Number = oldNumber;
					Undo.Pop();
					return;
				}


				CheckCurrentHint();

				// Check if finished
				if (Board.Solved() && !Board.Game.Solved)
				{
					// Game.Solved makes the statistics entry happen only once per game; the solve
					// commands set it too, so solved-by-command games record nothing.
					Board.Game.Solved = true;

					string statsPath = AppPath + "statistics";
					StatisticsList sl = new StatisticsList();
					if (File.Exists(statsPath))
					{
						sl.LoadFromFile(statsPath);
					}

					Statistics s = new Statistics();
					s.Diagonals = Board.HasDiagonals;
					s.Difficulty = Board.Difficulty;
					s.PencilMarkMode = Board.PencilMarkMode;
					// The time is stored as ushort, so values above 65535 seconds wrap.
					s.Seconds = (ushort)Board.Game.Seconds;
					s.SectorDimensions.Height = Board.SectorHeight;
					s.SectorDimensions.Width = Board.SectorWidth;
					s.Squiggly = Board.Squiggly;
                    s.UsedHints = Board.Game.UsedHints;
					// The dialog gets the names already in the list and the new entry before the
					// entry is saved.
					s.Name = frmAddStatistics.GetName(sl.GetNames(), s, Language);

					sl.Statistics.Add(s);
					sl.SaveToFile(statsPath);
                }

                pictureBox1.Invalidate();
			}
			else
			{
				// Tapping a filled or starting cell makes its number the current one.
				SetCurrentNumber(Board[i, j].Number);
			}

		}

		/// <summary>
		/// Taps on the labels, the form or the part of the box past the grid step to the next
		/// number.
		/// </summary>
		private void ClickedOutside()
		{
			GoNextNumber();
		}
	#endregion

		/// <summary>
		/// Runs after each move; once every step of the shown hint is done, it removes the
		/// highlights and clears the status text.
		/// </summary>
		private void CheckCurrentHint()
		{
			if (CurrentHint != null && IsHintDone(CurrentHint))
			{
				CurrentHint = null;
				Status("");
				pictureBox1.Invalidate();
			}
		}

		// each mark to clear is gone and each number to set is there
		private bool IsHintDone(Hint hint)
		{
			// Only ClearPencilMark and SetNumber actions are checked; other types are ignored, and
			// a hint with no actions counts as done.
			bool isFixed = true;
			foreach (HintAction a in hint.Actions)
			{
				if (a.Type == HintActionType.ClearPencilMark)
				{
					if (Board[a.CellPosition.X, a.CellPosition.Y].PencilMarks[a.Number])
					{
						isFixed = false;
						break;
					}
				}

				else if (a.Type == HintActionType.SetNumber)
				{
					if (Board[a.CellPosition.X, a.CellPosition.Y].Number != a.Number)
					{
						isFixed = false;
						break;
					}
				}

			}
			return isFixed;
		}

		#region Menu
		#region Pause
		/// <summary>
		/// Restarts the clock and repaints; calling it while not paused does nothing, which is why
		/// many commands call it unconditionally.
		/// </summary>
		private void UnPause()
		{
			if (Paused)
			{
				
				timerTime.Enabled = true;
				Paused = false;
				
				pictureBox1.Invalidate();
				gamePause.Checked = false;
			}
		}

		/// <summary>
		/// Stops the clock and repaints so the paused screen hides the board.
		/// </summary>
		private void Pause()
		{
			if (!Paused)
			{
				timerTime.Enabled = false;
				Paused = true;
                pictureBox1.Invalidate();
				gamePause.Checked = true;
			}
		}
		#endregion

		/// <summary>
		/// Toggles the option and restarts generation; the current game keeps its settings until
		/// New is chosen.
		/// </summary>
		private void gameDiagonals_Click(object sender, System.EventArgs e)
		{
            gameDiagonals.Checked = !gameDiagonals.Checked;
            StartGenerating();
        }

		private void gameSquiggly_Click(object sender, System.EventArgs e)
		{
			gameSquiggly.Checked = !gameSquiggly.Checked;
			StartGenerating();
		}

		/// <summary>
		/// Acts like a radio group: the clicked item alone is checked and its mode applies to the
		/// current board at once.
		/// </summary>
		private void gamePencilMarks_Click(object sender, System.EventArgs e)
		{
			gamePencilMarksManual.Checked = false;
			gamePencilMarksSemiAutomatic.Checked = false;
			gamePencilMarksAutomatic.Checked = false;
			((MenuItem)(sender)).Checked = true;

			if (gamePencilMarksAutomatic.Checked)
			{
				Board.PencilMarkMode = PencilMarkMode.Automatic;
			}
			else if (gamePencilMarksSemiAutomatic.Checked)
			{
				Board.PencilMarkMode = PencilMarkMode.SemiAutomatic;
			}
			else if (gamePencilMarksManual.Checked)
			{
				Board.PencilMarkMode = PencilMarkMode.Manual;
			}

			pictureBox1.Invalidate();
		}

		/// <summary>
		/// Radio group like the pencil-mark modes, but the size only takes effect in the next
		/// generated puzzle.
		/// </summary>
		private void gridSize_Click(object sender, System.EventArgs e)
		{
			gridSize22.Checked = false;
			gridSize23.Checked = false;
			gridSize32.Checked = false;
			gridSize33.Checked = false;
			gridSize34.Checked = false;
			gridSize43.Checked = false;
			gridSize44.Checked = false;
			((MenuItem)(sender)).Checked = true;
			StartGenerating();
		}

		private void level_Click(object sender, System.EventArgs e)
		{
			gameLevel_VE.Checked = false;
			gameLevel_E.Checked = false;
			gameLevel_M.Checked = false;
			gameLevel_H.Checked = false;
			gameLevel_VH.Checked = false;
            gameLevel_EX.Checked = false;
			((MenuItem)(sender)).Checked = true;
			StartGenerating();
		}

		/// <summary>
		/// Lets Status marshal itself onto the label's thread.
		/// </summary>
		private delegate void StatusDelegate(string text);

        #region Generating
		/// <summary>
		/// Builds nextBoard from the menu check marks, then sets it up and generates it. It runs on
		/// a background thread and reports progress through Status.
		/// </summary>
		private void threadGenerateProc()
		{
			NewBoardReady = false;
			nextBoard = new Board();

			// Size
			if (gridSize22.Checked)
			{
				// In the item names the first digit is SectorWidth and the second SectorHeight;
				// Dimension is their product, so 3*4 gives 12 cells a side. With no size item
				// checked, the defaults of new Board() are kept.
				nextBoard.Width = 4;
				nextBoard.Height = 4;
				nextBoard.Dimension = 4;
				nextBoard.SectorHeight = 2;
				nextBoard.SectorWidth = 2;
			}
			else if (gridSize23.Checked)
			{
				nextBoard.Width = 6;
				nextBoard.Height = 6;
				nextBoard.Dimension = 6;
				nextBoard.SectorHeight = 3;
				nextBoard.SectorWidth = 2;
			}
			else if (gridSize32.Checked)
			{
				nextBoard.Width = 6;
				nextBoard.Height = 6;
				nextBoard.Dimension = 6;
				nextBoard.SectorHeight = 2;
				nextBoard.SectorWidth = 3;
			}
			else if (gridSize33.Checked)
			{
				nextBoard.Width = 9;
				nextBoard.Height = 9;
				nextBoard.Dimension = 9;
				nextBoard.SectorHeight = 3;
				nextBoard.SectorWidth = 3;
			}
			else if (gridSize34.Checked)
			{
				nextBoard.Width = 12;
				nextBoard.Height = 12;
				nextBoard.Dimension = 12;
				nextBoard.SectorHeight = 4;
				nextBoard.SectorWidth = 3;
			}
			else if (gridSize43.Checked)
			{
				nextBoard.Width = 12;
				nextBoard.Height = 12;
				nextBoard.Dimension = 12;
				nextBoard.SectorHeight = 3;
				nextBoard.SectorWidth = 4;
			}
			else if (gridSize44.Checked)
			{
				nextBoard.Width = 16;
				nextBoard.Height = 16;
				nextBoard.Dimension = 16;
				nextBoard.SectorHeight = 4;
				nextBoard.SectorWidth = 4;
			}

			// Difficulty
			if (gameLevel_VE.Checked)
			{
				nextBoard.Difficulty = Difficulty.VeryEasy;
			}
			else if (gameLevel_E.Checked)
			{
				nextBoard.Difficulty = Difficulty.Easy;
			}
			else if (gameLevel_M.Checked)
			{
				nextBoard.Difficulty = Difficulty.Medium;
			}
			else if (gameLevel_H.Checked)
			{
				nextBoard.Difficulty = Difficulty.Hard;
			}
			else if (gameLevel_VH.Checked)
			{
				nextBoard.Difficulty = Difficulty.VeryHard;
			}
			else if (gameLevel_EX.Checked)
            {
                nextBoard.Difficulty = Difficulty.Expert;
            }

			// Pencil Mark Mode
			if (gamePencilMarksAutomatic.Checked)
			{
				nextBoard.PencilMarkMode = PencilMarkMode.Automatic;
			}
			else if (gamePencilMarksSemiAutomatic.Checked)
			{
				nextBoard.PencilMarkMode = PencilMarkMode.SemiAutomatic;
			}
			else if (gamePencilMarksManual.Checked)
			{
				nextBoard.PencilMarkMode = PencilMarkMode.Manual;
			}

			nextBoard.HasDiagonals = gameDiagonals.Checked;
			nextBoard.Squiggly = gameSquiggly.Checked;
			nextBoard.HorizontalNumberSymmetry = gameHorizontalSymmetry.Checked;
			nextBoard.VerticalNumberSymmetry = gameVerticalSymmetry.Checked;

			// Status is called from this thread, so it goes through Invoke on the label.
			Status(Language["Generating"] + ": " + nextBoard.GetDescriptiveString(Language));

			Log.WriteLine("Setting up");
			nextBoard.SetUp();
			// The log gets the brute-force result for the board after SetUp, before Generate runs.
			Log.WriteLine("Brute: " + nextBoard.SolveBruteForce(false));

			Log.WriteLine("Generating");
			nextBoard.Generate();
			Log.WriteLine("Done");

			Status(Language["Ready"] + ": " + nextBoard.GetDescriptiveString(Language));
			
			// Set only at the very end, after the puzzle is complete.
			NewBoardReady = true;

		}

        #endregion

		/// <summary>
		/// Swaps in the ready puzzle while keeping the player's pencil-mark mode, then always
		/// starts the next one. If none is ready, it only restarts generation.
		/// </summary>
		private void gameNew_Click(object sender, System.EventArgs e)
		{
			if (NewBoardReady)
			{
				PencilMarkMode pmm = Board.PencilMarkMode;
				UseGenerated();
				Board.PencilMarkMode = pmm;

				UnPause();
			}
			StartGenerating();
		}

		/// <summary>
		/// Makes the generated puzzle current. It pushes an undo snapshot so the old game can be
		/// restored, and resets the hint, both caches and the selection to 1.
		/// </summary>
		private void UseGenerated()
		{
			PushToUndo();
			Status("");
			Board = nextBoard.Clone();
			CurrentHint = null;
			GridCache = null;
			pencilImageCache = null;
			pictureBox1.Invalidate();
			SetCurrentNumber(1);
		}

		/// <summary>
		/// Ends any running generator and waits for it before a new thread starts, so two threads
		/// never write nextBoard at once.
		/// </summary>
		private void StartGenerating()
		{
			if (threadGenerate != null)
			{
				threadGenerate.Abort();
				// the old thread uses nextBoard and NewBoardReady until it has ended
				threadGenerate.Join();
			}

			threadGenerate = new System.Threading.Thread(new ThreadStart(this.threadGenerateProc));
			threadGenerate.Priority = System.Threading.ThreadPriority.Normal;
            // A background thread does not keep the process alive after the form closes.
            threadGenerate.IsBackground = true;
			threadGenerate.Start();
		}

		#region Standard Game Menu
		/// <summary>
		/// Makes the current numbers the new starting grid, is undoable, and shows the difficulty
		/// name returned for Board.Difficulty.
		/// </summary>
		private void gameMakeStarting_Click(object sender, System.EventArgs e)
		{
			PushToUndo();
			Board.MakeStarting();

            Status(EnumUtils.ToString(Board.Difficulty, Language));

			CurrentHint = null;
			pictureBox1.Invalidate();
			UnPause();
		}
		#endregion

		/// <summary>
		/// Safe to call from the generator thread: off the UI thread it re-invokes itself through
		/// the label and sets the text there.
		/// </summary>
		private void Status(string text)
		{

			if (lblStatus.InvokeRequired)
			{
				lblStatus.Invoke(new StatusDelegate(Status),
					new object[]{text});
			}
			else
			{
				lblStatus.Text = text;
			}
		}

		#region Solving
		/// <summary>
		/// Solves with the board's own solver and shows the difficulty it returns. Game.Solved is
		/// set so no statistics entry is made.
		/// </summary>
		private void gameSolveIntelligent_Click(object sender, System.EventArgs e)
		{
			PushToUndo();

			Difficulty diff = Board.Solve();
			Board.Game.Solved = true;

			// Remove hints
			CurrentHint = null;
			pictureBox1.Invalidate();
            Status(EnumUtils.ToString(diff, Language));
			UnPause();
		}

		/// <summary>
		/// Shows the brute-force result: 1 solution marks the game solved, 0 reports no solution,
		/// more than 1 reports several. Other values show nothing.
		/// </summary>
		private void gameSolveBrute_Click(object sender, System.EventArgs e)
		{
			PushToUndo();

			int solutions = Board.SolveBruteForce(true);
			switch (solutions)
			{
				case 1:
					Status(Language["SolvedBrute"]);
					CurrentHint = null;
					Board.Game.Solved = true;
					break;
				case 0:
					Status(Language["NoSolution"]);
					break;
				default:
					if (solutions > 1)
					{
						Status(Language["MultipleSolutions"]);
					}
					break;
			}

			pictureBox1.Invalidate();
			UnPause();
		}
		#endregion

		#region File
		/// <summary>
		/// Loads into the current board after an undo snapshot. On failure the snapshot is popped
		/// back, so the previous game is restored and false returned.
		/// </summary>
		private bool DoOpenFile(string filename)
		{
			PushToUndo();
			if (!Board.LoadFromFile(filename))
			{
				Pop(Undo, true);
				return false;
			}
			GridCache = null;
			pencilImageCache = null;
			CurrentHint = null;
			pictureBox1.Invalidate();
			SetCurrentNumber(1);
			UnPause();
            return true;
		}

		private void fileOpen_Click(object sender, System.EventArgs e)
		{
			if (openFileDialog.ShowDialog() == DialogResult.OK)
			{
				DoOpenFile(openFileDialog.FileName);
			}

			UnPause();
		}

		/// <summary>
		/// Opens slot file grid1.sud to grid5.sud from AppPath; a missing file is skipped with no
		/// message.
		/// </summary>
		private void fileOpenGridN_Click(object sender, System.EventArgs e)
		{
			char id = '0';
			if (sender == fileOpen1)
			{
				id = '1';
			}
			else if (sender == fileOpen2)
			{
				id = '2';
			}
			else if (sender == fileOpen3)
			{
				id = '3';
			}
			else if (sender == fileOpen4)
			{
				id = '4';
			}
			else if (sender == fileOpen5)
			{
				id = '5';
			}
			else
			{
				// Only reached if the handler is wired to some other sender.
				throw new Exception("Invalid sender");
			}
			string filename = AppPath + @"grid" + id + ".sud";
			if (File.Exists(filename))
			{
				DoOpenFile(filename);
			}
		}
		/// <summary>
		/// Saves to the slot file, replacing any earlier save there.
		/// </summary>
		private void fileSaveGridN_Click(object sender, System.EventArgs e)
		{
			char id = '0';
			if (sender == fileSave1)
			{
				id = '1';
			}
			else if (sender == fileSave2)
			{
				id = '2';
			}
			else if (sender == fileSave3)
			{
				id = '3';
			}
			else if (sender == fileSave4)
			{
				id = '4';
			}
			else if (sender == fileSave5)
			{
				id = '5';
			}
			else
			{
				throw new Exception("Invalid sender");
			}
			string filename = AppPath + @"grid" + id + @".sud";
			Board.SaveToFile(filename);
		}
		#endregion

		#region Sudoku Menu
		/// <summary>
		/// Undoable restart that also wipes all pencil marks and any hint.
		/// </summary>
		private void gameRestart_Click(object sender, System.EventArgs e)
		{
			PushToUndo();
			Board.Restart();
			Board.ClearPencilMarks();
			CurrentHint = null;
			pictureBox1.Invalidate();
			UnPause();
		}

		private void gamePencilMarksReset_Click(object sender, System.EventArgs e)
		{
			PushToUndo();
			Board.ClearPencilMarks();
			pictureBox1.Invalidate();
		}

        /// <summary>
        /// Steps the current number up, wrapping from Dimension back to 1. With SkipNumbers on,
        /// completed numbers are skipped; on a 9 grid with current 8 and 9 completed, it goes to 1.
        /// If every other number is completed, the selection stays.
        /// </summary>
        private void GoNextNumber()
        {
            if (Settings.SkipNumbers)
            { //skip over completed numbers
                byte currentNum = (byte)GetCurrentNumber();
                for (byte i = 1; i < Board.Dimension; ++i)
                {
                    // Candidates are current + 1 up to current + Dimension - 1, with Dimension
                    // subtracted past the top, so 8 + 2 gives 1.
                    byte next = (byte)((currentNum + i > Board.Dimension) ? currentNum + i - Board.Dimension : currentNum + i);
                    if (!Board.NumberCompleted(next))
                    {
                        SetCurrentNumber(next);
                        break;
                    }
                }
            }
            else
            {
                if (GetCurrentNumber() < Board.Dimension)
                {
                    SetCurrentNumber(GetCurrentNumber() + 1);
                }
                else
                {
                    SetCurrentNumber(1);
                }
            }
        }

        /// <summary>
        /// Mirror of GoNextNumber: 1 steps down to Dimension, and completed numbers are skipped
        /// when SkipNumbers is on.
        /// </summary>
        private void GoPrevNumber()
        {
            if (Settings.SkipNumbers)
            { //skip over completed numbers
                byte currentNum = (byte)GetCurrentNumber();
                for (byte i = 1; i < Board.Dimension; ++i)
                {
                    // Below 1 wraps up by Dimension, so current 1 with i = 1 gives 9 on a 9 grid.
                    byte next = (byte)((currentNum - i < 1) ? currentNum - i + Board.Dimension : currentNum - i);
                    if (!Board.NumberCompleted(next))
                    {
                        SetCurrentNumber(next);
                        break;
                    }
                }
            }
            else
            {
                if (GetCurrentNumber() > 1)
                {
                    SetCurrentNumber(GetCurrentNumber() - 1);
                }
                else
                {
                    SetCurrentNumber(Board.Dimension);
                }
            }
        }


		#endregion

		#region File 2
		private void fileSave_Click(object sender, System.EventArgs e)
		{
			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				Board.SaveToFile(saveFileDialog.FileName);
			}
		}

		private void fileQuit_Click(object sender, System.EventArgs e)
		{
			Close();
		}
		#endregion

        #region Undo/Redo
		/// <summary>
		/// A snapshot is a clone of the board plus the current number, so later edits do not change
		/// stored states.
		/// </summary>
		private UndoStatus CurrentUndoStatus()
		{
            return new UndoStatus(Board.Clone(), (byte) GetCurrentNumber());
		}

		/// <summary>
		/// Any new action clears Redo, so redo only replays states that were just undone.
		/// </summary>
		private void PushToUndo()
		{
			Undo.Push(CurrentUndoStatus());
			Redo.Clear();
		}

		/// <summary>
		/// Returns the popped number
		/// </summary>
		private int Pop(UndoStack stack, bool Invalidate)
		{
			UndoStatus u = stack.Pop();
			// If dimension, diagonals or shape differ, both caches are dropped so the grid is
			// redrawn for the restored layout.
			bool RedrawAll = (u.Board.Dimension != Board.Dimension || u.Board.HasDiagonals != Board.HasDiagonals || u.Board.Shape != Board.Shape);

			Board = u.Board;
			if (RedrawAll)
			{
				GridCache = null;
                pencilImageCache = null;
			}
			gamePencilMarksAutomatic.Checked = (Board.PencilMarkMode == PencilMarkMode.Automatic);
			gamePencilMarksSemiAutomatic.Checked = (Board.PencilMarkMode == PencilMarkMode.SemiAutomatic);
			gamePencilMarksManual.Checked = (Board.PencilMarkMode == PencilMarkMode.Manual);
			CurrentHint = null;

			int r = u.CurrentNumber;
			// Passing false skips the repaint and reselection so batch undo can do them once at
			// the end.
			if (Invalidate)
			{
				pictureBox1.Invalidate();
				SetCurrentNumber(r);
			}
			return r;
		}

		/// <summary>
		/// Saves the present state to Redo before restoring, so redo can come back to it.
		/// </summary>
		private void gameUndo_Click(object sender, System.EventArgs e)
		{
			if (Undo.Count > 0)
			{
				Redo.Push(CurrentUndoStatus());
				Pop(Undo, true);
			}
			else
			{
				Status(Language["NoMoreUndo"]);
			}
			UnPause();
		}

		/// <summary>
		/// Saves the present state to Undo before restoring the redo state.
		/// </summary>
		private void gameRedo_Click(object sender, System.EventArgs e)
		{
			if (Redo.Count > 0)
			{
				Undo.Push(CurrentUndoStatus());
				Pop(Redo, true);
			}
			else
			{
				Status(Language["NoMoreRedo"]);
			}
			UnPause();
		}
		#endregion

		#region Game Menu 2

		/// <summary>
		/// Reports whether the current grid has exactly one solution, none or several, without
		/// marking the game solved.
		/// </summary>
		private void gameSolveCheck_Click(object sender, System.EventArgs e)
		{
			int solutions = Board.SolveBruteForce(false);
			switch (solutions)
			{
				case 1:
					Status(Language["CheckOK"]);
					break;
				case 0:
					Status(Language["NoSolution"]);
					break;
				default:
					if (solutions > 1)
					{
						Status(Language["MultipleSolutions"]);
					}
					break;
			}
			UnPause();
		}

		/// <summary>
		/// Undoable wipe of the board that also resets the selection to 1 and removes any hint.
		/// </summary>
		private void gameClear_Click(object sender, System.EventArgs e)
		{
			PushToUndo();
			Status("");
			Board.Clear();
			SetCurrentNumber(1);
			CurrentHint = null;
			pictureBox1.Invalidate();
			UnPause();
		}

		/// <summary>
		/// Undoes n + 1 steps, n being FindStart's result, pushing each state onto Redo as it goes,
		/// then repaints once and selects the last restored number.
		/// </summary>
		private void gameUndoToStart_Click(object sender, System.EventArgs e)
		{
			int n = Undo.FindStart();
			int k = 0;
			for (int i = 0; i <= n; ++i)
			{
				Redo.Push(CurrentUndoStatus());
				k = Pop(Undo, false);
			}
			pictureBox1.Invalidate();
			SetCurrentNumber(k);
			UnPause();
		}

		/// <summary>
		/// Adds one second per tick of timerTime, which Pause and UnPause stop and start.
		/// </summary>
		private void timerTime_Tick(object sender, System.EventArgs e)
		{
			SetSeconds(Board.Game.Seconds + 1);
		}

		private void SetSeconds(uint seconds)
		{
			Board.Game.Seconds = seconds;
		}

		/// <summary>
		/// Toggles between Pause and UnPause from the menu.
		/// </summary>
		private void gamePause_Click(object sender, System.EventArgs e)
		{
			if (Paused)
			{
				UnPause();
			}
			else
			{
				Pause();
			}
		}
		#endregion

		/// <summary>
		/// Sets IsInternalDeactivate before opening the dialog, so ClearType stays on while it is
		/// shown.
		/// </summary>
		private void helpAbout_Click(object sender, System.EventArgs e)
		{
			IsInternalDeactivate = true;
			frmAbout f = new frmAbout(Language);
			f.ShowDialog();
			f.Dispose();
		}

		private void gameHint_Click(object sender, System.EventArgs e)
		{
			ShowHint();
		}

		/// <summary>
		/// Runs the solver on a copy with hints on and shows the first hint not already done. It
		/// selects the hint's numbers and marks the game as using hints; with none left, it clears
		/// the hint.
		/// </summary>
		private void ShowHint()
		{
			Board TestBoard = new Board(Board);
			TestBoard.HintsEnabled = true;
            TestBoard.Language = Language;
			TestBoard.Solve();
			// Hints already done on the real board are skipped, so asking again moves on to the
			// next step.
			Hint next = TestBoard.Hints.Find(h => !IsHintDone(h));
			if (next != null)
			{
                Board.Game.UsedHints = true;
				CurrentHint = next;
				// A hint may select several numbers, which turns off tap entry and long presses
				// until a single number is chosen again.
				SelectedNumbers.Clear();
				SelectedNumbers.AddRange(CurrentHint.Numbers);
                ShowSelectedNumbers();
				Status(CurrentHint.Text);
			}
			else
			{
				CurrentHint = null;
				Status("");
			}
			pictureBox1.Invalidate();
			UnPause();
		}

		private void gameVerticalSymmetry_Click(object sender, System.EventArgs e)
		{
			gameVerticalSymmetry.Checked = !gameVerticalSymmetry.Checked;
			StartGenerating();
		}

		private void gameHorizontalSymmetry_Click(object sender, System.EventArgs e)
		{
			gameHorizontalSymmetry.Checked = !gameHorizontalSymmetry.Checked;
			StartGenerating();
		}

        /// <summary>
        /// Asks with frmClearType only when ClearType is off, and stores the answer in Settings.
        /// </summary>
        private void CheckClearType()
        {
            if (!ClearType.IsEnabled())
            {
                // This function will return the updated settings which we need
                Settings.ClearType = frmClearType.Display(Language);
            }
        }

        /// <summary>
        /// Applies the settings: the long-press delay, the ClearType choice, the undo depth and the
        /// language. It runs at start and after the preferences dialog.
        /// </summary>
        private void UseSettings()
        {
            clearTimer.Interval = Settings.ClearDelay;
                
                switch (Settings.ClearType)
                {
                    case ClearTypeAction.EnableSystemWide:
                    case ClearTypeAction.EnablePocketSudoku:
                    {
                        if (!ClearType.IsEnabled())
                        {
                            ClearType.Enable();
                        }
                        break;
                    }
                    case ClearTypeAction.LeaveDisabled:
                    {
                        // LeaveDisabled only switches ClearType off if it was off when the form
                        // was built.
                        if (!m_bOriginalClearType && ClearType.IsEnabled())
                        {
                            ClearType.Disable();
                        }
                        break;
                    }
                }

            Undo.MaxLength = Settings.UndoDepth;
            Redo.MaxLength = Settings.UndoDepth;

            // The language is reloaded from the configured file and pushed onto the controls, so a
            // language change takes effect at once.
            Language = new XmlFile(AppPath + "Languages\\" + Settings.Language + ".xml", "Language");

            UseLanguage();
        }

		private void helpHelp_Click(object sender, System.EventArgs e)
		{
			IsInternalDeactivate = true;
			frmHelp f = new frmHelp(Language);
            f.ShowDialog();
            f.Dispose();
		}
        #endregion

		/// <summary>
		/// Shows the preferences with IsInternalDeactivate set, then saves and applies them through
		/// UseSettings.
		/// </summary>
		private void setsPrefs_Click(object sender, System.EventArgs e)
		{
            // Language text is re-loaded in UseSettings()
			IsInternalDeactivate = true;
            frmPreferences.Display(Settings, Language);

            Settings.Save();

            UseSettings();
        }

		/// <summary>
		/// Saves settings and, unless ClearType was chosen system-wide, turns it back off if it was
		/// off at start.
		/// </summary>
		private void frmMain_Closed(object sender, System.EventArgs e)
		{
			Settings.Save();
			if (Settings.ClearType != ClearTypeAction.EnableSystemWide && ClearType.IsEnabled())
			{
				if (!m_bOriginalClearType)
				{
					ClearType.Disable();
				}
			}
		}

        /// <summary>
        /// Opens the statistics dialog with IsInternalDeactivate set, so ClearType is left as it
        /// is.
        /// </summary>
        private void fileStatistics_Click(object sender, System.EventArgs e)
        {
            IsInternalDeactivate = true;
            using (frmStatistics s = new frmStatistics(AppPath + "statistics", Language))
            {
                s.ShowDialog();
            }
        }

        /// <summary>
        /// Re-enables ClearType on return when either enable option is chosen, undoing the
        /// switch-off in frmMain_Deactivate.
        /// </summary>
        private void frmMain_Activated(object sender, System.EventArgs e)
        {
            if ((Settings.ClearType == ClearTypeAction.EnablePocketSudoku | Settings.ClearType == ClearTypeAction.EnableSystemWide) && !ClearType.IsEnabled())
            {
                ClearType.Enable();
            }
        }

        /// <summary>
        /// Routes undo, redo and hint buttons to the menu handlers and handles colour mode.
        /// </summary>
        private void toolBar1_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            if (e.Button == tbUndo)
            {
                gameUndo_Click(sender, e);
            }
            else if (e.Button == tbRedo)
            {
                gameRedo_Click(sender, e);
            }
            else if (e.Button == tbHint)
            {
                gameHint_Click(sender, e);
            }
            else if (e.Button == tbColours)
            {
                // The colours button toggles between the undo, redo and hint buttons and the four
                // colour buttons, and switches colour mode with them.
                if (tbColours.Pushed)
                {
                    tbColours.Pushed = false;
                    tbHint.Visible = true;
                    tbRedo.Visible = true;
                    tbUndo.Visible = true;
                    this.tbColour1.Visible = false;
                    this.tbColour2.Visible = false;
                    this.tbColour3.Visible = false;
                    this.tbColour4.Visible = false;

                    ColoursEnabled = false;
                }
                else
                {
                    tbColours.Pushed = true;
                    tbHint.Visible = false;
                    tbRedo.Visible = false;
                    tbUndo.Visible = false;
                    this.tbColour1.Visible = true;
                    this.tbColour2.Visible = true;
                    this.tbColour3.Visible = true;
                    this.tbColour4.Visible = true;
                    ColoursEnabled = true;
                }
            }
            else if (e.Button == tbColour1)
            {
                // The four colour buttons act as a radio group that sets CurrentColour.
                CurrentColour = 1;
                tbColour1.Pushed = true;
                tbColour2.Pushed = false;
                tbColour3.Pushed = false;
                tbColour4.Pushed = false;
            }
            else if (e.Button == tbColour2)
            {
                CurrentColour = 2;
                tbColour1.Pushed = false;
                tbColour2.Pushed = true;
                tbColour3.Pushed = false;
                tbColour4.Pushed = false;
            }
            else if (e.Button == tbColour3)
            {
                CurrentColour = 3;
                tbColour1.Pushed = false;
                tbColour2.Pushed = false;
                tbColour3.Pushed = true;
                tbColour4.Pushed = false;
            }
            else if (e.Button == tbColour4)
            {
                CurrentColour = 4;
                tbColour1.Pushed = false;
                tbColour2.Pushed = false;
                tbColour3.Pushed = false;
                tbColour4.Pushed = true;
            }
        }

        /// <summary>
        /// the ToolBar takes Up and Down as focus moves; the form's KeyDown gets them instead
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            if (keyData == Keys.Up || keyData == Keys.Down)
            {
                OnKeyDown(new KeyEventArgs(keyData));
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>
        /// Up steps to the next number and Down to the previous one; the labels send their keys
        /// here too.
        /// </summary>
        private void frmMain_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Up)
            {
                GoNextNumber();
            }
            if (e.KeyCode == Keys.Down)
            {
                GoPrevNumber();
            }
        }

        /// <summary>
        /// Pauses if AutoPause is set. Under EnablePocketSudoku, ClearType is turned off when the
        /// user leaves, unless the form opened its own dialog or ClearType was on at start.
        /// </summary>
        private void frmMain_Deactivate(object sender, EventArgs e)
        {
            if (Settings.AutoPause)
            {
                Pause();
            }

            if (Settings.ClearType == ClearTypeAction.EnablePocketSudoku && !IsInternalDeactivate && !m_bOriginalClearType)
            {
                ClearType.Disable();
            }

            IsInternalDeactivate = false;
        }

        /// <summary>
        /// A finished game is replaced in current.sud by the ready next puzzle, so the next launch
        /// starts fresh; otherwise the game in progress is saved.
        /// </summary>
        private void frmMain_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (Board.Solved() && NewBoardReady)
            {
                nextBoard.SaveToFile(AppPath + "current.sud");
            }
            else
            {
                Board.SaveToFile(AppPath + "current.sud");
            }
        }
         

        /// <summary>
        /// Taps on the form outside the grid step to the next number.
        /// </summary>
        private void frmMain_MouseUp(object sender, MouseEventArgs e)
        {
            ClickedOutside();
        }

		#region Designer Code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// components is disposed only when set.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.mainMenu = new System.Windows.Forms.MainMenu();
            this.menuFile = new System.Windows.Forms.MenuItem();
            this.fileOpen = new System.Windows.Forms.MenuItem();
            this.fileOpen1 = new System.Windows.Forms.MenuItem();
            this.fileOpen2 = new System.Windows.Forms.MenuItem();
            this.fileOpen3 = new System.Windows.Forms.MenuItem();
            this.fileOpen4 = new System.Windows.Forms.MenuItem();
            this.fileOpen5 = new System.Windows.Forms.MenuItem();
            this.menuItem7 = new System.Windows.Forms.MenuItem();
            this.fileOpenFile = new System.Windows.Forms.MenuItem();
            this.fileSave = new System.Windows.Forms.MenuItem();
            this.fileSave1 = new System.Windows.Forms.MenuItem();
            this.fileSave2 = new System.Windows.Forms.MenuItem();
            this.fileSave3 = new System.Windows.Forms.MenuItem();
            this.fileSave4 = new System.Windows.Forms.MenuItem();
            this.fileSave5 = new System.Windows.Forms.MenuItem();
            this.menuItem14 = new System.Windows.Forms.MenuItem();
            this.fileSaveFile = new System.Windows.Forms.MenuItem();
            this.filePrefs = new System.Windows.Forms.MenuItem();
            this.fileStatistics = new System.Windows.Forms.MenuItem();
            this.fileQuit = new System.Windows.Forms.MenuItem();
            this.menuGame = new System.Windows.Forms.MenuItem();
            this.gameUndoStart = new System.Windows.Forms.MenuItem();
            this.gamePause = new System.Windows.Forms.MenuItem();
            this.gameSetOriginal = new System.Windows.Forms.MenuItem();
            this.gameClear = new System.Windows.Forms.MenuItem();
            this.gameRestart = new System.Windows.Forms.MenuItem();
            this.gameHint = new System.Windows.Forms.MenuItem();
            this.gameSolve = new System.Windows.Forms.MenuItem();
            this.gameSolveCheck = new System.Windows.Forms.MenuItem();
            this.gameSolveIntelligent = new System.Windows.Forms.MenuItem();
            this.gameSolveBrute = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.gamePencilMarks = new System.Windows.Forms.MenuItem();
            this.gamePencilMarksManual = new System.Windows.Forms.MenuItem();
            this.gamePencilMarksSemiAutomatic = new System.Windows.Forms.MenuItem();
            this.gamePencilMarksAutomatic = new System.Windows.Forms.MenuItem();
            this.menuItem8 = new System.Windows.Forms.MenuItem();
            this.gamePencilMarksReset = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.gameVerticalSymmetry = new System.Windows.Forms.MenuItem();
            this.gameHorizontalSymmetry = new System.Windows.Forms.MenuItem();
            this.menuGridSize = new System.Windows.Forms.MenuItem();
            this.gridSize22 = new System.Windows.Forms.MenuItem();
            this.gridSize23 = new System.Windows.Forms.MenuItem();
            this.gridSize32 = new System.Windows.Forms.MenuItem();
            this.gridSize33 = new System.Windows.Forms.MenuItem();
            this.gridSize34 = new System.Windows.Forms.MenuItem();
            this.gridSize43 = new System.Windows.Forms.MenuItem();
            this.gridSize44 = new System.Windows.Forms.MenuItem();
            this.gameSquiggly = new System.Windows.Forms.MenuItem();
            this.gameDiagonals = new System.Windows.Forms.MenuItem();
            this.menuLevel = new System.Windows.Forms.MenuItem();
            this.gameLevel_VE = new System.Windows.Forms.MenuItem();
            this.gameLevel_E = new System.Windows.Forms.MenuItem();
            this.gameLevel_M = new System.Windows.Forms.MenuItem();
            this.gameLevel_H = new System.Windows.Forms.MenuItem();
            this.gameLevel_VH = new System.Windows.Forms.MenuItem();
            this.gameLevel_EX = new System.Windows.Forms.MenuItem();
            this.gameNew = new System.Windows.Forms.MenuItem();
            this.menuHelp = new System.Windows.Forms.MenuItem();
            this.helpAbout = new System.Windows.Forms.MenuItem();
            this.helpHelp = new System.Windows.Forms.MenuItem();
            this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
            this.clearTimer = new System.Windows.Forms.Timer();
            this.toolBar1 = new System.Windows.Forms.ToolBar();
            this.tbColours = new System.Windows.Forms.ToolBarButton();
            this.tbUndo = new System.Windows.Forms.ToolBarButton();
            this.tbRedo = new System.Windows.Forms.ToolBarButton();
            this.tbHint = new System.Windows.Forms.ToolBarButton();
            this.tbColour1 = new System.Windows.Forms.ToolBarButton();
            this.tbColour2 = new System.Windows.Forms.ToolBarButton();
            this.tbColour3 = new System.Windows.Forms.ToolBarButton();
            this.tbColour4 = new System.Windows.Forms.ToolBarButton();
            this.imgsToolbar = new System.Windows.Forms.ImageList();
            this.menuDraw = new System.Windows.Forms.ContextMenu();
            this.menuDrawClear = new System.Windows.Forms.MenuItem();
            this.timerTime = new System.Windows.Forms.Timer();
            this.lblNumber = new PocketSudoku.ScrollingLabel();
            this.lblStatus = new PocketSudoku.ScrollingLabel();
            this.pictureBox1 = new PocketSudoku.SudokuPictureBox();
            this.SuspendLayout();
            // 
            // mainMenu
            // 
            this.mainMenu.MenuItems.Add(this.menuFile);
            this.mainMenu.MenuItems.Add(this.menuGame);
            this.mainMenu.MenuItems.Add(this.menuHelp);
            // 
            // menuFile
            // 
            this.menuFile.MenuItems.Add(this.fileOpen);
            this.menuFile.MenuItems.Add(this.fileSave);
            this.menuFile.MenuItems.Add(this.filePrefs);
            this.menuFile.MenuItems.Add(this.fileStatistics);
            this.menuFile.MenuItems.Add(this.fileQuit);
            this.menuFile.Text = "File";
            // 
            // fileOpen
            // 
            this.fileOpen.MenuItems.Add(this.fileOpen1);
            this.fileOpen.MenuItems.Add(this.fileOpen2);
            this.fileOpen.MenuItems.Add(this.fileOpen3);
            this.fileOpen.MenuItems.Add(this.fileOpen4);
            this.fileOpen.MenuItems.Add(this.fileOpen5);
            this.fileOpen.MenuItems.Add(this.menuItem7);
            this.fileOpen.MenuItems.Add(this.fileOpenFile);
            this.fileOpen.Text = "Open";
            // 
            // fileOpen1
            // 
            this.fileOpen1.Text = "Grid 1";
            this.fileOpen1.Click += new System.EventHandler(this.fileOpenGridN_Click);
            // 
            // fileOpen2
            // 
            this.fileOpen2.Text = "Grid 2";
            this.fileOpen2.Click += new System.EventHandler(this.fileOpenGridN_Click);
            // 
            // fileOpen3
            // 
            this.fileOpen3.Text = "Grid 3";
            this.fileOpen3.Click += new System.EventHandler(this.fileOpenGridN_Click);
            // 
            // fileOpen4
            // 
            this.fileOpen4.Text = "Grid 4";
            this.fileOpen4.Click += new System.EventHandler(this.fileOpenGridN_Click);
            // 
            // fileOpen5
            // 
            this.fileOpen5.Text = "Grid 5";
            this.fileOpen5.Click += new System.EventHandler(this.fileOpenGridN_Click);
            // 
            // menuItem7
            // 
            this.menuItem7.Text = "-";
            // 
            // fileOpenFile
            // 
            this.fileOpenFile.Text = "File";
            this.fileOpenFile.Click += new System.EventHandler(this.fileOpen_Click);
            // 
            // fileSave
            // 
            this.fileSave.MenuItems.Add(this.fileSave1);
            this.fileSave.MenuItems.Add(this.fileSave2);
            this.fileSave.MenuItems.Add(this.fileSave3);
            this.fileSave.MenuItems.Add(this.fileSave4);
            this.fileSave.MenuItems.Add(this.fileSave5);
            this.fileSave.MenuItems.Add(this.menuItem14);
            this.fileSave.MenuItems.Add(this.fileSaveFile);
            this.fileSave.Text = "Save";
            // 
            // fileSave1
            // 
            this.fileSave1.Text = "Grid 1";
            this.fileSave1.Click += new System.EventHandler(this.fileSaveGridN_Click);
            // 
            // fileSave2
            // 
            this.fileSave2.Text = "Grid 2";
            this.fileSave2.Click += new System.EventHandler(this.fileSaveGridN_Click);
            // 
            // fileSave3
            // 
            this.fileSave3.Text = "Grid 3";
            this.fileSave3.Click += new System.EventHandler(this.fileSaveGridN_Click);
            // 
            // fileSave4
            // 
            this.fileSave4.Text = "Grid 4";
            this.fileSave4.Click += new System.EventHandler(this.fileSaveGridN_Click);
            // 
            // fileSave5
            // 
            this.fileSave5.Text = "Grid 5";
            this.fileSave5.Click += new System.EventHandler(this.fileSaveGridN_Click);
            // 
            // menuItem14
            // 
            this.menuItem14.Text = "-";
            // 
            // fileSaveFile
            // 
            this.fileSaveFile.Text = "File";
            this.fileSaveFile.Click += new System.EventHandler(this.fileSave_Click);
            // 
            // filePrefs
            // 
            this.filePrefs.Text = "Preferences";
            this.filePrefs.Click += new System.EventHandler(this.setsPrefs_Click);
            // 
            // fileStatistics
            // 
            this.fileStatistics.Text = "Statistics";
            this.fileStatistics.Click += new System.EventHandler(this.fileStatistics_Click);
            // 
            // fileQuit
            // 
            this.fileQuit.Text = "Quit";
            this.fileQuit.Click += new System.EventHandler(this.fileQuit_Click);
            // 
            // menuGame
            // 
            this.menuGame.MenuItems.Add(this.gameUndoStart);
            this.menuGame.MenuItems.Add(this.gamePause);
            this.menuGame.MenuItems.Add(this.gameSetOriginal);
            this.menuGame.MenuItems.Add(this.gameClear);
            this.menuGame.MenuItems.Add(this.gameRestart);
            this.menuGame.MenuItems.Add(this.gameHint);
            this.menuGame.MenuItems.Add(this.gameSolve);
            this.menuGame.MenuItems.Add(this.menuItem2);
            this.menuGame.MenuItems.Add(this.gamePencilMarks);
            this.menuGame.MenuItems.Add(this.menuItem1);
            this.menuGame.MenuItems.Add(this.gameVerticalSymmetry);
            this.menuGame.MenuItems.Add(this.gameHorizontalSymmetry);
            this.menuGame.MenuItems.Add(this.menuGridSize);
            this.menuGame.MenuItems.Add(this.gameSquiggly);
            this.menuGame.MenuItems.Add(this.gameDiagonals);
            this.menuGame.MenuItems.Add(this.menuLevel);
            this.menuGame.MenuItems.Add(this.gameNew);
            this.menuGame.Text = "Game";
            // 
            // gameUndoStart
            // 
            this.gameUndoStart.Text = "Undo to start";
            this.gameUndoStart.Click += new System.EventHandler(this.gameUndoToStart_Click);
            // 
            // gamePause
            // 
            this.gamePause.Text = "Pause";
            this.gamePause.Click += new System.EventHandler(this.gamePause_Click);
            // 
            // gameSetOriginal
            // 
            this.gameSetOriginal.Text = "Make Starting Grid";
            this.gameSetOriginal.Click += new System.EventHandler(this.gameMakeStarting_Click);
            // 
            // gameClear
            // 
            this.gameClear.Text = "Clear";
            this.gameClear.Click += new System.EventHandler(this.gameClear_Click);
            // 
            // gameRestart
            // 
            this.gameRestart.Text = "Restart";
            this.gameRestart.Click += new System.EventHandler(this.gameRestart_Click);
            // 
            // gameHint
            // 
            this.gameHint.Text = "Hint";
            this.gameHint.Click += new System.EventHandler(this.gameHint_Click);
            // 
            // gameSolve
            // 
            this.gameSolve.MenuItems.Add(this.gameSolveCheck);
            this.gameSolve.MenuItems.Add(this.gameSolveIntelligent);
            this.gameSolve.MenuItems.Add(this.gameSolveBrute);
            this.gameSolve.Text = "Solve";
            // 
            // gameSolveCheck
            // 
            this.gameSolveCheck.Text = "Check Progress";
            this.gameSolveCheck.Click += new System.EventHandler(this.gameSolveCheck_Click);
            // 
            // gameSolveIntelligent
            // 
            this.gameSolveIntelligent.Text = "Intelligent";
            this.gameSolveIntelligent.Click += new System.EventHandler(this.gameSolveIntelligent_Click);
            // 
            // gameSolveBrute
            // 
            this.gameSolveBrute.Text = "Brute Force";
            this.gameSolveBrute.Click += new System.EventHandler(this.gameSolveBrute_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "-";
            // 
            // gamePencilMarks
            // 
            this.gamePencilMarks.MenuItems.Add(this.gamePencilMarksManual);
            this.gamePencilMarks.MenuItems.Add(this.gamePencilMarksSemiAutomatic);
            this.gamePencilMarks.MenuItems.Add(this.gamePencilMarksAutomatic);
            this.gamePencilMarks.MenuItems.Add(this.menuItem8);
            this.gamePencilMarks.MenuItems.Add(this.gamePencilMarksReset);
            this.gamePencilMarks.Text = "Pencil Marks";
            // 
            // gamePencilMarksManual
            // 
            this.gamePencilMarksManual.Text = "Manual";
            this.gamePencilMarksManual.Click += new System.EventHandler(this.gamePencilMarks_Click);
            // 
            // gamePencilMarksSemiAutomatic
            // 
            this.gamePencilMarksSemiAutomatic.Text = "Semi-Automatic";
            this.gamePencilMarksSemiAutomatic.Click += new System.EventHandler(this.gamePencilMarks_Click);
            // 
            // gamePencilMarksAutomatic
            // 
            this.gamePencilMarksAutomatic.Checked = true;
            this.gamePencilMarksAutomatic.Text = "Automatic";
            this.gamePencilMarksAutomatic.Click += new System.EventHandler(this.gamePencilMarks_Click);
            // 
            // menuItem8
            // 
            this.menuItem8.Text = "-";
            // 
            // gamePencilMarksReset
            // 
            this.gamePencilMarksReset.Text = "Reset";
            this.gamePencilMarksReset.Click += new System.EventHandler(this.gamePencilMarksReset_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.Text = "-";
            // 
            // gameVerticalSymmetry
            // 
            this.gameVerticalSymmetry.Text = "Vertical Symmetry";
            this.gameVerticalSymmetry.Click += new System.EventHandler(this.gameVerticalSymmetry_Click);
            // 
            // gameHorizontalSymmetry
            // 
            this.gameHorizontalSymmetry.Text = "Horizontal Symmetry";
            this.gameHorizontalSymmetry.Click += new System.EventHandler(this.gameHorizontalSymmetry_Click);
            // 
            // menuGridSize
            // 
            this.menuGridSize.MenuItems.Add(this.gridSize22);
            this.menuGridSize.MenuItems.Add(this.gridSize23);
            this.menuGridSize.MenuItems.Add(this.gridSize32);
            this.menuGridSize.MenuItems.Add(this.gridSize33);
            this.menuGridSize.MenuItems.Add(this.gridSize34);
            this.menuGridSize.MenuItems.Add(this.gridSize43);
            this.menuGridSize.MenuItems.Add(this.gridSize44);
            this.menuGridSize.Text = "Grid size";
            // 
            // gridSize22
            // 
            this.gridSize22.Text = "2*2";
            this.gridSize22.Click += new System.EventHandler(this.gridSize_Click);
            // 
            // gridSize23
            // 
            this.gridSize23.Text = "2*3";
            this.gridSize23.Click += new System.EventHandler(this.gridSize_Click);
            // 
            // gridSize32
            // 
            this.gridSize32.Text = "3*2";
            this.gridSize32.Click += new System.EventHandler(this.gridSize_Click);
            // 
            // gridSize33
            // 
            this.gridSize33.Checked = true;
            this.gridSize33.Text = "3*3";
            this.gridSize33.Click += new System.EventHandler(this.gridSize_Click);
            // 
            // gridSize34
            // 
            this.gridSize34.Text = "3*4";
            this.gridSize34.Click += new System.EventHandler(this.gridSize_Click);
            // 
            // gridSize43
            // 
            this.gridSize43.Text = "4*3";
            this.gridSize43.Click += new System.EventHandler(this.gridSize_Click);
            // 
            // gridSize44
            // 
            this.gridSize44.Text = "4*4";
            this.gridSize44.Click += new System.EventHandler(this.gridSize_Click);
            // 
            // gameSquiggly
            // 
            this.gameSquiggly.Text = "Squiggly";
            this.gameSquiggly.Click += new System.EventHandler(this.gameSquiggly_Click);
            // 
            // gameDiagonals
            // 
            this.gameDiagonals.Text = "Diagonals";
            this.gameDiagonals.Click += new System.EventHandler(this.gameDiagonals_Click);
            // 
            // menuLevel
            // 
            this.menuLevel.MenuItems.Add(this.gameLevel_VE);
            this.menuLevel.MenuItems.Add(this.gameLevel_E);
            this.menuLevel.MenuItems.Add(this.gameLevel_M);
            this.menuLevel.MenuItems.Add(this.gameLevel_H);
            this.menuLevel.MenuItems.Add(this.gameLevel_VH);
            this.menuLevel.MenuItems.Add(this.gameLevel_EX);
            this.menuLevel.Text = "Level";
            // 
            // gameLevel_VE
            // 
            this.gameLevel_VE.Text = "Very Easy";
            this.gameLevel_VE.Click += new System.EventHandler(this.level_Click);
            // 
            // gameLevel_E
            // 
            this.gameLevel_E.Text = "Easy";
            this.gameLevel_E.Click += new System.EventHandler(this.level_Click);
            // 
            // gameLevel_M
            // 
            this.gameLevel_M.Text = "Medium";
            this.gameLevel_M.Click += new System.EventHandler(this.level_Click);
            // 
            // gameLevel_H
            // 
            this.gameLevel_H.Checked = true;
            this.gameLevel_H.Text = "Hard";
            this.gameLevel_H.Click += new System.EventHandler(this.level_Click);
            // 
            // gameLevel_VH
            // 
            this.gameLevel_VH.Text = "Very Hard";
            this.gameLevel_VH.Click += new System.EventHandler(this.level_Click);
            // 
            // gameLevel_EX
            // 
            this.gameLevel_EX.Text = "Expert";
            this.gameLevel_EX.Click += new System.EventHandler(this.level_Click);
            // 
            // gameNew
            // 
            this.gameNew.Text = "New";
            this.gameNew.Click += new System.EventHandler(this.gameNew_Click);
            // 
            // menuHelp
            // 
            this.menuHelp.MenuItems.Add(this.helpAbout);
            this.menuHelp.MenuItems.Add(this.helpHelp);
            this.menuHelp.Text = "Help";
            // 
            // helpAbout
            // 
            this.helpAbout.Text = "About";
            this.helpAbout.Click += new System.EventHandler(this.helpAbout_Click);
            // 
            // helpHelp
            // 
            this.helpHelp.Text = "Help";
            this.helpHelp.Click += new System.EventHandler(this.helpHelp_Click);
            // 
            // openFileDialog
            // 
            this.openFileDialog.Filter = "Sudoku files (*.sud)|*.sud|Textual Sudoku Files (*.txt)|*.txt|All files (*.*)|*.*";
            // 
            // saveFileDialog
            // 
            this.saveFileDialog.Filter = "Sudoku files (*.sud)|*.sud|Textual Sudoku Files (*.txt)|*.txt|All files (*.*)|*.*";
            // 
            // clearTimer
            // 
            this.clearTimer.Interval = 400;
            this.clearTimer.Tick += new System.EventHandler(this.clearTimer_Tick);
            // 
            // toolBar1
            // 
            this.toolBar1.Buttons.Add(this.tbColours);
            this.toolBar1.Buttons.Add(this.tbUndo);
            this.toolBar1.Buttons.Add(this.tbRedo);
            this.toolBar1.Buttons.Add(this.tbHint);
            this.toolBar1.Buttons.Add(this.tbColour1);
            this.toolBar1.Buttons.Add(this.tbColour2);
            this.toolBar1.Buttons.Add(this.tbColour3);
            this.toolBar1.Buttons.Add(this.tbColour4);
            this.toolBar1.ImageList = this.imgsToolbar;
            this.toolBar1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.toolBar1.Name = "toolBar1";
            this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
            // 
            // tbColours
            // 
            this.tbColours.ImageIndex = 3;
            // 
            // tbUndo
            // 
            this.tbUndo.ImageIndex = 0;
            // 
            // tbRedo
            // 
            this.tbRedo.ImageIndex = 1;
            // 
            // tbHint
            // 
            this.tbHint.ImageIndex = 2;
            this.tbHint.ToolTipText = "Hint";
            // 
            // tbColour1
            // 
            this.tbColour1.ImageIndex = 4;
            this.tbColour1.Pushed = true;
            this.tbColour1.Visible = false;
            // 
            // tbColour2
            // 
            this.tbColour2.ImageIndex = 5;
            this.tbColour2.Visible = false;
            // 
            // tbColour3
            // 
            this.tbColour3.ImageIndex = 6;
            this.tbColour3.Visible = false;
            // 
            // tbColour4
            // 
            this.tbColour4.ImageIndex = 7;
            this.tbColour4.Visible = false;
            // 
            // imgsToolbar
            // 
            this.imgsToolbar.Images.Clear();
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource"))));
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource1"))));
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource2"))));
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource3"))));
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource4"))));
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource5"))));
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource6"))));
            this.imgsToolbar.Images.Add(((System.Drawing.Image)(resources.GetObject("resource7"))));
            // 
            // menuDraw
            // 
            this.menuDraw.MenuItems.Add(this.menuDrawClear);
            // 
            // menuDrawClear
            // 
            this.menuDrawClear.Text = "Clear";
            // 
            // timerTime
            // 
            this.timerTime.Enabled = true;
            this.timerTime.Interval = 1000;
            this.timerTime.Tick += new System.EventHandler(this.timerTime_Tick);
            // 
            // lblNumber
            // 
            this.lblNumber.AlignRight = true;
            this.lblNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))));
            this.lblNumber.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblNumber.Location = new System.Drawing.Point(218, 248);
            this.lblNumber.Name = "lblNumber";
            this.lblNumber.Size = new System.Drawing.Size(22, 20);
            this.lblNumber.TabIndex = 6;
            this.lblNumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmMain_KeyDown);
            this.lblNumber.MouseUp += new System.Windows.Forms.MouseEventHandler(this.frmMain_MouseUp);
            // 
            // lblStatus
            // 
            this.lblStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right))));
            this.lblStatus.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold);
            this.lblStatus.Location = new System.Drawing.Point(0, 248);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(212, 19);
            this.lblStatus.TabIndex = 3;
            this.lblStatus.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmMain_KeyDown);
            this.lblStatus.MouseUp += new System.Windows.Forms.MouseEventHandler(this.frmMain_MouseUp);
            // 
            // pictureBox1
            // 
            this.pictureBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(240, 245);
            this.pictureBox1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MousePressed);
            this.pictureBox1.Resize += new System.EventHandler(this.pictureBox1_Resize);
            this.pictureBox1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MouseReleased);
            this.pictureBox1.Paint += new System.Windows.Forms.PaintEventHandler(this.pictureBox1_Paint);
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 268 + this.toolBar1.Height);
            this.Controls.Add(this.lblNumber);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.toolBar1);
            this.Menu = this.mainMenu;
            this.Name = "frmMain";
            this.Text = "Pocket Sudoku";
            this.Deactivate += new System.EventHandler(this.frmMain_Deactivate);
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.frmMain_MouseUp);
            this.Closed += new System.EventHandler(this.frmMain_Closed);
            this.Activated += new System.EventHandler(this.frmMain_Activated);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmMain_Closing);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmMain_KeyDown);
            this.ResumeLayout(false);

		}
		#endregion

		#endregion
	}
}
