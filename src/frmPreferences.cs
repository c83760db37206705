/*
 * Modal preferences dialog with game, language and ClearType tabs. Display copies a Settings
 * object into the controls, shows the form, and then copies the controls back into the same object
 * however the dialog was closed. The language list is built from the XML files in a Languages
 * folder beside the executable. Every caption is replaced with an entry from the language file.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using System.Reflection;

namespace PocketSudoku
{
	public class frmPreferences : Form
	{
		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.TabControl SettingsTabControl;
		private System.Windows.Forms.TabPage GameTabPage;

		private System.Windows.Forms.CheckBox cbSkipNumbers;
		private System.Windows.Forms.CheckBox cbMistake;

		private System.Windows.Forms.NumericUpDown nudUndo;
		private System.Windows.Forms.Label lblMaxUR;

		private System.Windows.Forms.NumericUpDown nudClearDelay;
		private System.Windows.Forms.Label lblClearTime;

		private System.Windows.Forms.TabPage LanguageTabPage;

		private System.Windows.Forms.Label lblGetMore;
		private System.Windows.Forms.ComboBox comboLang;
		private System.Windows.Forms.Label lblLang;

		private System.Windows.Forms.TabPage ClearTypeTabPage;
		private System.Windows.Forms.Label lblClearType;
		private System.Windows.Forms.RadioButton btnDisabled;
		private System.Windows.Forms.RadioButton btnPocketSudoku;
		private System.Windows.Forms.RadioButton btnSystemWide;
		private System.Windows.Forms.CheckBox cbAutoPause;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.SettingsTabControl = new System.Windows.Forms.TabControl();
			// 
			// GameTabPage
			// 
			this.GameTabPage = new System.Windows.Forms.TabPage();
			this.cbAutoPause = new System.Windows.Forms.CheckBox();
			this.cbSkipNumbers = new System.Windows.Forms.CheckBox();
			this.cbMistake = new System.Windows.Forms.CheckBox();
			this.nudUndo = new System.Windows.Forms.NumericUpDown();
			this.lblMaxUR = new System.Windows.Forms.Label();
			this.nudClearDelay = new System.Windows.Forms.NumericUpDown();
			this.lblClearTime = new System.Windows.Forms.Label();
			// 
			// LanguageTabPage
			// 
			this.LanguageTabPage = new System.Windows.Forms.TabPage();
			this.lblGetMore = new System.Windows.Forms.Label();
			this.comboLang = new System.Windows.Forms.ComboBox();
			this.lblLang = new System.Windows.Forms.Label();
			// ClearTypeTabPage
			// 
			this.ClearTypeTabPage = new System.Windows.Forms.TabPage();
			this.btnDisabled = new System.Windows.Forms.RadioButton();
			this.btnPocketSudoku = new System.Windows.Forms.RadioButton();
			this.btnSystemWide = new System.Windows.Forms.RadioButton();
			this.lblClearType = new System.Windows.Forms.Label();
			this.SettingsTabControl.SuspendLayout();
			this.GameTabPage.SuspendLayout();
			this.LanguageTabPage.SuspendLayout();
			this.ClearTypeTabPage.SuspendLayout();
			this.SuspendLayout();
			// 
			// SettingsTabControl
			// 
			this.SettingsTabControl.Controls.Add(this.GameTabPage);
			this.SettingsTabControl.Controls.Add(this.LanguageTabPage);
			this.SettingsTabControl.Controls.Add(this.ClearTypeTabPage);
			this.SettingsTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.SettingsTabControl.Location = new System.Drawing.Point(0, 0);
			this.SettingsTabControl.Name = "SettingsTabControl";
			this.SettingsTabControl.SelectedIndex = 0;
			this.SettingsTabControl.Size = new System.Drawing.Size(240, 268);
			this.SettingsTabControl.TabIndex = 25;
			// 
			// GameTabPage
			// 
			this.GameTabPage.Controls.Add(this.cbAutoPause);
			this.GameTabPage.Controls.Add(this.cbSkipNumbers);
			this.GameTabPage.Controls.Add(this.cbMistake);
			this.GameTabPage.Controls.Add(this.nudUndo);
			this.GameTabPage.Controls.Add(this.lblMaxUR);
			this.GameTabPage.Controls.Add(this.nudClearDelay);
			this.GameTabPage.Controls.Add(this.lblClearTime);
			this.GameTabPage.Location = new System.Drawing.Point(0, 0);
			this.GameTabPage.Name = "GameTabPage";
			this.GameTabPage.Size = new System.Drawing.Size(240, 245);
			this.GameTabPage.Text = "Game";
			// 
			// cbAutoPause
			// 
			this.cbAutoPause.Checked = true;
			this.cbAutoPause.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbAutoPause.Location = new System.Drawing.Point(7, 147);
			this.cbAutoPause.Name = "cbAutoPause";
			this.cbAutoPause.Size = new System.Drawing.Size(226, 16);
			this.cbAutoPause.TabIndex = 29;
			this.cbAutoPause.Text = "Automatic pause";
			// 
			// cbSkipNumbers
			// 
			this.cbSkipNumbers.Location = new System.Drawing.Point(7, 125);
			this.cbSkipNumbers.Name = "cbSkipNumbers";
			this.cbSkipNumbers.Size = new System.Drawing.Size(226, 16);
			this.cbSkipNumbers.TabIndex = 26;
			this.cbSkipNumbers.Text = "Skip numbers when scrolling";
			// 
			// cbMistake
			// 
			this.cbMistake.Location = new System.Drawing.Point(7, 103);
			this.cbMistake.Name = "cbMistake";
			this.cbMistake.Size = new System.Drawing.Size(226, 16);
			this.cbMistake.TabIndex = 25;
			this.cbMistake.Text = "Allow mistakes";
			// 
			// nudUndo
			// 
			this.nudUndo.Location = new System.Drawing.Point(157, 75);
			this.nudUndo.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.nudUndo.Name = "nudUndo";
			this.nudUndo.Size = new System.Drawing.Size(80, 22);
			this.nudUndo.TabIndex = 24;
			this.nudUndo.Value = new decimal(new int[] {
            20,
            0,
            0,
            0});
			// 
			// lblMaxUR
			// 
			this.lblMaxUR.Location = new System.Drawing.Point(3, 63);
			this.lblMaxUR.Name = "lblMaxUR";
			this.lblMaxUR.Size = new System.Drawing.Size(235, 18);
			this.lblMaxUR.Text = "Maximal undo/redo depth";
			// 
			// nudClearDelay
			// 
			this.nudClearDelay.Location = new System.Drawing.Point(158, 38);
			this.nudClearDelay.Maximum = new decimal(new int[] {
            5000,
            0,
            0,
            0});
			this.nudClearDelay.Minimum = new decimal(new int[] {
            100,
            0,
            0,
            0});
			this.nudClearDelay.Name = "nudClearDelay";
			this.nudClearDelay.Size = new System.Drawing.Size(80, 22);
			this.nudClearDelay.TabIndex = 23;
			this.nudClearDelay.Value = new decimal(new int[] {
            400,
            0,
            0,
            0});
			// 
			// lblClearTime
			// 
			this.lblClearTime.Location = new System.Drawing.Point(5, 4);
			this.lblClearTime.Name = "lblClearTime";
			this.lblClearTime.Size = new System.Drawing.Size(232, 47);
			this.lblClearTime.Text = "Time to hold to perform alternate action (clear, toggle pencil marks) (ms)";
			// 
			// LanguageTabPage
			// 
			this.LanguageTabPage.Controls.Add(this.lblGetMore);
			this.LanguageTabPage.Controls.Add(this.comboLang);
			this.LanguageTabPage.Controls.Add(this.lblLang);
			this.LanguageTabPage.Location = new System.Drawing.Point(0, 0);
			this.LanguageTabPage.Name = "LanguageTabPage";
			this.LanguageTabPage.Size = new System.Drawing.Size(240, 245);
			this.LanguageTabPage.Text = "Language";
			// 
			// lblGetMore
			// 
			this.lblGetMore.Location = new System.Drawing.Point(3, 41);
			this.lblGetMore.Name = "lblGetMore";
			this.lblGetMore.Size = new System.Drawing.Size(233, 60);
			this.lblGetMore.Text = "Get more translations from http://translations.example";
			// 
			// comboLang
			// 
			this.comboLang.Location = new System.Drawing.Point(74, 7);
			this.comboLang.Name = "comboLang";
			this.comboLang.Size = new System.Drawing.Size(163, 22);
			this.comboLang.TabIndex = 24;
			// 
			// lblLang
			// 
			this.lblLang.Location = new System.Drawing.Point(3, 9);
			this.lblLang.Name = "lblLang";
			this.lblLang.Size = new System.Drawing.Size(100, 20);
			this.lblLang.Text = "Language";
			// 
			// ClearTypeTabPage
			// 
			this.ClearTypeTabPage.Controls.Add(this.btnDisabled);
			this.ClearTypeTabPage.Controls.Add(this.btnPocketSudoku);
			this.ClearTypeTabPage.Controls.Add(this.btnSystemWide);
			this.ClearTypeTabPage.Controls.Add(this.lblClearType);
			this.ClearTypeTabPage.Location = new System.Drawing.Point(0, 0);
			this.ClearTypeTabPage.Name = "ClearTypeTabPage";
			this.ClearTypeTabPage.Size = new System.Drawing.Size(240, 245);
			this.ClearTypeTabPage.Text = "ClearType";
			// 
			// btnDisabled
			// 
			this.btnDisabled.Location = new System.Drawing.Point(3, 78);
			this.btnDisabled.Name = "btnDisabled";
			this.btnDisabled.Size = new System.Drawing.Size(234, 20);
			this.btnDisabled.TabIndex = 6;
			this.btnDisabled.TabStop = false;
			this.btnDisabled.Text = "Leave disabled (not recommended)";
			// 
			// btnPocketSudoku
			// 
			this.btnPocketSudoku.Checked = true;
			this.btnPocketSudoku.Location = new System.Drawing.Point(3, 61);
			this.btnPocketSudoku.Name = "btnPocketSudoku";
			this.btnPocketSudoku.Size = new System.Drawing.Size(234, 20);
			this.btnPocketSudoku.TabIndex = 5;
			this.btnPocketSudoku.Text = "Enable for Pocket Sudoku only";
			// 
			// btnSystemWide
			// 
			this.btnSystemWide.Location = new System.Drawing.Point(3, 44);
			this.btnSystemWide.Name = "btnSystemWide";
			this.btnSystemWide.Size = new System.Drawing.Size(234, 20);
			this.btnSystemWide.TabIndex = 4;
			this.btnSystemWide.TabStop = false;
			this.btnSystemWide.Text = "Enable ClearType system-wide";
			// 
			// lblClearType
			// 
			this.lblClearType.Location = new System.Drawing.Point(7, 4);
			this.lblClearType.Name = "lblClearType";
			this.lblClearType.Size = new System.Drawing.Size(226, 37);
			this.lblClearType.Text = "Action to take when ClearType is disabled:";
			// 
			// frmPreferences
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.SettingsTabControl);
			this.Menu = this.mainMenu1;
			this.Name = "frmPreferences";
			this.Text = "Preferences";
			this.SettingsTabControl.ResumeLayout(false);
			this.GameTabPage.ResumeLayout(false);
			this.LanguageTabPage.ResumeLayout(false);
			this.ClearTypeTabPage.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		public static void Display(Settings settings, XmlFile language)
		{
			using (frmPreferences f = new frmPreferences(language))
			{
				// Runs after construction and before ShowDialog so that the controls start from
				// the current values instead of the designer defaults.
				f.SetSettings(settings);
				f.ShowDialog();
				f.GetSettings(settings);
			}
		}

        public frmPreferences(XmlFile language)
        {
            // The controls must exist before their texts are replaced below.
            this.InitializeComponent();
            this.Text = language["PreferencesTitle"];
            this.GameTabPage.Text = language["PreferencesGameGroup"];
            this.lblClearTime.Text = language["PreferencesAlternateAction"];
            this.lblMaxUR.Text = language["PreferencesMaximalUndo"];
            this.cbMistake.Text = language["PreferencesAllowMistakes"];
            this.cbSkipNumbers.Text = language["PreferencesSkipNumbers"];
            this.cbAutoPause.Text = language["PreferencesAutoPause"];
            this.LanguageTabPage.Text = language["PreferencesLanguageGroup"];
            this.lblLang.Text = language["PreferencesLanguage"];
            // The entry is used as a format string, so any literal braces in it must be doubled.
            this.lblGetMore.Text = string.Format(language["PreferencesGetMoreLanguages"], "http://www.game-site.example/sudoku");
            this.ClearTypeTabPage.Text = language["PreferencesClearTypeGroup"];
            this.lblClearType.Text = language["PreferencesClearTypeInfo"];
            this.btnSystemWide.Text = language["PreferencesClearTypeEnableSystem"];
            this.btnPocketSudoku.Text = language["PreferencesClearTypeEnableSudoku"];
            this.btnDisabled.Text = language["PreferencesClearTypeDisable"];
        }

		public void BuildLangCombo(string selected)
		{
			comboLang.Items.Clear();
			try
			{
				// Path of the running module, whose folder is expected to hold a Languages
				// subfolder.
				string path = Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName;
				path = Path.GetDirectoryName(path) + "\\Languages\\";
				string[] files = Directory.GetFiles(path, "*.xml");
				int selectedIndex = 0;
				foreach (string file in files)
				{
					string name = Path.GetFileNameWithoutExtension(file);
					int index = comboLang.Items.Add(name);
					// The file whose name matches selected is chosen, and otherwise the first file
					// stays selected.
					if (name == selected) selectedIndex = index;
				}
				// With no files, index 0 is out of range and the exception is swallowed, which
				// leaves the combo empty.
				comboLang.SelectedIndex = selectedIndex;
			}
			catch (Exception) { }
		}

		public void SetSettings(Settings settings)
		{
			// NumericUpDown throws for a value outside its range, so ClearDelay must be 100 to
			// 5000 and UndoDepth must be at least 1 and at most the default maximum of 100.
			nudClearDelay.Value = settings.ClearDelay;
			nudUndo.Value = settings.UndoDepth;
			cbMistake.Checked = settings.AllowMistakes;
			cbSkipNumbers.Checked = settings.SkipNumbers;
            cbAutoPause.Checked = settings.AutoPause;
			switch (settings.ClearType)
			{
				// Null shares the per-application case, matching the radio button that is checked
				// by default.
				case ClearTypeAction.Null:
				case ClearTypeAction.EnablePocketSudoku:
					btnPocketSudoku.Checked = true; break;
				case ClearTypeAction.EnableSystemWide:
					btnSystemWide.Checked = true; break;
				case ClearTypeAction.LeaveDisabled:
					btnDisabled.Checked = true; break;
			}
			BuildLangCombo(settings.Language);
		}

		public void GetSettings(Settings settings)
		{
			settings.ClearDelay = Convert.ToInt32(nudClearDelay.Value);
			settings.UndoDepth = Convert.ToInt32(nudUndo.Value);
			settings.AllowMistakes = cbMistake.Checked;
			settings.SkipNumbers = cbSkipNumbers.Checked;
            settings.AutoPause = cbAutoPause.Checked;
			// If no radio button is checked, ClearType keeps its previous value.
			if (btnPocketSudoku.Checked) settings.ClearType = ClearTypeAction.EnablePocketSudoku;
			else if (btnSystemWide.Checked) settings.ClearType = ClearTypeAction.EnableSystemWide;
			else if (btnDisabled.Checked) settings.ClearType = ClearTypeAction.LeaveDisabled;
			// The language is stored as the file name shown in the combo, without its .xml
			// extension.
			settings.Language = comboLang.Text;
		}
	}
}
