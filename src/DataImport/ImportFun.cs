/*
 * Reads the import settings from DataImport.ini in the startup folder into static DataImportParm
 * members, runs the configured operation in a modal form, and writes that form's result back into
 * the same ini file. OpenIni drives this. It loads the card class dictionary, calls
 * GetPayStrParm_Ini, then picks a form by keywords in the operation string. The _ini helper
 * created in GetPayStrParm_Ini is the one OpenIni later writes through, so that method must run
 * first.
 */
using System;
using System.Windows.Forms;
using System.IO;
using DataImport;
using Lib_Common;
using System.Runtime.InteropServices;

namespace DataImport
{
    public class ImportFun
    {

        public DataImportParm ImportParm;

        /// <summary>
        /// Assigned in GetPayStrParm_Ini and used by OpenIni to write the "ret" and "ret_msg" keys,
        /// so it is null until that method has run.
        /// </summary>
        public   IniHelper _ini;

        /// <summary>
        /// Win32 EnableWindow enables or disables mouse and keyboard input to the given window.
        /// </summary>
        [DllImport("user32", CharSet = CharSet.Auto)]
        public static extern int EnableWindow(IntPtr hwnd, bool bEnable);

        [DllImport("user32", CharSet = CharSet.Auto)]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

        /// <summary>        /// 设置指定窗体为活动窗口        /// </summary>        /// <param name="hWnd">窗体句柄</param>        /// <returns>如果函数成功，返回值为非零。如果函数失败，返回值为零。</returns> 
        /// 
        [DllImport("user32", CharSet = CharSet.Auto)]
        public static extern bool SetActiveWindow(IntPtr hWnd);

        /// <summary>
        /// Reads the [Card] section into static DataImportParm members. String keys default to
        /// empty except shopId ("0") and postflag ("1"), and 1000 is passed as the batchrow
        /// default.
        /// </summary>
        public virtual void GetPayStrParm_Ini()
        {




            // Fixed to the startup folder here; frmZtCard later repoints this shared value to
            // RunPath.
            DataImportParm.IniFile = Application.StartupPath + @"\DataImport.ini";

            _ini = new IniHelper(DataImportParm.IniFile);
             
            DataImportParm.Prodeuct = _ini.ReadString("Card", "prodeuct", "");
            DataImportParm.CardClsFile = _ini.ReadString("Card", "cls_file", "");
            DataImportParm.CardInfoFile = _ini.ReadString("Card", "info_file", "");
            DataImportParm.CardTypeFile = _ini.ReadString("Card", "type_file", "");
            DataImportParm.BranchFile = _ini.ReadString("Card", "branch_file", "");
            DataImportParm.Operation = _ini.ReadString("Card", "oper_type","");
            DataImportParm.ShopAdminId = _ini.ReadString("Card", "shopAdminId", "");
            DataImportParm.ShopId = _ini.ReadString("Card", "shopId", "0");
            DataImportParm.Token = _ini.ReadString("Card", "certificate", "");
            DataImportParm.PostUrl = _ini.ReadString("Card", "ys_url", "");
            
            DataImportParm.ImportHandle = _ini.ReadString("Card", "import_handle", "");
            DataImportParm.OldPath = _ini.ReadString("Card", "old_path", "");

            // Every working folder derives from old_path; for example, "D:\pos" gives RunPath
            // "D:\pos\newtools". An empty old_path leaves root-relative paths such as "\newtools".
            DataImportParm.RunPath = DataImportParm.OldPath + @"\newtools";
            DataImportParm.TxtPath = DataImportParm.OldPath + @"\xlstotxtfile"; 
            DataImportParm.ExcelCheckPath = DataImportParm.OldPath + @"\export";
            DataImportParm.ExcelFailPath = DataImportParm.OldPath + @"\导入异常文件";


            // One failure workbook per data kind, all inside ExcelFailPath.
            DataImportParm.CardClsFile_Fail = DataImportParm.ExcelFailPath + @"\会员类别档案.xlsx";
            DataImportParm.CardInfoFile_Fail = DataImportParm.ExcelFailPath + @"\会员信息档案.xlsx";
            DataImportParm.CardTypeFile_Fail = DataImportParm.ExcelFailPath + @"\卡类型档案.xlsx";

            DataImportParm.BatchRow = _ini.ReadInt("Card", "batchrow", 1000);



            string x = _ini.ReadString("Card", "position_x", "");
            string y = _ini.ReadString("Card", "position_y", "");

            // The position is used only when both keys are non-empty; x "100" with y "" gives
            // (0,0). Convert.ToInt32 throws FormatException on non-numeric text, and that
            // exception leaves this method.
            if (x != "" && y != "")
            {
                DataImportParm.FromPositionX = Convert.ToInt32(x);
                DataImportParm.FromPositionY = Convert.ToInt32(y);
            }
            else
            {
                DataImportParm.FromPositionX = 0;
                DataImportParm.FromPositionY = 0;
            }

            DataImportParm.PostFlag = _ini.ReadString("Card", "postflag", "1");

            DataImportParm.branch_no = _ini.ReadString("Card", "branch_no", "").Trim(); ;


            // These field-name lists are rebuilt on every call, replacing any earlier arrays.
            DataImportParm.Arr_CardCls = new string[] { "discount" };

            DataImportParm.Arr_CardInfo = new string[] { "consumBalance", "giveElectronRechargeBalance"
                            , "giveRechargeBalance", "giveTotalRechargeBalance", "rechargeBalance", "totalActualBalance"
                            , "totalBalance", "currentIntegral", "totalIntegral" };

            DataImportParm.Arr_CardType = new string[] { "cardChangeDefaultMoney", "defaultMoney", "depositMoney", "giveMoney", "totalBalance", "consumBalance" };



            // The folders are created before the clean redirect below, so the export folder is
            // created even for clean operations, and cleandata is not created here.
            DataImport.CardBLL.CardDao.CreateDirectory(DataImportParm.ExcelCheckPath);
            DataImport.CardBLL.CardDao.CreateDirectory(DataImportParm.ExcelFailPath);


            // Contains is case-sensitive. The failure paths were already derived above, so
            // ExcelFailPath keeps its normal value for clean operations.
            if (DataImportParm.Operation.Contains("clean") == true)
            {

                DataImportParm.TxtPath = DataImportParm.OldPath + @"\cleandata";
                DataImportParm.ExcelCheckPath = DataImportParm.OldPath + @"\cleandata";


            }




        }

        public void OpenIni()
        {
            string ret = "";

            // Runs before the ini settings are read in this call.
            DataImport.CardBLL.CardDao.CardClsDictionayList();

            GetPayStrParm_Ini();

            ImportLog.LogInfo("执行命令:" + DataImportParm.Operation);



            // The "oper" product opens frmMain and returns early, so nothing is logged as a result
            // and no ret or ret_msg is written.
            if (DataImportParm.Prodeuct == "oper")
            {

                frmMain mm = new frmMain(DataImportParm.Operation);
                mm.ShowDialog();

                return;

            }



            // Matching here is case-insensitive. For example, "IMPORT|Card" becomes
            // "import|CardInfo", which still contains "import" and so opens frmZtExcel, not
            // frmZtCard.
            if (DataImportParm.Operation.ToLower() == "export|card" || DataImportParm.Operation.ToLower() == "import|card")
            {
                if (DataImportParm.Operation.ToLower() == "export|card")
                {
                    DataImportParm.Operation = "export|CardInfo";
                }

                if (DataImportParm.Operation.ToLower() == "import|card")
                {
                    DataImportParm.Operation = "import|CardInfo";
                }
            }



            // "view" is tested first, so it wins over any other keyword; these tests are
            // case-sensitive.
            if (DataImportParm.Operation.Contains("view") == true)
            {


                frmZtCardView ff = new frmZtCardView(DataImportParm.Operation);
                ff.ShowDialog();


                ret = ff.Returns;

            }

           else if (DataImportParm.Operation.Contains("export") == true || DataImportParm.Operation.Contains("import") == true
           || DataImportParm.Operation.Contains("changetxt") == true || DataImportParm.Operation.Contains("clean") == true
                || DataImportParm.Operation.Contains("totxt") == true)
            {
                frmZtExcel ff = new frmZtExcel(DataImportParm.Operation);
                ff.ShowDialog();

                ret = ff.Returns;
            }

            else if (DataImportParm.Operation.Contains("card") == true || DataImportParm.Operation.Contains("excel") == true)
            {

               
                // Reached only when none of the earlier keywords appear, for example an operation
                // of just "card".
                frmZtCard c = new frmZtCard(DataImportParm.Operation);

               
                c.ShowDialog();


              
                 ret = c.Returns;
            
            }

         

            // If no branch matched, ret is still "" here and is recorded below as a failure with
            // an empty message.
            ImportLog.LogInfo("命令执行结果:" + ret);


            // Only exactly "1" counts as success; any other text from the form is stored as the
            // error message alongside ret=-1.
            if (ret == "1")
            {

                _ini.WriteString("Card", "ret", "1");

                _ini.WriteString("Card", "ret_msg", "");
            }
            else
            {
                _ini.WriteString("Card", "ret", "-1");

                _ini.WriteString("Card", "ret_msg", ret);
            }




        }






    }
}
