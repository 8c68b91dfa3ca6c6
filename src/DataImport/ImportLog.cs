/*
 * Writes import messages through the shared Lib_Common.Logger, setting its log path and size on
 * each call so info and error entries both go to ImportData_log even if other code changed them.
 */
namespace DataImport
{
    /// <summary>
    /// 数据导入日志
    /// </summary>
   public static class ImportLog
    {      
        /// <summary>
        /// 写导入日志信息
        /// </summary>
        public static void LogInfo(string info)
        {
            Lib_Common.Logger.LogPath = "ImportData_log";
            Lib_Common.Logger.LogSize = 100;
            Lib_Common.Logger.Info(info);
        }
        /// <summary>
        /// 写导入错误日志信息
        /// </summary>
        public static void LogError(string info)
        {
            Lib_Common.Logger.LogPath = "ImportData_log";
            Lib_Common.Logger.LogSize = 100;
            Lib_Common.Logger.Error(info);
        }
    }
}
