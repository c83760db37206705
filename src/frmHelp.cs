/*
 * A form showing the language's HelpText in a read-only, vertically scrolling text box, titled by
 * HelpHelp.
 */
using System.Windows.Forms;

namespace PocketSudoku
{
	public class frmHelp : Form
	{
		private TextBox txtHelp;

		private void InitializeComponent()
		{
			this.txtHelp = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// txtHelp
			// 
			this.txtHelp.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txtHelp.Multiline = true;
			this.txtHelp.ReadOnly = true;
			this.txtHelp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtHelp.TabStop = false;
			// 
			// frmHelp
			// 
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.txtHelp);
			this.Name = "frmHelp";
			this.ResumeLayout(false);
		}

		public frmHelp(XmlFile language)
		{
			InitializeComponent();
			this.Text = language["HelpHelp"];
			txtHelp.Text = language["HelpText"];
		}
	}
}
