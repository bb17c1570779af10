using System;
using System.Diagnostics;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace sellario.Tests
{
    /// <summary>
    /// A temporary folder for one test, and running copies of /bin/sleep under a chosen name.
    /// </summary>
    public class TestFolders : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "sellario-" + Guid.NewGuid().ToString("N").Substring(0, 8));

        public TestFolders()
        {
            Directory.CreateDirectory(Root);
        }

        public string File(string name, string text)
        {
            string path = Path.Combine(Root, name);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            System.IO.File.WriteAllText(path, text);
            return path;
        }

        /// <summary>
        /// Starts a copy of /bin/sleep saved as folder/name; names stay under 16 characters so
        /// that the system reports them whole.
        /// </summary>
        public static Process StartSleeper(string folder, string name)
        {
            Directory.CreateDirectory(folder);
            string exe = Path.Combine(folder, name);
            System.IO.File.Copy("/bin/sleep", exe);
            Process process = Process.Start(new ProcessStartInfo(exe, "60") { UseShellExecute = false });
            System.Threading.Thread.Sleep(200);
            return process;
        }

        public static string NewAppName()
        {
            return "Zz" + Guid.NewGuid().ToString("N").Substring(0, 6);
        }

        public void Dispose()
        {
            try { Directory.Delete(Root, true); } catch (Exception) { }
        }
    }
}
