using System;
using System.Windows.Forms;
using Lib_Common;

namespace DataImport
{
    /// <summary>
    /// First form of the program. It stays hidden, runs the command in DataImport.ini through
    /// ImportFun.OpenIni and closes. An exception is logged and written back as ret -1.
    /// </summary>
    public class ImportMainForm : Form
    {
        public ImportMainForm()
        {
            ShowInTaskbar = false;
            Opacity = 0;
            WindowState = FormWindowState.Minimized;
            Shown += ImportMainForm_Shown;
        }

        private void ImportMainForm_Shown(object sender, EventArgs e)
        {
            try
            {
                ImportCommon._improtfun = new ImportFun();
                ImportCommon._improtfun.OpenIni();
            }
            catch (Exception ex)
            {
                ImportLog.LogError("执行命令异常:" + ex);
                IniHelper ini = new IniHelper(Application.StartupPath + @"\DataImport.ini");
                ini.WriteString("Card", "ret", "-1");
                ini.WriteString("Card", "ret_msg", ex.Message);
            }
            Close();
        }
    }
}
