/*
 * Removes a per-user program folder under the roaming profile, along with matching startup files
 * and a Start-menu folder. It can also end processes named after the executables in that folder.
 * Both cleanup methods resolve the folder through the cached AppDataPath, catch their own errors
 * into ResultString and log each step with LogText. LogText appends timestamped lines to a file
 * outside that folder.
 */
using System;
using System.IO;
using RalsaVia.Utilities.Common;

namespace sellario
{
    /// <summary>
    /// Cleans the per-user Dalrito folder, its startup entries and its Start-menu folder, logging
    /// each step to a file under the roaming profile.
    /// </summary>
    class UninstallDalritoAppData
    {
        /// <summary>
        /// The log sits outside the Dalrito folder so it survives that folder's deletion.
        /// </summary>
        private string _logPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\intellektemp\\live-launch-uninstall.log";
        private CoreEventLog _utils = new CoreEventLog();
        private WinProcess _proc = new WinProcess();

        private string _appDataPath = "";
        /// <summary>
        /// Resolved on first read as a subfolder of roaming app data and then cached, so the log
        /// records it only once.
        /// </summary>
        public string AppDataPath 
        {
            get 
            {
                if (string.IsNullOrEmpty(_appDataPath)) 
                {
                    _appDataPath = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
                    _appDataPath = Path.Combine(_appDataPath, "Dalrito");
                    LogText("AppDataPath : " + _appDataPath);
                }
                return _appDataPath;
            }
        }
        public string ResultString = "";

        /// <summary>
        /// Returns null when the folder is missing, an empty array when it has no subfolders, and
        /// otherwise the subfolders' full paths.
        /// </summary>
        public string[] AppList() 
        {
            if (!Directory.Exists(this.AppDataPath)) {
                return null;
            }
            string[] dirs;
            dirs = System.IO.Directory.GetDirectories(this.AppDataPath);
            if (dirs != null && dirs.Length > 0) 
            {
                return dirs;
            }
            return new string[]{ };
        }

        public void DeleteDalritoAppData()
        {
            try
            {
                // The folder delete's result is ignored. If listing the startup folder throws, the
                // Start-menu folder is left in place and the error is logged.
                LogText("DeleteDalritoAppData started");
                //delete current user pool
                _utils.CoreFolderDelete(this.AppDataPath);

                // Matches every file in the startup folder whose name begins with "Dalrito",
                // whatever its extension.
                string[] startupFiles = Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.Startup), "Dalrito*");
                if (startupFiles != null && startupFiles.Length > 0)
                {
                    foreach (string startupFile in startupFiles)
                    {
                        string outErr = "";
                        // Missing-file errors are off and each file gets up to five tries;
                        // failures are not reported.
                        _utils.CoreFileDelete(startupFile, ref outErr, false);
                    }
                }

                // Builds the path of the subfolder under the Start-menu Programs folder, which
                // CoreFolderDelete removes with its contents.
                string startMenuFolder = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu) + Path.DirectorySeparatorChar + "Programs" + Path.DirectorySeparatorChar + "Dalrito";
                _utils.CoreFolderDelete(startMenuFolder);
            }
            catch (Exception ex)
            {
                ResultString = "Error tidying up. Continuing....";
                ResultString = ResultString + ex.ToString();
                LogText("Error: " + ResultString);
            }
            LogText("DeleteDalritoAppData ended");
        }

        public void CloseApps() 
        {
            try
            {
                LogText("CloseApps started");
                DirectoryInfo di = new DirectoryInfo(this.AppDataPath);
                // Every .exe below the folder, at any depth, is passed to KillProcess by file name
                // with extension, such as "tool.exe". If the folder is missing, the listing throws
                // and the outer catch logs it.
                foreach (FileInfo fileInfo in di.GetFiles("*.exe", SearchOption.AllDirectories))
                {
                    LogText("Killing: " + fileInfo.Name);
                    // A failure on one executable is logged and the loop moves on, so ResultString
                    // ends up holding only the last error.
                    try
                    {
                        _proc.KillProcess(fileInfo.Name);
                    }
                    catch (Exception ex)
                    {
                        ResultString = "Error killing exe. Continuing....";
                        ResultString = ResultString + ex.ToString();
                        LogText("Error: " + ResultString);
                    }
                }
            }
            catch (Exception ex)
            {
                ResultString = "Error tidying up. Continuing....";
                ResultString = ResultString + ex.ToString();
                LogText("Error: " + ResultString);
            }
            LogText("CloseApps ended");
        }

        /// <summary>
        /// Makes sure the log folder exists on every call, then appends one line of time, tab and
        /// text. The file is opened and closed each time, so every line is written at once. Any
        /// failure is swallowed, so logging cannot stop the cleanup.
        /// </summary>
        private void LogText(string text)
        {
            try
            {
                _utils.CoreFolderCreate(Path.GetDirectoryName(_logPath));
                using (var sw = new StreamWriter(_logPath, true))
                {
                    sw.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fff") + "\t" + text);
                }
            }
            catch (Exception)
            {

            }
        }

    }
}
