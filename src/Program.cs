using System.Windows.Forms;

namespace PocketSudoku
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main()
        {
            Application.Run(new frmMain());
        }
    }
}
