/*
 * Modal dialog that asks for a player name, offering earlier names in an editable combo and
 * listing the game's details with labels from the language file. GetName creates the dialog, shows
 * it and returns whatever text the combo holds once it closes.
 */
using System.Windows.Forms;
using System.Drawing;

namespace PocketSudoku
{
	public class frmAddStatistics : Form
	{
		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.MainMenu mainMenu1;

		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.ComboBox cboName;

		private System.Windows.Forms.Label lblInfo;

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
			this.lblName = new System.Windows.Forms.Label();
			this.cboName = new System.Windows.Forms.ComboBox();
			this.lblInfo = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(3, 3 + 6);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(234, 20);
			this.lblName.Text = "Enter your name";

			this.cboName.DropDownStyle = ComboBoxStyle.DropDown;
			this.cboName.Location = new System.Drawing.Point(3, 3 + 6 + 23);
			this.cboName.Name = "cboName";
			this.cboName.Size = new System.Drawing.Size(234, 22);
			this.cboName.TabIndex = 3;
			this.cboName.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtName_KeyUp);

			this.lblInfo.Location = new System.Drawing.Point(3, 3 + 6 + 23 + 25);
			this.lblInfo.Name = "lblInfo";
			this.lblInfo.Size = new System.Drawing.Size(234, 211);
			this.lblInfo.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top | AnchorStyles.Bottom;
			//
			// frmAddStatistics
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.lblInfo);
			this.Controls.Add(this.cboName);
			this.Controls.Add(this.lblName);
			this.Menu = this.mainMenu1;
			this.Name = "frmAddStatistics";
			this.Text = "Statistics";
			this.ResumeLayout(false);
		}

		public frmAddStatistics(string[] names, Statistics stat, XmlFile language)
		{
			this.InitializeComponent();

			foreach (string name in names)
				this.cboName.Items.Add(name);
			// The first offered name is preselected, so pressing Return at once reuses it.
			if (cboName.Items.Count > 0) cboName.SelectedIndex = 0;
			this.Text = language["AddStatisticsTitle"];
			this.lblName.Text = language["AddStatisticsEnterYourName"];
			// SectorDimensions is concatenated through its ToString, which gives text such as 3x2.
			this.lblInfo.Text = language["StatisticsDate"] + ": " + stat.dateTime + "\r\n" +
				language["StatisticsTime"] + ": " + stat.Time + "\r\n" +
				language["StatisticsDifficulty"] + ": " + EnumUtils.ToString(stat.Difficulty, language) + "\r\n" +
				language["StatisticsPencilMarks"] + ": " + EnumUtils.ToString(stat.PencilMarkMode, language) + "\r\n" +
				language["StatisticsSize"] + ": " + stat.SectorDimensions + "\r\n" +
				language["StatisticsDiagonals"] + ": " + (stat.Diagonals ? language["StatisticsYes"] : language["StatisticsNo"]) + "\r\n" +
				language["StatisticsSquiggly"] + ": " + (stat.Squiggly ? language["StatisticsYes"] : language["StatisticsNo"]) + "\r\n" +
				language["StatisticsHints"] + ": " + (stat.UsedHints ? language["StatisticsYes"] : language["StatisticsNo"]);
			cboName.Focus();
		}

		public static string GetName(string[] names, Statistics stat, XmlFile language)
		{
			using (frmAddStatistics f = new frmAddStatistics(names, stat, language))
			{
				f.ShowDialog();
				// A form shown with ShowDialog is not disposed by Close, so the combo text is
				// still readable here before the using block disposes the form.
				return f.cboName.Text;
			}
		}

		private void txtName_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return) Close();
		}
	}
}
