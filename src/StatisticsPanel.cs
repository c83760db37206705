/*
 * A bordered, fixed-layout panel of nine labels showing one record's name, time, difficulty,
 * pencil-mark mode, size and date as text. Three option flags are shown by colour instead of text.
 * The caller builds it with a language lookup, then pushes each value through its setter.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PocketSudoku {
	public class StatisticsPanel : UserControl {
		#region Designer variables
		private System.ComponentModel.IContainer components;
		private Label lblName;
		private Label lblTime;
		private Label lblDifficulty;
		private Label lblPencilmarks;
		private Label lblSize;
		private Label lblDiagonals;
		private Label lblSquiggly;
		private Label lblHints;
		private Label lblDate;
		#endregion

		protected override void Dispose(bool disposing) {
			if (disposing && (components != null))
				components.Dispose();
			base.Dispose(disposing);
		}

		#region Designer code
		private void InitializeComponent() {
			this.lblName = new System.Windows.Forms.Label();
			this.lblTime = new System.Windows.Forms.Label();
			this.lblDifficulty = new System.Windows.Forms.Label();
			this.lblPencilmarks = new System.Windows.Forms.Label();
			this.lblSize = new System.Windows.Forms.Label();
			this.lblDiagonals = new System.Windows.Forms.Label();
			this.lblSquiggly = new System.Windows.Forms.Label();
			this.lblHints = new System.Windows.Forms.Label();
			this.lblDate = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(0, 0);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(170, 20);
			this.lblName.Text = "Alex Sample";
			// 
			// lblTime
			// 
			this.lblTime.Location = new System.Drawing.Point(169, 0);
			this.lblTime.Name = "lblTime";
			this.lblTime.Size = new System.Drawing.Size(60, 20);
			this.lblTime.Text = "00:00:00";
			// 
			// lblDifficulty
			// 
			this.lblDifficulty.Location = new System.Drawing.Point(0, 20);
			this.lblDifficulty.Name = "lblDifficulty";
			this.lblDifficulty.Size = new System.Drawing.Size(65, 20);
			this.lblDifficulty.Text = "Very Easy";
			// 
			// lblPencilmarks
			// 
			this.lblPencilmarks.Location = new System.Drawing.Point(71, 20);
			this.lblPencilmarks.Name = "lblPencilmarks";
			this.lblPencilmarks.Size = new System.Drawing.Size(99, 20);
			this.lblPencilmarks.Text = "Semi Automatic";
			// 
			// lblSize
			// 
			this.lblSize.Location = new System.Drawing.Point(169, 20);
			this.lblSize.Name = "lblSize";
			this.lblSize.Size = new System.Drawing.Size(60, 20);
			this.lblSize.Text = "3x3";
			// 
			// lblDiagonals
			// 
			this.lblDiagonals.ForeColor = System.Drawing.SystemColors.GrayText;
			this.lblDiagonals.Location = new System.Drawing.Point(0, 40);
			this.lblDiagonals.Name = "lblDiagonals";
			this.lblDiagonals.Size = new System.Drawing.Size(65, 20);
			this.lblDiagonals.Text = "Diagonals";
			// 
			// lblSquiggly
			// 
			this.lblSquiggly.ForeColor = System.Drawing.SystemColors.GrayText;
			this.lblSquiggly.Location = new System.Drawing.Point(71, 40);
			this.lblSquiggly.Name = "lblSquiggly";
			this.lblSquiggly.Size = new System.Drawing.Size(65, 20);
			this.lblSquiggly.Text = "Squiggly";
			// 
			// lblHints
			// 
			this.lblHints.ForeColor = System.Drawing.SystemColors.GrayText;
			this.lblHints.Location = new System.Drawing.Point(169, 39);
			this.lblHints.Name = "lblHints";
			this.lblHints.Size = new System.Drawing.Size(65, 20);
			this.lblHints.Text = "Hints";
			// 
			// lblDate
			// 
			this.lblDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblDate.Location = new System.Drawing.Point(-1, 60);
			this.lblDate.Name = "lblDate";
			this.lblDate.Size = new System.Drawing.Size(229, 20);
			this.lblDate.Text = "2008-01-01 00:00:00";
			// 
			// StatisticsPanel
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.BackColor = System.Drawing.SystemColors.Window;
			this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Controls.Add(this.lblDate);
			this.Controls.Add(this.lblHints);
			this.Controls.Add(this.lblSquiggly);
			this.Controls.Add(this.lblDiagonals);
			this.Controls.Add(this.lblSize);
			this.Controls.Add(this.lblPencilmarks);
			this.Controls.Add(this.lblDifficulty);
			this.Controls.Add(this.lblTime);
			this.Controls.Add(this.lblName);
			this.Name = "StatisticsPanel";
			this.Size = new System.Drawing.Size(227, 78);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// InitializeComponent must run first, since it creates the labels that the localized
		/// captions are written into.
		/// </summary>
		public StatisticsPanel(XmlFile language) {
			InitializeComponent();

			lblDiagonals.Text = language["StatisticsDiagonals"];
			lblSquiggly.Text = language["StatisticsSquiggly"];
			lblHints.Text = language["StatisticsHints"];
		}

		public void SetName(string name) {
			lblName.Text = name;
		}

		public void SetTime(string time) {
			lblTime.Text = time;
		}

		public void SetDifficulty(string diff) {
			lblDifficulty.Text = diff;
		}

		public void SetPencilmarks(string pm) {
			lblPencilmarks.Text = pm;
		}

		public void SetSize(string size) {
			lblSize.Text = size;
		}

		/// <summary>
		/// The label text stays fixed; only the colour changes, with ControlText meaning on and
		/// GrayText meaning off, which matches the designer's starting state.
		/// </summary>
		public void SetDiagonals(bool diagonals) {
			lblDiagonals.ForeColor = (diagonals ? SystemColors.ControlText : SystemColors.GrayText);
		}

		public void SetSquiggly(bool squiggly) {
			lblSquiggly.ForeColor = (squiggly ? SystemColors.ControlText : SystemColors.GrayText);
		}

		public void SetHints(bool hints) {
			lblHints.ForeColor = (hints ? SystemColors.ControlText : SystemColors.GrayText);
		}

		public void SetDate(DateTime date) {
			// ToString() with no format uses the current culture's default date and time pattern.
			lblDate.Text = date.ToString();
		}
	}
}
