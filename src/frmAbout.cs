/*
 * A form whose centred label fills it and shows the language's AboutText, titled by its HelpAbout
 * entry.
 */
using System.Windows.Forms;

namespace PocketSudoku
{
	public class frmAbout : Form
	{
		private Label lblAbout;

		private void InitializeComponent()
		{
			this.lblAbout = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// lblAbout
			// 
			this.lblAbout.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblAbout.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// frmAbout
			// 
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.lblAbout);
			this.Name = "frmAbout";
			this.ResumeLayout(false);
		}

		public frmAbout(XmlFile language)
		{
			InitializeComponent();
			this.Text = language["HelpAbout"];
			lblAbout.Text = language["AboutText"];
		}
	}
}
