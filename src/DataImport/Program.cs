/*
 * Starts the import tool's Windows Forms UI on an STA thread and runs ImportMainForm's message
 * loop until that form closes. Command-line arguments are ignored.
 */
using System;
using System.Windows.Forms;

namespace DataImport
{
    static class Program
    {
        /// <summary>
        /// 应用程序的主入口点。
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new ImportMainForm());
        }
    }
}
