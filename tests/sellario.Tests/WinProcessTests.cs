/*
 * Checks WinProcess lookup and killing by name against copies of /bin/sleep started under fresh
 * names, so that no other process can match. NumberRunning is read after ProcessRunning. Setting
 * DontKillProcID spares the process with that id.
 */
using System.Diagnostics;
using System.IO;
using RalsaVia.Utilities.Common;
using Xunit;

namespace sellario.Tests
{
    public class WinProcessTests
    {
        [Fact]
        public void KillProcess_EndsTheRunningProcessFoundByName()
        {
            using (var dir = new TestFolders())
            {
                string name = TestFolders.NewAppName();
                Process sleeper = TestFolders.StartSleeper(dir.Root, name + ".exe");
                try
                {
                    WinProcess proc = new WinProcess();
                    // The name matches both with the .exe suffix and without it.
                    Assert.True(proc.ProcessRunning(name + ".exe"));
                    Assert.Equal(1, proc.NumberRunning);
                    Assert.True(proc.ProcessRunning(name));

                    // After a true return, the sleeper must exit within five seconds.
                    Assert.True(proc.KillProcess(name + ".exe"));
                    Assert.True(sleeper.WaitForExit(5000));
                    Assert.False(proc.ProcessRunning(name));
                }
                finally
                {
                    if (!sleeper.HasExited) sleeper.Kill();
                }
            }
        }

        [Fact]
        public void SparedProcesses_AreNotKilledAndStillCountAsRunning()
        {
            using (var dir = new TestFolders())
            {
                string name = TestFolders.NewAppName();
                Process sleeper = TestFolders.StartSleeper(dir.Root, name + ".exe");
                try
                {
                    // With true as the second argument, the sleeper is still found.
                    Assert.True(new WinProcess().ProcessRunning(name, true));
                    // With its own id spared, the only match stays alive, and KillProcess returns
                    // false.
                    Assert.False(new WinProcess { DontKillProcID = sleeper.Id }.KillProcess(name));
                    // Half a second without exiting shows the sleeper was left running.
                    Assert.False(sleeper.WaitForExit(500));
                }
                finally
                {
                    // The process is killed in every case, since the test expects it to still be
                    // alive.
                    sleeper.Kill();
                }
            }
        }

        [Fact]
        public void NoSuchProcess_IsNotRunningAndCountsAsKilled()
        {
            WinProcess proc = new WinProcess();
            Assert.False(proc.ProcessRunning("NoSuchProcess.exe"));
            Assert.Equal(0, proc.NumberRunning);
            // With nothing to kill, KillProcess reports success, so true means no match remains,
            // not that one was ended.
            Assert.True(proc.KillProcess("NoSuchProcess.exe"));
        }
    }
}
