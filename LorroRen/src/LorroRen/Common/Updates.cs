using System;
using System.Diagnostics;
using System.IO;
using System.Net;

namespace LorroRen.Common
{
    /// <summary>
    /// Installs a new version: downloads the installer from downloadLink to updaterPath, runs it,
    /// waits for it, then starts the application again (exePath with arg).
    /// </summary>
    public static class Updates
    {
        /// <param name="status">"Resume" goes on with a download left short of newFileSize;
        /// "Start" (or anything else) downloads afresh.</param>
        public static void installUpdateRestart(string app, string exePath, string arg, string updaterPath, string downloadLink, string newFileSize, string status)
        {
            try
            {
                long expected;
                long.TryParse(newFileSize, out expected);
                long have = (status == "Resume" && File.Exists(updaterPath)) ? new FileInfo(updaterPath).Length : 0;
                if (have == 0 || expected == 0 || have < expected)
                {
                    HttpWebRequest request = (HttpWebRequest)WebRequest.Create(downloadLink);
                    if (have > 0)
                    {
                        request.AddRange(have);
                    }
                    using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                    using (Stream download = response.GetResponseStream())
                    using (FileStream file = new FileStream(updaterPath, response.StatusCode == HttpStatusCode.PartialContent ? FileMode.Append : FileMode.Create))
                    {
                        download.CopyTo(file);
                    }
                }

                using (Process installer = Process.Start(updaterPath))
                {
                    installer.WaitForExit();
                }
                Process.Start(exePath, arg);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "installUpdateRestartFor" + app);
            }
        }
    }
}
