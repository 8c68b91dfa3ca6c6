// Stand-in for Lib_Common.Logger (outside library, not available): appends dated lines to
// <exe folder>\<LogPath>\<yyyy-MM-dd>.log; LogSize is the size in KB at which a day's file rolls
// over to a numbered one.
using System;
using System.IO;
using System.Text;

namespace Lib_Common
{
    public static class Logger
    {
        public static string LogPath { get; set; } = "log";
        public static int LogSize { get; set; } = 100;

        private static readonly object _lock = new object();

        public static void Info(string msg)
        {
            Write("INFO", msg);
        }

        public static void Error(string msg)
        {
            Write("ERROR", msg);
        }

        private static void Write(string level, string msg)
        {
            lock (_lock)
            {
                string dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, LogPath);
                Directory.CreateDirectory(dir);
                string name = DateTime.Now.ToString("yyyy-MM-dd");
                string file = Path.Combine(dir, name + ".log");
                for (int n = 1; LogSize > 0 && File.Exists(file) && new FileInfo(file).Length >= LogSize * 1024L; n++)
                {
                    file = Path.Combine(dir, name + "_" + n + ".log");
                }
                File.AppendAllText(file, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " [" + level + "] " + msg + Environment.NewLine, Encoding.UTF8);
            }
        }
    }
}
