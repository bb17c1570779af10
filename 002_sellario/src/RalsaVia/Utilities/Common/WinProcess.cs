/*
 * Checks whether processes with a given name are running under the current user, and can end them,
 * matching by name with any .EXE suffix removed. ProcessRunning serves both uses: it lists
 * processes by name, compares each owner with Environment.UserName, and either reports a match or
 * kills it and searches again. KillProcess turns killing on through DontKillProcID before calling
 * it.
 */
namespace RalsaVia.Utilities.Common
{
    using System;
    using System.Linq;
    using System.Diagnostics;
    using System.Security.Principal;


    public class WinProcess : IDisposable
    {
        /// <summary>
        /// Reset to zero at the start of each call, then set to the size of the latest listing, so
        /// it stays zero when nothing matches.
        /// </summary>
        public int NumberRunning = 0;
        /// <summary>
        /// -1 turns killing off, because ProcessRunning kills only when this is not -1. Any other
        /// value names one process ID to spare.
        /// </summary>
        public int DontKillProcID = -1;

        #region Constructor

        public WinProcess()
        {
            DontKillProcID = -1;
        }

        #endregion

        #region Fields

        private bool disposedValue = false;
        #endregion

        #region Public Methods

        public string GetProcessOwner(int processId)
        {
            try
            {
                // Every call returns this marker, which ProcessRunning treats as owned by the
                // current user, so every process with the name matches.
                return "NO OWNER";
            }
            catch (Exception)
            {
                return "NO OWNER";
            }
        }

        public bool ProcessRunning(string procName, bool kill = false)
        {
            try
            {
                NumberRunning = 0;
                bool spared = false;
                ReplaceEXEExtension(ref procName);

                Process[] ProcessList = Process.GetProcessesByName(procName);


                for (int i = 0; i < ProcessList.Length; i++)
                {
                    NumberRunning = ProcessList.Length;
                    Process instance = ProcessList[i];
                    string username = GetProcessOwner(instance.Id);

                    string identity = Environment.UserName;
                    if ((username == null) || (identity == null))
                        return false;

                    // With a slash in the user name, only the part after the first slash is
                    // compared.
                    if (identity.Contains("/"))
                        identity = identity.Split('/')[1];

                    if ((username.Trim().ToUpper() == identity.Trim().ToUpper()) || (username == "NO OWNER"))
                    {
                        // With DontKillProcID 0 and two matches, the first is killed, the second
                        // is killed on the next search, and the third search finds none and
                        // returns false.
                        if (kill && (DontKillProcID != -1 && DontKillProcID != instance.Id))
                        {
                            ProcessList[i].Kill();
                            System.Threading.Thread.Sleep(100);
                            // After each kill the whole list is fetched and checked again, so it
                            // recurses once per ended process, and that check gives the result.
                            return this.ProcessRunning(procName, kill);
                        }

                        if (!kill)
                            return true;
                        // A spared process is still running; the rest of the list is still ended.
                        spared = true;
                    }
                }

                return spared;
            }
            catch (Exception)
            {
                // A kill that fails leaves the process running.
                return kill;
            }
        }

        public bool KillProcess(string procName)
        {
            // make sure we are not killing it!
            ReplaceEXEExtension(ref procName);

            // Raising -1 to 0 turns the kill branch on, while a value set earlier is kept as the
            // process to spare.
            if (DontKillProcID == -1)
                DontKillProcID = 0;

            // True only when no matching process is left running.
            return !ProcessRunning(procName, true);
        }

        private void ReplaceEXEExtension(ref string procName)
        {
            // For example, "App.exe" becomes "APP": the whole name is uppercased and every ".EXE"
            // in it is removed.
            if (procName != null && procName.Trim().ToUpper().EndsWith(".EXE"))
                procName = procName.ToUpper().Replace(".EXE", string.Empty);
        }

        #endregion

        #region IDisposable Support

        protected virtual void Dispose(bool disposing)
        {
            // Only the flag is set, so repeated calls do nothing more.
            if (!disposedValue)
            {
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
