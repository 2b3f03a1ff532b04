/*
 * Enables visual styles and GDI-based text rendering for controls, then runs the Example form on
 * this thread until that form closes.
 */
using System;
using System.Windows.Forms;

namespace ExampleForUsingLicenseDLL
{
    static class Program
    {
        /// <summary>
        /// Der Haupteinstiegspunkt für die Anwendung.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Example());
        }
    }
}
