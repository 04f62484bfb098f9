/*
 * Tests the installer library's parts that need no window: localized strings and the saved
 * language choice, removal of legacy registry entries, forced folder deletion with a limited
 * number of attempts, and stopping services. The localization tests share the LangInfo file and
 * the process-wide LocalizationManager.Instance. Each of them deletes that file when it finishes.
 * They build fresh managers through the non-public constructor to watch how startup picks a
 * language. The registry and service tests write under HKLM and use the update service registered
 * by ServiceSideTests.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceProcess;
using System.Text.RegularExpressions;
using InstallerApp.Localization;
using MibeNix.Installer;
using MibeNix.Installer.TempFunctions;
using Microsoft.Win32;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>003 MibeNix.Installer.exe: the parts that need no WPF window.</summary>
    public class InstallerTests
    {
        /// <summary>
        /// Path of the file that holds the chosen language code. The first test reads it to check
        /// that the choice persists, and both localization tests delete it so that no saved choice
        /// leaks into another test.
        /// </summary>
        static readonly string LangInfo = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneLin PririRex", "lang.info");

        /// <summary>
        /// Builds a new manager through the non-public constructor instead of reusing Instance, so
        /// each call reruns the startup choice between the saved file and CurrentUICulture.
        /// </summary>
        static LocalizationManager Fresh() => (LocalizationManager)Activator.CreateInstance(typeof(LocalizationManager), true);

        /// <summary>Every key the window's code asks for, with the helpers' prefixes added.</summary>
        static string[] WindowKeys()
        {
            // Reads the window's source from the sibling project folder, relative to the test
            // build directory, so the key list follows whatever lookups the window code makes.
            string src = File.ReadAllText(Path.Combine(PanelStub.BuildDir, "..", "003_InstallerApp", "src", "MainWindow.xaml.cs"));
            // Maps each GetXString helper to the section it prefixes; for example
            // GetDialogString("upgrading_from_to") is looked up as dialogs.upgrading_from_to.
            var prefix = new System.Collections.Generic.Dictionary<string, string> { ["Window"] = "window", ["Install"] = "install", ["Installation"] = "installation", ["Error"] = "errors", ["Dialog"] = "dialogs", ["Language"] = "languages" };
            // Collects three call forms: prefixed helper calls, GetFeatureString(a, b) which
            // becomes features.a.b, and GetLocalizedString calls whose argument is already the
            // full key. Duplicates are then dropped.
            return Regex.Matches(src, @"Get(Window|Install|Installation|Error|Dialog|Language)String\(""([a-z_.]+)""").Cast<Match>().Select(m => prefix[m.Groups[1].Value] + "." + m.Groups[2].Value)
                .Concat(Regex.Matches(src, @"GetFeatureString\(""([a-z_]+)"", ""([a-z_]+)""").Cast<Match>().Select(m => $"features.{m.Groups[1].Value}.{m.Groups[2].Value}"))
                .Concat(Regex.Matches(src, @"GetLocalizedString\(""([a-z_.]+)""").Cast<Match>().Select(m => m.Groups[1].Value)).Distinct().ToArray();
        }

        [Fact]
        public void EveryLanguageAnswersEveryKeyTheWindowAsksForAndTheChoiceIsKept()
        {
            // The shared instance is switched through every language in turn, so the last
            // ChangeLanguage call decides what ends up in LangInfo.
            var manager = LocalizationManager.Instance;
            string[] keys = WindowKeys();
            // Checks that the regex found the window's calls; with an empty key list the
            // missing-key check below would pass with nothing tested.
            Assert.Contains("dialogs.cancel_confirmation.title", keys);
            try
            {
                var texts = LocalizationManager.SupportedLanguages.Keys.ToDictionary(code => code, code =>
                {
                    manager.ChangeLanguage(code);
                    Assert.Equal(code, manager.CurrentLanguageCode);
                    // A lookup that fails returns the key wrapped in brackets, so any key whose
                    // text equals [key] counts as missing.
                    string missing = string.Join(", ", keys.Where(k => manager[k] == $"[{k}]"));
                    Assert.True(missing == "", $"{code} lacks {missing}");
                    return manager.GetDialogString("upgrading_from_to", "1.2", "1.3");
                });
                // Requires eleven different formatted sentences, so a language falling back to
                // another language's wording would lower the count.
                Assert.Equal(11, texts.Values.Distinct().Count());
                Assert.Equal("Uppgraderar från version 1.2 till 1.3", texts["sv"]);
                // An unknown dialog key comes back in the bracketed form rather than throwing.
                Assert.Equal("[dialogs.nope]", manager.GetDialogString("nope"));
                Assert.Contains("{1}", manager.GetDialogString("upgrading_from_to", "1.2"));   // too few values: the text unfilled

                // Each ChangeLanguage overwrites the file, so passing requires pl to be the last
                // code the loop set.
                Assert.Equal("pl", File.ReadAllText(LangInfo));
                Assert.Equal("pl", Fresh().CurrentLanguageCode);   // the saved choice wins over the system language
            }
            finally { File.Delete(LangInfo); }
        }

        [Fact]
        public void WithoutASavedChoiceTheSystemLanguageIsUsedAndNorwegianCulturesShareNo()
        {
            // Removes any saved choice first, because a saved code would override the culture
            // under test.
            File.Delete(LangInfo);
            // CurrentUICulture is changed below; the original is restored in finally so later
            // tests see the usual culture.
            var culture = CultureInfo.CurrentUICulture;
            try
            {
                CultureInfo.CurrentUICulture = new CultureInfo("nb-NO");
                // nb-NO maps to no, not nb.
                Assert.Equal("no", Fresh().CurrentLanguageCode);
                CultureInfo.CurrentUICulture = new CultureInfo("pt-BR");
                // pt-BR reduces to the neutral code pt.
                Assert.Equal("pt", Fresh().CurrentLanguageCode);
                CultureInfo.CurrentUICulture = new CultureInfo("ja-JP");
                // A culture without a supported entry falls back to en.
                Assert.Equal("en", Fresh().CurrentLanguageCode);
            }
            finally { CultureInfo.CurrentUICulture = culture; }
        }

        [Fact]
        public void LegacyCleanupRemovesOnlyWhatPointsAtPririrex()
        {
            // Three subkeys are seeded under this HKLM key: one to be removed entirely, one to be
            // trimmed and one to be left alone.
            const string ifeo = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion\Image File Execution Options";
            // The Debugger value points at the notify executable, written in lowercase, and is the
            // subkey's only value, so the whole subkey is expected to go.
            using (var key = Registry.LocalMachine.CreateSubKey(ifeo + @"\remote.exe")) key.SetValue("Debugger", @"C:\Program Files (x86)\ValneLin\pririrex.notify.exe");
            // Besides the matching Debugger value this subkey also holds GlobalFlag, so only the
            // Debugger value should be removed and the subkey should stay.
            using (var key = Registry.LocalMachine.CreateSubKey(ifeo + @"\flagged.exe")) { key.SetValue("Debugger", "PririRex.Notify.exe"); key.SetValue("GlobalFlag", 2); }
            // A Debugger value that points elsewhere, which the cleanup must keep unchanged.
            using (var key = Registry.LocalMachine.CreateSubKey(ifeo + @"\other.exe")) key.SetValue("Debugger", "vsjitdebugger.exe");
            // Seeds the service key with a nested subkey and value, so the delete has to remove a
            // non-empty tree.
            using (var key = Registry.LocalMachine.CreateSubKey(@"SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module\Security")) key.SetValue("Security", new byte[] { 1 });

            IFEOLegacyCleanup.CleanupLegacyIFEOEntries();
            RegUnlocker.TakeOwnershipThenAclViaReginiAndDelete(@"SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module");
            // The second call finds no key and must still finish without throwing.
            RegUnlocker.TakeOwnershipThenAclViaReginiAndDelete(@"SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module");   // already gone

            using (var key = Registry.LocalMachine.OpenSubKey(ifeo))
            {
                Assert.DoesNotContain("remote.exe", key.GetSubKeyNames());
                using (var flagged = key.OpenSubKey("flagged.exe")) Assert.Equal(new[] { "GlobalFlag" }, flagged.GetValueNames());
                using (var other = key.OpenSubKey("other.exe")) Assert.Equal("vsjitdebugger.exe", other.GetValue("Debugger"));
            }
            Assert.Null(Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module"));
        }

        [Fact]
        public void ForceDeleteRemovesReadOnlyTreesAndGivesUpAfterItsAttempts()
        {
            // A unique folder under the temp directory, so repeated runs do not collide.
            string folder = Path.Combine(PanelStub.Temp, "legacy-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(folder, "sub"));
            File.WriteAllText(Path.Combine(folder, "sub", "lib.xml"), "x");
            // Makes the nested file read-only, so the delete has to cope with a read-only file
            // inside a subfolder.
            File.SetAttributes(Path.Combine(folder, "sub", "lib.xml"), FileAttributes.ReadOnly);
            // The second argument is the number of attempts.
            FolderDaclReset.ForceDeleteFolder(folder, 3);
            Assert.False(Directory.Exists(folder));

            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "held.dll"), "x");
            // chattr +i makes the file immutable, so no number of attempts can delete it.
            System.Diagnostics.Process.Start("chattr", $"+i \"{folder}/held.dll\"").WaitForExit();   // a file Windows would hold open
            try
            {
                // Once its two attempts fail, ForceDeleteFolder lets an exception out instead of
                // returning quietly.
                Assert.ThrowsAny<Exception>(() => FolderDaclReset.ForceDeleteFolder(folder, 2));
                Assert.True(File.Exists(Path.Combine(folder, "held.dll")));
            }
            finally { System.Diagnostics.Process.Start("chattr", $"-i \"{folder}/held.dll\"").WaitForExit(); }
        }

        [Fact]
        public void EnsureStoppedStopsARunningServiceAndPassesOverAMissingOne()
        {
            // Registers the update service defined by the service-side tests and starts it,
            // waiting up to twenty seconds for Running.
            var sc = ServiceSideTests.RegisterUpdateService();
            sc.Start();
            sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20));
            ServiceManager.EnsureStopped(ServiceSideTests.UpdateService, TimeSpan.FromSeconds(20));
            // ServiceController keeps the status it last read, so Refresh is needed before
            // checking it.
            sc.Refresh();
            Assert.Equal(ServiceControllerStatus.Stopped, sc.Status);

            // A name with no installed service must return without throwing.
            ServiceManager.EnsureStopped("No Such Service", TimeSpan.FromSeconds(1));
        }
    }
}
