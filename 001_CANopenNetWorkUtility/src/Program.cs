/*
 * Entry point: turns on visual styles and the newer text rendering by default, then runs the main
 * window until it closes.
 */
using System;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    static class Program
    {
        /// <summary>
        /// Starts the utility's main window.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}
