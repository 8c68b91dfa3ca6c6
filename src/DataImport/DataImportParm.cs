using System.Collections.Generic;

namespace DataImport
{
    /// <summary>
    /// Settings read from section [Card] of DataImport.ini (ImportFun.GetPayStrParm_Ini) and the
    /// paths derived from them, shared by every screen.
    /// </summary>
    public class DataImportParm
    {
        public static string IniFile = "";
        public static string Prodeuct = "";
        public static string Operation = "";
        public static string OldPath = "";
        public static string RunPath = "";
        public static string TxtPath = "";
        public static string ExcelCheckPath = "";
        public static string ExcelFailPath = "";
        public static string branch_no = "";

        public static string CardClsFile = "";
        public static string CardInfoFile = "";
        public static string CardTypeFile = "";
        public static string BranchFile = "";
        public static string CardClsFile_Fail = "";
        public static string CardInfoFile_Fail = "";
        public static string CardTypeFile_Fail = "";

        public static string ShopAdminId = "";
        public static string ShopId = "0";
        public static string Token = "";
        public static string PostUrl = "";
        public static string ImportHandle = "";
        public static int BatchRow = 1000;
        public static string PostFlag = "1";

        public static int FromPositionX;
        public static int FromPositionY;

        /// <summary>Numeric columns of the card category, member info and card type sheets.</summary>
        public static string[] Arr_CardCls = new string[0];
        public static string[] Arr_CardInfo = new string[0];
        public static string[] Arr_CardType = new string[0];

        /// <summary>Errors collected by the card wizard.</summary>
        public static List<string> Err = new List<string>();
    }
}
