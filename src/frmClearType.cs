/*
 * Modal dialog asking how to handle disabled ClearType. The constructor swaps the designer text
 * for localized strings. Display shows the form, frees its picture and returns the radio-button
 * choice.
 */
using System.Drawing;
using System.Windows.Forms;

namespace PocketSudoku
{
	public class frmClearType : Form
	{
		private System.ComponentModel.IContainer components;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Designable Code

		private MainMenu mainMenu1;
		private Label lblDetected;
		private RadioButton btnSystemWide;
		private RadioButton btnPSOnly;
		private RadioButton btnDisabled;
		private PictureBox pictureBox1;
		private Label lblPrefs;

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmClearType));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.lblDetected = new System.Windows.Forms.Label();
			this.btnSystemWide = new System.Windows.Forms.RadioButton();
			this.btnPSOnly = new System.Windows.Forms.RadioButton();
			this.btnDisabled = new System.Windows.Forms.RadioButton();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.lblPrefs = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lblDetected
			// 
			this.lblDetected.Location = new System.Drawing.Point(3, 0);
			this.lblDetected.Name = "lblDetected";
			this.lblDetected.Size = new System.Drawing.Size(237, 66);
			this.lblDetected.Text = "Pocket Sudoku has detected that ClearType is disabled in your system. Enable it to" +
				" improve the visual performance of Pocket Sudoku.";
			// 
			// btnSystemWide
			// 
			this.btnSystemWide.Location = new System.Drawing.Point(3, 69);
			this.btnSystemWide.Name = "btnSystemWide";
			this.btnSystemWide.Size = new System.Drawing.Size(234, 20);
			this.btnSystemWide.TabIndex = 1;
			this.btnSystemWide.TabStop = false;
			this.btnSystemWide.Text = "Enable ClearType system-wide";
			// 
			// btnPSOnly
			// 
			this.btnPSOnly.Checked = true;
			this.btnPSOnly.Location = new System.Drawing.Point(3, 86);
			this.btnPSOnly.Name = "btnPSOnly";
			this.btnPSOnly.Size = new System.Drawing.Size(234, 20);
			this.btnPSOnly.TabIndex = 2;
			this.btnPSOnly.Text = "Enable for Pocket Sudoku only";
			// 
			// btnDisabled
			// 
			this.btnDisabled.Location = new System.Drawing.Point(3, 103);
			this.btnDisabled.Name = "btnDisabled";
			this.btnDisabled.Size = new System.Drawing.Size(234, 20);
			this.btnDisabled.TabIndex = 3;
			this.btnDisabled.TabStop = false;
			this.btnDisabled.Text = "Leave disabled (not recommended)";
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(52, 129);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(185, 121);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			// 
			// lblPrefs
			// 
			this.lblPrefs.Location = new System.Drawing.Point(3, 248);
			this.lblPrefs.Name = "lblPrefs";
			this.lblPrefs.Size = new System.Drawing.Size(234, 20);
			this.lblPrefs.Text = "You can change this in the preferences";
			// 
			// frmClearType
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.lblPrefs);
			this.Controls.Add(this.pictureBox1);
			this.Controls.Add(this.btnDisabled);
			this.Controls.Add(this.btnPSOnly);
			this.Controls.Add(this.btnSystemWide);
			this.Controls.Add(this.lblDetected);
			this.Menu = this.mainMenu1;
			this.Name = "frmClearType";
			this.Text = "ClearType is disabled";
			this.ResumeLayout(false);
		}

		#endregion

		#region Constructor

		public frmClearType(XmlFile language)
		{
			InitializeComponent();

			this.Text = language["ClearTypeTitle"];
			lblDetected.Text = language["ClearTypeText"];
			btnSystemWide.Text = language["ClearTypeEnableSystem"];
			btnPSOnly.Text = language["ClearTypeEnableSudoku"];
			btnDisabled.Text = language["ClearTypeLeaveDisabled"];
			lblPrefs.Text = language["ClearTypePreferences"];
		}

		#endregion

		#region GetAnswer()

		/// <summary>
		/// The buttons are checked in order. Null comes back only if no button is checked; the
		/// designer starts with btnPSOnly checked.
		/// </summary>
		public ClearTypeAction GetAnswer()
		{
			if (btnSystemWide.Checked)
				return ClearTypeAction.EnableSystemWide;
			else if (btnPSOnly.Checked)
				return ClearTypeAction.EnablePocketSudoku;
			else if (btnDisabled.Checked)
				return ClearTypeAction.LeaveDisabled;
			else
				return ClearTypeAction.Null;
		}

		#endregion

		#region static Display()

		public static ClearTypeAction Display(XmlFile language)
		{
			using (frmClearType dlg = new frmClearType(language))
			{
				dlg.ShowDialog();
				// The image is released while the form still exists, so GetAnswer can still read
				// the buttons before using disposes the dialog.
				dlg.pictureBox1.Image.Dispose();

				return dlg.GetAnswer();
			}
		}

		#endregion
	}
}
