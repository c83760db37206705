/*
 * Shows a dialog after a new high score and fills an editable combo box with up to ten recent
 * names from recenthighs.xml beside the executable. Display shows the form modally, then saves and
 * returns whatever text the combo holds. Saving moves that name to the front of the stored list.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using System.IO;

namespace PocketSudoku
{
    public partial class frmNewHighScore : Form
    {
        /// <summary>
        /// Recent names stored under keys n1 to n10, with n1 the newest.
        /// </summary>
        private XmlFile entries;

        private string filename;

        public frmNewHighScore( XmlFile lang, TimeSpan time )
        {
            InitializeComponent();

            this.lblInfo.Text = string.Format( lang.Get( "HighScoreText" ), time.ToString( ) );

            // Builds the directory of the executing module, ending in a backslash.
            string path = Assembly.GetExecutingAssembly( ).GetModules( )[0].FullyQualifiedName;
            path = Path.GetDirectoryName( path ) + '\\';
            this.filename = path + "recenthighs.xml";

            this.entries = new XmlFile( );
            // The list is loaded and the first name preselected only if the file opens; otherwise
            // the combo starts empty.
            if( entries.Open( this.filename ) )
            {
                LoadList( );

                if( this.cbName.Items.Count > 0 )
                {
                    this.cbName.SelectedIndex = 0;
                }
            }
            this.cbName.Focus( );
        }

        public static string Display( XmlFile lang, TimeSpan time )
        {
            using( frmNewHighScore form = new frmNewHighScore( lang, time ) )
            {
                form.ShowDialog( );
                // SaveList runs once ShowDialog returns, however the dialog was closed.
                form.SaveList( );

                return form.GetName( );
            }
        }

        private void SaveList( )
        {
            string name = GetName( );

            // Find out where we should insert this into our recent names,
            // so we don't have doubles in our list.
            string entry = this.entries.ContainsValue( name );
            int idx;

            // The name is not yet stored, so the shift starts at slot 10 and the old tenth name is
            // dropped.
            if( entry == "" )
            {
                idx = 10;
            }
            else
            {
                // The returned key such as "n4" loses its first character to give 4. The existing
                // copy is then overwritten by the shift instead of being duplicated.
                entry = entry.Remove( 0, 1 );
                idx = int.Parse( entry );
            }

            // For idx 4 this sets n4=n3, n3=n2 and n2=n1, freeing n1 for the new name.
            for( int n = idx; n > 1; n-- )
            {
                entries.Set( "n" + n.ToString( ), entries.Get( "n" + ( n - 1 ).ToString( ) ) );
            }

            entries.Set( "n1", name );

            entries.Save( this.filename, "Highs" );
        }

        public void LoadList( )
        {
            this.cbName.Items.Clear( );

            for( int n = 1; n <= 10; n++ )
            {
                string name = entries.Get( "n" + n.ToString( ) );
                // Stored values starting with "?" are left out of the combo box.
                if( !name.StartsWith( "?" ) ) this.cbName.Items.Add( name );
            }
        }

        public string GetName( )
        {
            return this.cbName.Text;
        }

        /// <summary>
        /// Return closes the dialog, and Display then reads the current combo text.
        /// </summary>
        private void txtName_KeyUp( object sender, KeyEventArgs e )
        {
            if( e.KeyCode == Keys.Return )
            {
                Close( );
            }
        }
    }
}
