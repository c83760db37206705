namespace PocketSudoku
{
    public partial class frmNewHighScore
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.Label lblInfo;
        private System.Windows.Forms.ComboBox cbName;

        protected override void Dispose( bool disposing )
        {
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.lblInfo = new System.Windows.Forms.Label();
            this.cbName = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // lblInfo
            // 

            this.lblInfo.Location = new System.Drawing.Point( 3, 9 );
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size( 234, 89 );
            this.lblInfo.Text = "Congratulations! You scored a new high score!";
            // 
            // cbName
            // 
            this.cbName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown;
            this.cbName.Location = new System.Drawing.Point( 3, 100 );
            this.cbName.Name = "cbName";
            this.cbName.Size = new System.Drawing.Size( 234, 22 );
            this.cbName.TabIndex = 3;
            this.cbName.KeyUp += new System.Windows.Forms.KeyEventHandler( this.txtName_KeyUp );
            // 
            // frmNewHighScore
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF( 96f, 96f );
            this.ClientSize = new System.Drawing.Size( 240, 268 );
            this.Controls.Add( this.cbName );
            this.Controls.Add( lblInfo );
            this.Menu = this.mainMenu1;
            this.Name = "frmNewHighScore";
            this.Text = "New High Score!";
            this.ResumeLayout( false );
        }

        #endregion
    }
}
