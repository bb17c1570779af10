/*
 * Runs sellario end to end. With no argument, or with a run mode other than 2, sellario kills the
 * apps running from HOME/.config/Dalrito, deletes that folder, writes a log under
 * .config/intellektemp and exits. A run mode of 2 keeps it running until it is killed. The last
 * test builds frmUninstall inside this process instead, pointing XDG_CONFIG_HOME at the temporary
 * folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace sellario.Tests
{
    /// <summary>
    /// Runs the built sellario.exe under Mono as a user would, with HOME pointing at a temporary
    /// folder, so that ApplicationData is HOME/.config.
    /// </summary>
    public class SellarioTests
    {
        private static Process StartSellario(string home, string args)
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sellario.exe");
            // The exe path is quoted so that a path with spaces stays one argument; args is passed
            // as written, quotes included.
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + args) { UseShellExecute = false };
            psi.EnvironmentVariables["HOME"] = home;
            // MONO_IOMAP=all has Mono map Windows-style path separators and letter case onto the
            // Unix file system.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            // An inherited XDG_CONFIG_HOME would take precedence over HOME, so it is removed from
            // the child's environment.
            psi.EnvironmentVariables.Remove("XDG_CONFIG_HOME");
            return Process.Start(psi);
        }

        [Fact]
        public void SilentCleanup_KillsTheAppsDeletesTheFolderAndLogs()
        {
            using (var dir = new TestFolders())
            {
                string name = TestFolders.NewAppName();
                // The sleeper runs from inside the Dalrito folder under a fresh name, so the log
                // line can be matched to this run.
                Process app = TestFolders.StartSleeper(Path.Combine(dir.Root, ".config", "Dalrito", "app"), name + ".exe");
                try
                {
                    Process sellario = StartSellario(dir.Root, "");
                    // Sixty seconds leaves room for Mono's startup and the whole cleanup.
                    Assert.True(sellario.WaitForExit(60000));

                    Assert.True(app.WaitForExit(5000));
                    Assert.False(Directory.Exists(Path.Combine(dir.Root, ".config", "Dalrito")));
                    string log = File.ReadAllText(Path.Combine(dir.Root, ".config", "intellektemp", "live-launch-uninstall.log"));
                    Assert.Contains("Killing: " + name + ".exe", log);
                    Assert.Contains("DeleteDalritoAppData ended", log);
                }
                finally
                {
                    // If sellario didn't end the sleeper, it is killed here so that a failing test
                    // leaves no process behind.
                    if (!app.HasExited) app.Kill();
                }
            }
        }

        /// <summary>
        /// The quoted and unquoted forms of run mode 2 both keep sellario alive, while a quoted 1
        /// or a non-number falls back to cleanup.
        /// </summary>
        [Theory]
        [InlineData("\"/run-mode 1\"", true)]
        [InlineData("\"/run-mode abc\"", true)]
        [InlineData("\"/run-mode 2\"", false)]
        [InlineData("/run-mode 2", false)]
        public void RunMode_TwoOpensTheWindowAndAnyOtherValueCleansUp(string args, bool cleans)
        {
            using (var dir = new TestFolders())
            {
                string dalrito = Path.GetDirectoryName(dir.File(Path.Combine(".config", "Dalrito", "app", "a.txt"), "x"));
                Process sellario = StartSellario(dir.Root, args);
                // The non-cleaning case needs only to survive 5 seconds; still running at that
                // point counts as run mode 2.
                bool ended = sellario.WaitForExit(cleans ? 60000 : 5000);
                if (!ended) sellario.Kill();

                // Whether the process ended and whether the folder is gone must both match the
                // expected case.
                Assert.Equal(cleans, ended);
                Assert.Equal(cleans, !Directory.Exists(dalrito));
            }
        }

        [Fact]
        public void UninstallWindow_ListsTheAppsAndItsButtonRemovesThem()
        {
            using (var dir = new TestFolders())
            {
                // This is set in this process because frmUninstall is built here, so it looks for
                // Dalrito under the temporary root.
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir.Root);
                try
                {
                    dir.File(Path.Combine("Dalrito", "AppOne", "AppOne.exe"), "x");
                    dir.File(Path.Combine("Dalrito", "AppTwo", "data.txt"), "x");
                    using (var form = new frmUninstall())
                    {
                        // Show raises Load, which fills the list.
                        form.Show();
                        var list = (ListBox)form.Controls["lstApps"];
                        // The entries are folder names, and they include AppTwo, which holds no
                        // exe.
                        Assert.Equal(new[] { "AppOne", "AppTwo" }, new[] { list.Items[0], list.Items[1] });

                        ((Button)form.Controls["btnUninstall"]).PerformClick();

                        // After the click, the Dalrito folder is gone and the list holds only the
                        // placeholder.
                        Assert.False(Directory.Exists(Path.Combine(dir.Root, "Dalrito")));
                        Assert.Equal("No Dalrito applications are installed.", Assert.Single(list.Items));
                        Assert.NotEqual("", form.Controls["lblResult"].Text);
                    }
                }
                finally
                {
                    // The variable is cleared so that later tests see the default location; test
                    // parallelization is off, so no other test runs in between.
                    Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", null);
                }
            }
        }
    }
}
