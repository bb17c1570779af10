/*
 * The command line chooses between showing the uninstall form and a silent cleanup. The cleanup
 * first ends the programs found under the per-user app folder, then deletes that folder and its
 * shortcuts. Any exception in Main is swallowed, so the process ends quietly.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using RalsaVia.Utilities.Common;

namespace sellario
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            try
            {
                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);
                // Run mode 2 opens the form and returns; any other value, including the default 0,
                // goes straight to the silent cleanup.
                int runMode = DialogOption();
                if (runMode == 2)
                {
                    Application.Run(new frmUninstall());
                    return;
                }
                UninstallDalritoAppData data = new UninstallDalritoAppData();
                // CloseApps finds the executables by listing the app folder, so it has to run
                // before that folder is deleted.
                data.CloseApps();
                data.DeleteDalritoAppData();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Scans every argument, the program path included, for the /run-mode switch. The value is
        /// either attached to the switch or taken from the next argument, quotes are stripped, and
        /// a non-number gives 0. For "app.exe /run-mode 2", next is already 2 at the switch and
        /// args[2] parses to 2. A later switch overrides an earlier one.
        /// </summary>
        private static int DialogOption()
        {
            int returnVal = 0;
            string[] args = Environment.GetCommandLineArgs();
            if (args == null || args.Length == 0) 
            {
                return returnVal;
            }
            int next = 0;
            foreach(String arg in args) {
                // next is incremented first, so inside the loop it already indexes the argument
                // after the current one.
                next++;
                if (string.IsNullOrEmpty(arg)) 
                {
                    continue;
                }

                //is it /run-mode
                if (arg.ToLower().Trim().Contains("/run-mode")) 
                {
                    string workingStr;
                    workingStr = arg.Replace("/run-mode", "").Trim();
                    // A switch given alone takes its value from the next argument.
                    if (workingStr.Length == 0 && next < args.Length)
                    {
                        workingStr = args[next].Trim();
                    }
                    workingStr = workingStr.Replace("\"","");
                    int outVal;
                    if (int.TryParse(workingStr, out outVal)) 
                    {
                        returnVal = outVal;
                    }
                    else
                    {
                        returnVal = 0;
                    }
                }
            }
            return returnVal;
        }
    }
}
