/*
 * Runs the update program's Main in this process through reflection, using folders each test
 * builds under a fresh temporary root. It checks exit codes, which folders are left afterwards,
 * and the log file the runs share. Release makes a folder holding only version.txt, so releases
 * can be told apart by content.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>022 MibeNix.Update.exe: its Main with folders a test makes.</summary>
    public class UpdateTests
    {
        /// <summary>
        /// The log sits in the system temp folder and is shared by every run, so assertions look
        /// only at its end or for a line it contains.
        /// </summary>
        static readonly string Log = Path.Combine(Path.GetTempPath(), "PririRex.Updater.log");

        /// <summary>
        /// Main is private static and takes the argument array as one object inside the invoke
        /// array; its int result is the exit code.
        /// </summary>
        static int Main(params string[] args) =>
            (int)Assembly.LoadFrom(Path.Combine(PanelStub.BuildDir, "MibeNix.Update.exe")).GetType("MibeNix.Update.Program")
                .GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args });

        static string Release(string folder, string version)
        {
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "version.txt"), version);
            return folder;
        }

        [Fact]
        public void MissingArgumentsOrFoldersAreRefused()
        {
            string root = Path.Combine(PanelStub.Temp, "update-" + Guid.NewGuid().ToString("N"));
            // With only the root it exits 2, with a missing root 3, with a missing staging folder
            // 4, and with a missing current folder 5, which it also logs.
            Assert.Equal(2, Main(root));
            Assert.Equal(3, Main(root, root + "/staging"));
            Directory.CreateDirectory(root);
            Assert.Equal(4, Main(root, root + "/staging"));
            Directory.CreateDirectory(root + "/staging");
            Assert.Equal(5, Main(root, root + "/staging"));
            Assert.EndsWith("[ERROR]: 'current' folder not found.", File.ReadAllText(Log).TrimEnd());
        }

        [Fact]
        public void UncheckedReleaseIsRolledBackAndQuarantined()
        {
            string root = Path.Combine(PanelStub.Temp, "update-" + Guid.NewGuid().ToString("N"));
            Release(root + "/current", "1.0.0");
            string locked = Path.Combine(Release(root + "/previous", "0.9.0"), "version.txt");
            // The immutable file keeps previous from being deleted, and the test expects it to end
            // up moved aside as exactly one previous.tomb-* folder.
            Process.Start("chattr", "+i " + locked).WaitForExit();   // a file Windows would hold open
            try
            {
                // The health check's pipe client needs message mode, which Mono refuses: no answer.
                Assert.Equal(6, Main(root, Release(root + "/staging/2.0.0", "2.0.0")));
                // After the failed check exits with 6, current still holds 1.0.0, the staged
                // release is gone and its version is written to quarantined.txt.
                Assert.Equal("1.0.0", File.ReadAllText(root + "/current/version.txt"));
                Assert.False(Directory.Exists(root + "/previous"));
                Assert.False(Directory.Exists(root + "/staging/2.0.0"));
                Assert.Equal("2.0.0", File.ReadAllText(root + "/quarantined.txt").Trim());
                string[] tombs = Directory.GetDirectories(root, "previous.tomb-*");
                Assert.Single(tombs);
                Assert.Contains("IPC call failed.", File.ReadAllText(Log));
            }
            finally { Process.Start("chattr", "-R -i " + root).WaitForExit(); }
        }
    }
}
