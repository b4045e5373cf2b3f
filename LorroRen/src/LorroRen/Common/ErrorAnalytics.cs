using System;
using System.IO;
using BeldaZoTree;

namespace LorroRen.Common
{
    /// <summary>
    /// Writes a caught exception, under the name of the place that caught it, to the day's log file
    /// in GlobalSettings.GetLogFolderPath(). Every catch block calls it, so it never throws.
    /// </summary>
    public static class ErrorAnalytics
    {
        private static readonly object logLock = new object();

        public static void ErrorLogAnalytics(Exception ex, string methodName)
        {
            try
            {
                string folder = GlobalSettings.GetLogFolderPath();
                Directory.CreateDirectory(folder);
                string logFile = Path.Combine(folder, "LorroRen_" + DateTime.Now.ToString("yyyyMMdd") + ".log");
                lock (logLock)
                {
                    File.AppendAllText(logFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + methodName + ": " + ex + Environment.NewLine);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
