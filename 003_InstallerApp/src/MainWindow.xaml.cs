/*
 * Runs a WPF installer that either takes the user through splash, install and progress screens or,
 * with a silent switch, installs with no visible window and reports the outcome as a process exit
 * code. StartInstallationProgress builds an ordered list of steps whose closures share local
 * paths, runs them one at a time, and checks a stop flag before and after each one. Steps that
 * change the machine record an undo action in completedSteps. A critical failure or a cancel calls
 * Rollback, which undoes those records newest first or, during an upgrade, copies a backup of the
 * old install folder back. Every method that touches a control returns early in silent mode,
 * because the window's components are never initialized there.
 */
using MibeNix.CommonLib;
using MibeNix.DataLib;
using MibeNix.IPC;
using MibeNix.Installer;
using MibeNix.Installer.TempFunctions;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Management;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading.Tasks;
using InstallerApp.Localization;
using Microsoft.CSharp.RuntimeBinder;
using Appcon = MibeNix.Custom;

namespace InstallerApp
{
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Splash timer. It fires once after three seconds to leave the splash screen and is
        /// stopped by its first tick or by a click on the splash. It stays null in silent mode.
        /// </summary>
        private System.Windows.Threading.DispatcherTimer timer;
        /// <summary>
        /// Set by a confirmed cancel or by StopInstallation. The step loop reads it before and
        /// after every step, so a step that is already running always finishes first.
        /// </summary>
        private bool shouldStopInstallation = false;
        private LocalizationManager localization;
        /// <summary>
        /// Decided from the command line before any UI is built. When true, InitializeComponent
        /// never runs, so named controls stay null and each UI method must return before it touches
        /// them.
        /// </summary>
        private bool silentMode = false;
        /// <summary>
        /// Process exit codes passed to ExitWithCode. In silent mode they are how a caller learns
        /// the outcome, and GetExitCodeMessage maps each one to an English sentence.
        /// </summary>
        private const int EXIT_SUCCESS = 0;
        private const int EXIT_SAME_VERSION = 1;
        private const int EXIT_NEWER_VERSION = 2;
        private const int EXIT_CRITICAL_ERROR = 3;
        private const int EXIT_USER_CANCELLED = 4;
        private const int EXIT_SERVICE_ERROR = 5;
        private const int EXIT_BACKUP_ERROR = 6;
        private const int EXIT_ROLLBACK_ERROR = 7;
        /// <summary>
        /// Set by the first two steps and kept for the rest of the run. The later step bodies read
        /// their own captured locals instead.
        /// </summary>
        private string installedSystemDrive;
        private string installedProgramFilesPath;
        /// <summary>
        /// Read by SetupServices, runMainApp and the backup restore in Rollback. It is written by
        /// the folder-creation step and by the upgrade branch of FindInstalledVersionsAsync.
        /// </summary>
        private string installedPath;

        /// <summary>
        /// Reads the switches first, because silentMode decides whether any of the WPF setup below
        /// may run. In GUI mode the splash is shown with a three-second timer; in silent mode the
        /// window is hidden and the install is queued.
        /// </summary>
        public MainWindow()
        {
            CheckCommandLineArguments();
            // Fetched in both modes, because step descriptions and error texts come from it even
            // when nothing is shown.
            localization = LocalizationManager.Instance;

            if (!silentMode)
            {
                InitializeComponent();
                InitializeProgressAnimation();
                InitializeLanguageSelector();
                SetupLocalization();
                ShowCancelButton();
                timer = new System.Windows.Threading.DispatcherTimer();
                timer.Interval = TimeSpan.FromSeconds(3);
                timer.Tick += Timer_Tick;
                timer.Start();

                SplashScreen.MouseDown += Splash_MouseDown;
            }
            else
            {
                // The window stays hidden, minimized and off the taskbar, so a silent run has no
                // visible surface.
                this.WindowState = WindowState.Minimized;
                this.ShowInTaskbar = false;
                this.Visibility = Visibility.Hidden;

                // Queued at Loaded priority rather than called here, so the install starts only
                // after the constructor has returned and the dispatcher loop is running.
                // StartSilentInstallation then awaits on that dispatcher.
                this.Dispatcher.BeginInvoke(new Action(() =>
                {
                    StartSilentInstallation();
                }), System.Windows.Threading.DispatcherPriority.Loaded);
            }
        }

        /// <summary>
        /// Matches whole arguments exactly and case-sensitively. "--silent" or "/silent" turn
        /// silent mode on, while "/SILENT" or "-silent" leave the GUI in place.
        /// </summary>
        private void CheckCommandLineArguments()
        {
            string[] args = Environment.GetCommandLineArgs();
            silentMode = args.Contains("--silent") || args.Contains("/silent");

            if (silentMode)
            {
                Console.WriteLine("Silent mode detected. Starting installation...");
            }
        }

        /// <summary>
        /// Undo records for the steps that changed the machine, in the order they finished.
        /// Rollback walks the list from the end and clears it afterwards. An empty list with no
        /// upgrade in progress lets a cancel shut the app down at once.
        /// </summary>
        private readonly List<CompletedStep> completedSteps = new List<CompletedStep>();
        /// <summary>
        /// Set by backupInstallation to the previous folder beside the install folder. Rollback
        /// restores from it only when that folder exists.
        /// </summary>
        private string backupPath = "";
        private string createdAnyTechFolder;
        private string createdPririRexFolder;
        /// <summary>
        /// Set when the installed version equals or exceeds this installer's. A stop in that state
        /// skips rollback, because this run changed nothing.
        /// </summary>
        private bool isAlreadyInstalled = false;
        /// <summary>
        /// Set once an upgrade is accepted. It switches Rollback to restoring the backup, makes
        /// RollbackFolderCreation delete the backup folder instead of the install folder, makes the
        /// version-check catch rethrow, and keeps a cancel from shutting the app down at once.
        /// </summary>
        private bool isUpgrading = false;
        /// <summary>
        /// Temp zip path and extraction temp folder, filled by ExtractInstallationFiles and deleted
        /// by CleanUp. The zip lies directly inside tempPath, so both deletes target the same
        /// folder.
        /// </summary>
        private string tempZip = "";
        private string tempPath = "";
        /// <summary>
        /// Service helper. SetupServices installs through it, and RollbackServices reads its
        /// MainServiceName.
        /// </summary>
        private readonly InstallerClient _client = new InstallerClient();


        /// <summary>
        /// Async void entry point for silent runs. StartInstallationProgress handles step failures
        /// and exits by itself. This catch only sees exceptions that escape it, such as one thrown
        /// while the step list is built or during Rollback, and turns them into exit code 3.
        /// </summary>
        private async void StartSilentInstallation()
        {
            try
            {
                await StartInstallationProgress();
            }
            catch (Exception ex)
            {
                LogError($"Silent installation failed: {ex.Message}");
                ExitWithCode(EXIT_CRITICAL_ERROR);
            }
        }

        private void LogError(string message)
        {
            LogToFile("ERROR", message);
        }

        private void LogInfo(string message)
        {
            LogToFile("INFO", message);
        }

        /// <summary>
        /// Appends one line with a timestamp, the level in brackets and the message to a fixed file
        /// in the user's temp folder. Write errors are swallowed, so a failed write does not
        /// interrupt the caller.
        /// </summary>
        private void LogToFile(string level, string message)
        {
            try
            {
                string logPath = Path.Combine(Path.GetTempPath(), "PririRex_Installer.log");
                string logEntry = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} [{level}] {message}";
                File.AppendAllText(logPath, logEntry + Environment.NewLine);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Called at the start of each attempt, so the log holds only the latest run. A missing or
        /// locked file is ignored.
        /// </summary>
        private void ClearLogFile()
        {
            try
            {
                string logPath = Path.Combine(Path.GetTempPath(), "PririRex_Installer.log");
                if (File.Exists(logPath))
                {
                    File.Delete(logPath);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Environment.Exit ends the process at once, in GUI mode too, so nothing after this call
        /// runs. The console line is written only in silent mode.
        /// </summary>
        private void ExitWithCode(int exitCode)
        {
            if (silentMode)
            {
                string message = GetExitCodeMessage(exitCode);
                Console.WriteLine($"Installation completed with exit code {exitCode}: {message}");
            }
            Environment.Exit(exitCode);
        }

        /// <summary>
        /// Fixed English texts for the silent-mode console line, whatever language is selected.
        /// Codes outside 0 to 7 give the default text.
        /// </summary>
        private string GetExitCodeMessage(int exitCode)
        {
            switch (exitCode)
            {
                case EXIT_SUCCESS:
                    return "Installation completed successfully";
                case EXIT_SAME_VERSION:
                    return "Same version already installed";
                case EXIT_NEWER_VERSION:
                    return "Newer version already installed";
                case EXIT_CRITICAL_ERROR:
                    return "Critical error occurred during installation";
                case EXIT_USER_CANCELLED:
                    return "Installation was cancelled by user";
                case EXIT_SERVICE_ERROR:
                    return "Service configuration error";
                case EXIT_BACKUP_ERROR:
                    return "Backup creation failed";
                case EXIT_ROLLBACK_ERROR:
                    return "Rollback operation failed";
                default:
                    return "Unknown exit code";
            }
        }


        /// <summary>
        /// Fills the combo box from the localization manager. Each item's Tag holds the language
        /// code for LanguageSelector_SelectionChanged, and the item flagged as current is selected.
        /// </summary>
        private void InitializeLanguageSelector()
        {
            if (silentMode)
            {
                return;
            }

            var languages = localization.GetAvailableLanguages();
            foreach (var lang in languages)
            {
                var item = new System.Windows.Controls.ComboBoxItem
                {
                    Content = lang.DisplayName,
                    Tag = lang.Code,
                    IsSelected = lang.IsSelected
                };
                LanguageSelector.Items.Add(item);

                if (lang.IsSelected)
                {
                    LanguageSelector.SelectedItem = item;
                }
            }
        }

        /// <summary>
        /// Subscribes once, so every PropertyChanged from the manager re-applies all texts. It then
        /// applies them immediately for the initial language.
        /// </summary>
        private void SetupLocalization()
        {

            if (silentMode)
            {
                return;
            }

            localization.PropertyChanged += (s, e) =>
            {
                UpdateUIText();
            };

            UpdateUIText();
        }

        /// <summary>
        /// Runs through Dispatcher.Invoke so it works when PropertyChanged is raised off the UI
        /// thread. A failed lookup stops the rest of this pass but is swallowed, so the texts
        /// already assigned keep their new values.
        /// </summary>
        private void UpdateUIText()
        {

            if (silentMode)
            {
                return;
            }

            this.Dispatcher.Invoke(() =>
            {
                try
                {
                    this.Title = localization.GetWindowString("title");
                    SplashBrandName.Text = localization.GetLocalizedString("splash.brand_name");
                    SplashProductName.Text = localization.GetLocalizedString("splash.product_name");

                    InstallTagline.Text = localization.GetInstallString("tagline");
                    InstallProductName.Text = localization.GetLocalizedString("splash.product_name");
                    InstallButton.Content = localization.GetInstallString("button_install");
                    LegalText.Text = localization.GetInstallString("legal_text");
                    LicenseLink.Text = localization.GetInstallString("license_link");
                    LegalConnector.Text = localization.GetInstallString("legal_connector");
                    PrivacyLink.Text = localization.GetInstallString("privacy_link");

                    ProgressProductNameBackground.Text = localization.GetLocalizedString("splash.product_name");
                    ProgressProductNameForeground.Text = localization.GetLocalizedString("splash.product_name");

                    // The progress label is replaced only while it still shows the initial text,
                    // so a language change during installation keeps the current step's status.
                    if (ProgressText.Text == "Install Initialized 0%" || ProgressText.Text.Contains("Install Initialized"))
                    {
                        ProgressText.Text = localization.GetInstallationString("status.initialized");
                    }

                    // Four carousel slides, each filled with the title and description of one
                    // feature key. StartCarousel cycles through the same four panels.
                    Slide1Title.Text = localization.GetFeatureString("proactive_scanner", "title");
                    Slide1Description.Text = localization.GetFeatureString("proactive_scanner", "description");

                    Slide2Title.Text = localization.GetFeatureString("browser_protection", "title");
                    Slide2Description.Text = localization.GetFeatureString("browser_protection", "description");

                    Slide3Title.Text = localization.GetFeatureString("remote_desktop", "title");
                    Slide3Description.Text = localization.GetFeatureString("remote_desktop", "description");

                    Slide4Title.Text = localization.GetFeatureString("network_defense", "title");
                    Slide4Description.Text = localization.GetFeatureString("network_defense", "description");
                }
                catch (Exception)
                {
                    // Silent exception handling to prevent crashes
                }
            });
        }

        /// <summary>
        /// The Tag set in InitializeLanguageSelector holds the language code. After the switch,
        /// every item's IsSelected is reset so that only the chosen item is flagged.
        /// </summary>
        private void LanguageSelector_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (silentMode)
            {
                return;
            }

            if (LanguageSelector.SelectedItem is System.Windows.Controls.ComboBoxItem selectedItem)
            {
                string langCode = selectedItem.Tag.ToString();
                localization.ChangeLanguage(langCode);

                foreach (System.Windows.Controls.ComboBoxItem item in LanguageSelector.Items)
                {
                    item.IsSelected = item.Tag.ToString() == langCode;
                }
            }
        }

        /// <summary>
        /// Splash timeout. The timer is stopped so it does not trigger the transition again.
        /// </summary>
        private void Timer_Tick(object sender, EventArgs e)
        {

            if (silentMode)
            {
                return;
            }

            timer.Stop();
            TransitionToInstallScreen();
        }

        /// <summary>
        /// A click on the splash skips the rest of the three-second wait.
        /// </summary>
        private void Splash_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            if (silentMode)
            {
                return;
            }

            timer.Stop();
            TransitionToInstallScreen();
        }

        /// <summary>
        /// Fades the splash out. Only when that storyboard completes does it point the fade-in at
        /// the install screen and make the screen hit-testable, so the install screen appears after
        /// the splash is gone.
        /// </summary>
        private void TransitionToInstallScreen()
        {
            if (silentMode)
            {
                return;
            }

            var fadeOutSplash = (System.Windows.Media.Animation.Storyboard)this.FindResource("FadeOut");
            var fadeInInstall = (System.Windows.Media.Animation.Storyboard)this.FindResource("FadeIn");

            fadeOutSplash.Completed += (s, e) =>
            {
                InstallScreen.IsHitTestVisible = true;
                System.Windows.Media.Animation.Storyboard.SetTarget(fadeInInstall, InstallScreen);
                fadeInInstall.Begin();
            };

            System.Windows.Media.Animation.Storyboard.SetTarget(fadeOutSplash, SplashScreen);
            fadeOutSplash.Begin();
        }

        /// <summary>
        /// Disables the button first so a second click cannot start a second run. The installation
        /// starts only after the install screen has faded out and the progress screen is shown.
        /// </summary>
        private void InstallButton_Click(object sender, RoutedEventArgs e)
        {

            if (silentMode)
            {
                return;
            }

            InstallButton.IsEnabled = false;

            var fadeOutInstall = (System.Windows.Media.Animation.Storyboard)this.FindResource("FadeOut");
            var fadeInProgress = (System.Windows.Media.Animation.Storyboard)this.FindResource("FadeIn");

            fadeOutInstall.Completed += (s, args) =>
            {
                // The progress screen is made visible before its fade-in starts, so the animation
                // has a visible target.
                ProgressScreen.Visibility = Visibility.Visible;
                ProgressScreen.IsHitTestVisible = true;

                System.Windows.Media.Animation.Storyboard.SetTarget(fadeInProgress, ProgressScreen);
                fadeInProgress.Begin();

                // The task is discarded, so the handler returns while the steps continue on the
                // dispatcher. StartInstallationProgress handles its own step failures and ends the
                // app when it is done.
                _ = StartInstallationProgress();
                StartShimmerAnimation();
                StartCarousel();
            };

            System.Windows.Media.Animation.Storyboard.SetTarget(fadeOutInstall, InstallScreen);
            fadeOutInstall.Begin();
        }

        /// <summary>
        /// Runs the whole install. The step bodies share systemDrive, programFilesPath and
        /// installPath through their closures, so the order is fixed. The Program Files path must
        /// be known before the version check and the folder step, and installPath must be set
        /// before extraction, shortcuts and registry entries. On success the method waits 1.5 s,
        /// then ends the app or exits with 0.
        /// </summary>
        private async Task StartInstallationProgress()
        {
            ClearLogFile();
            LogInfo("Starting new installation attempt");

            string systemDrive = "";
            string programFilesPath = "";
            string installPath = "";

            if (!silentMode)
            {
                StartShimmerAnimation();
                StartCarousel();
            }


            // Progress targets are spread across the steps: 10, 15, 20 and 25, then 30 to 60
            // during an upgrade, then 65, 75, 80, 85, 90 and 95, and finally 100 after the loop.
            var installSteps = new List<InstallStep>
             {

                 new InstallStep(localization.GetInstallationString("steps.find_system_drive"), true, async () =>
                 {
                     // The work runs on the thread pool. The continuation returns to the
                     // dispatcher, so the field write and UpdateProgress run on the UI thread.
                     systemDrive = await Task.Run(() => FindWindowsDrive());
                     installedSystemDrive = systemDrive;
                     UpdateProgress(10);
                     return systemDrive;
                 }),
                 new InstallStep(localization.GetInstallationString("steps.locate_program_files"), true, async () =>
                 {
                     programFilesPath = await Task.Run(() => FindProgramFilesFolder());
                     installedProgramFilesPath = programFilesPath;
                     UpdateProgress(15);
                     return programFilesPath;
                 }),

                new InstallStep(localization.GetInstallationString("steps.additional_checks"),true,
                    async () =>
                    {
                        UpdateProgress(20);
                        // Before the version check, removes a current folder that has fewer than
                        // five top-level files, so a partial install is treated as no install.
                        return await Task.Run(() => CheckIfDirectoryEmpty(programFilesPath));
                    }),
                     // pasivní custm funkce
                     new InstallStep(localization.GetInstallationString("steps.check_previous"),false, async () =>
                     {
                         // Non-critical legacy cleanup that only acts when Appcon.Data.Client is
                         // "ATC"; for any other value the step returns an empty string. Each
                         // removal below has its own try, so a failed uninstall, kill or delete is
                         // logged and the next removal still runs.
                         if (Appcon.Data.Client == "ATC")
                         {
                             UpdateProgress(25);

                             // Odebrání pro IFEO LEGACY
                             IFEOLegacyCleanup.CleanupLegacyIFEOEntries();

                             // uninstall legacy programu
                             if (Directory.Exists(Path.Combine(programFilesPath, "ValneLin PririRex")))
                             {

                                 // smazání programu
                                 LogInfo("Legacy PririRex installation found, attempting to remove");


                                 // zkopírování MSI
                                 var msiPath = Path.Combine(Path.GetTempPath(), "lecacyPririrex.msi");

                                 // Writes the embedded MSI to the temp folder so msiexec can open
                                 // it. A missing resource throws with the list of resource names,
                                 // which fails this non-critical step and skips the rest of the
                                 // legacy removal.
                                 Assembly assembly = Assembly.GetExecutingAssembly();
                                 using (var src = assembly.GetManifestResourceStream("MibeNix.Installer.legacyPririrex.msi"))
                                 {
                                     if (src == null)
                                         throw new InvalidOperationException(
                                             localization.GetErrorString("embedded_resource_not_found", string.Join(", ", assembly.GetManifestResourceNames())));
                                     using (var dst = File.Create(msiPath))
                                         src.CopyTo(dst);
                                 }


                                 //zkusí se msiexce pro využití stávající odinstalace
                                 if (File.Exists(msiPath))
                                 {
                                     try
                                     {
                                         // msiexec /x removes the product that this MSI describes.
                                         // /qn shows no UI and /norestart suppresses a reboot.
                                         var processMsi = new Process
                                         {
                                             StartInfo = new ProcessStartInfo
                                             {
                                                 FileName = "msiexec.exe",
                                                 Arguments = $"/x \"{msiPath}\" /qn /norestart",
                                                 UseShellExecute = false,
                                                 CreateNoWindow = true,
                                                 WindowStyle = ProcessWindowStyle.Hidden,
                                                 RedirectStandardOutput = true,
                                                 RedirectStandardError = true
                                             }
                                         };

                                         using (processMsi)
                                         {
                                             processMsi.Start();

                                             //čeká se na dokončení
                                             if (!processMsi.WaitForExit(300000)) // 5 minut timeout
                                             {
                                                 // A hung uninstall is killed after the five-minute
                                                 // wait, and the manual cleanup below still runs.
                                                 try { processMsi.Kill(); } catch { }
                                             }
                                         }
                                     }
                                     catch (Exception ex)
                                     {
                                         LogError($"MSI execution failed: {ex.Message}");
                                     }
                                 }

                                 //pokus o killnutí PID
                                 try
                                 {
                                     // Kills any remaining legacy service and DNS processes,
                                     // waiting up to 5 s for each, so their files are released
                                     // before the folder delete. A failed kill leaves both loops,
                                     // and the error is logged.
                                     var serviceProcesses = Process.GetProcessesByName("pririrex.service");
                                     foreach (var process in serviceProcesses)
                                     {
                                         process.Kill();
                                         process.WaitForExit(5000);
                                     }
                                     var dnsProcesses = Process.GetProcessesByName("pririrex.dns");
                                     foreach (var process in dnsProcesses)
                                     {
                                         process.Kill();
                                         process.WaitForExit(5000);
                                     }
                                 }
                                 catch (Exception ex)
                                 {
                                     LogError($"Failed to terminate process: {ex.Message}");
                                 }

                                 //smazání složky
                                 try
                                 {
                                     FolderDaclReset.ForceDeleteFolder(Path.Combine(programFilesPath, "ValneLin PririRex"), 3);
                                 }
                                 catch (Exception ex)
                                 {
                                     LogError($"Failed to delete legacy folder: {ex.Message}");
                                 }

                                 //smazání regu
                                 try
                                 {
                                     // The Security subkey is removed before its parent service
                                     // key. Each delete has its own try, so a failure on one still
                                     // lets the other be attempted.
                                     RegUnlocker.TakeOwnershipThenAclViaReginiAndDelete(@"SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module\Security");
                                 }
                                 catch (Exception ex)
                                 {
                                     LogError($"Failed to delete registry entry: {ex.Message}");
                                 }
                                 try
                                 {
                                     RegUnlocker.TakeOwnershipThenAclViaReginiAndDelete(@"SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module");
                                 }
                                 catch (Exception ex)
                                 {
                                     LogError($"Failed to delete registry entry: {ex.Message}");
                                 }
                             }
                         }

                         return "";
                     }),

                    // FINÁLNÍ ROZHODNUTÍ PRO POKRAČOVÁNÍ S INSTALACÍ
                    new InstallStep(localization.GetInstallationString("steps.check_previous"), true, async () =>
                    {
                        // Critical decision step. FindInstalledVersionsAsync may start an upgrade
                        // or set shouldStopInstallation, and the loop checks the flag as soon as
                        // this step returns.
                        UpdateProgress(25);
                        // Kontrola do verze a instalace
                        return await FindInstalledVersionsAsync(programFilesPath);
                    }),
                    
                    new InstallStep(localization.GetInstallationString("steps.create_folder"), true, async () =>
                    {
                        // CreateDirectory also succeeds when the folder already exists. The undo
                        // is recorded only after the folder exists, so a failure here leaves
                        // nothing for this step to roll back.
                        installPath = await Task.Run(() => CreatePririRexFolder(programFilesPath));
                        createdPririRexFolder = installPath;
                        installedPath = installPath; 

                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "PririRex Folder",
                            RollbackAction = () => RollbackFolderCreation(installPath),
                            Data = installPath
                        });

                        UpdateProgress(65);
                        return installPath;
                    }),
                    new InstallStep(localization.GetInstallationString("steps.extract_files"), true, async () =>
                    {
                        // Extraction overwrites existing files. Its undo is recorded only after
                        // extraction succeeds. After a partial extraction, the folder step's undo,
                        // which runs later in the newest-first rollback, removes the files on a
                        // fresh install.
                        var result = await Task.Run(() => ExtractInstallationFiles(installPath));

                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "Extracted Files",
                            RollbackAction = () => RollbackExtractedFiles(installPath),
                            Data = installPath
                        });

                        UpdateProgress(75);
                        return result;
                    }),
                    new InstallStep(localization.GetInstallationString("steps.setup_services"), true, async () =>
                    {
                        // Uses installedPath rather than the captured installPath; the folder step
                        // sets both.
                        await Task.Run(() => SetupServices(installedPath));
                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "Services Setup",
                            RollbackAction = () => RollbackServices()
                        });
                        UpdateProgress(80);
                        return localization.GetInstallationString("results.services_configured");
                    }),
                    new InstallStep(localization.GetInstallationString("steps.create_desktop_shortcut"), false, async () =>
                    {
                        // Non-critical. A shortcut failure is logged and the install continues,
                        // with no undo recorded for it.
                        string shortcutPath = await Task.Run(() => CreateDesktopShortcut(installPath));
                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "Desktop Shortcut",
                            RollbackAction = () => RollbackShortcut(shortcutPath),
                            Data = shortcutPath
                        });
                        UpdateProgress(85);
                        return shortcutPath;
                    }),
                    new InstallStep(localization.GetInstallationString("steps.setup_autostart"), false, async () =>
                    {
                        // Writes the per-user Run value. Its undo removes that value by name, so
                        // the record carries no data.
                        var result = await Task.Run(() => CreateRegistryStartup(installPath));
                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "Auto-start Registry",
                            RollbackAction = () => RollbackRegistryStartup()
                        });
                        UpdateProgress(90);
                        return result;
                    }),
                    new InstallStep(localization.GetInstallationString("steps.create_start_menu"), false, async () =>
                    {
                        // Does not move the progress bar; the next step sets it to 95.
                        string startMenuPath = await Task.Run(() => CreateStartMenuShortcut(installPath));
                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "Start Menu Shortcut",
                            RollbackAction = () => RollbackShortcut(startMenuPath),
                            Data = startMenuPath
                        });
                        return startMenuPath;
                    }),
                    new InstallStep(localization.GetInstallationString("steps.register_windows"), true, async () =>
                    {
                        // Critical. If the uninstall registration fails, everything recorded so
                        // far is rolled back.
                        UpdateProgress(95);
                        var result = await Task.Run(() => CreateUninstallEntry(installPath));
                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "Uninstall Registry",
                            RollbackAction = () => RollbackUninstallEntry()
                        });
                        return result;
                    }),
                    new InstallStep(localization.GetInstallationString("steps.open_app"), false, async () =>
                    {
                        // A launch failure, such as a missing executable, is only logged. The
                        // record added afterwards has no undo, so a later rollback just shows its
                        // name.
                        await Task.Run(() => runMainApp(installedPath));

                        completedSteps.Add(new CompletedStep
                        {
                            StepName = "Open App"
                        });
                        return localization.GetInstallationString("results.app_started");
                    }),
                    new InstallStep(localization.GetInstallationString("steps.cleanup"), false, async () =>
                    {
                        // Last step. Deletes the temp extraction folder and resets the setup
                        // registry entries through CleanUp.
                        await Task.Run(() => CleanUp());
                        return localization.GetInstallationString("results.done");
                    })
             };

            // The stop flag is checked before each step and again after it, because a step can
            // take long or can set the flag itself through StopInstallation.
            foreach (var step in installSteps)
            {
                if (shouldStopInstallation)
                {
                    // When the version check found the same or a newer install, nothing was
                    // changed, so the stop returns without rollback. Silent runs have already
                    // exited with 1 or 2 inside that check.
                    if (!isAlreadyInstalled)
                    {
                        await Rollback();
                    }
                    if (silentMode)
                    {
                        ExitWithCode(EXIT_USER_CANCELLED);
                    }
                    return;
                }

                try
                {
                    UpdateStatus(step.Description);
                    LogInfo($"Executing step: {step.Description}");

                    // Spuštění hlavního kroku
                    await step.ExecuteAsync();
                    if (shouldStopInstallation)
                    {
                        if (!isAlreadyInstalled)
                        {
                            await Rollback();
                        }
                        if (silentMode)
                        {
                            ExitWithCode(EXIT_USER_CANCELLED);
                        }
                        return;
                    }
                }
                catch (Exception ex)
                {
                    LogError($"Error in step '{step.Description}': {ex.Message}");
                    // A non-critical failure leaves only the log line above and falls through to
                    // the delay and the next step.
                    if (step.IsCritical)
                    {
                        ShowCloseButton();
                        if (!silentMode)
                        {
                            MessageBox.Show(
                                localization.GetErrorString("critical_error", step.Description, ex.Message),
                                localization.GetErrorString("installation_failed"),
                                MessageBoxButton.OK,
                                MessageBoxImage.Error);
                        }
                        // If restoring a backup fails, Rollback itself exits with 6; otherwise a
                        // silent run exits with 3 here.
                        await Rollback();
                        if (silentMode)
                        {
                            ExitWithCode(EXIT_CRITICAL_ERROR);
                        }
                        return;
                    }
                }

                // Each step is followed by a 500 ms pause, which adds 7 s across the 14 steps.
                await Task.Delay(500);
            }

            UpdateStatus(localization.GetInstallationString("status.completed"));
            UpdateProgress(100);
            LogInfo("Installation completed successfully");

            // Keeps the 100% state on screen for 1.5 s before ending.
            await Task.Delay(1500);

            if (silentMode)
            {
                ExitWithCode(EXIT_SUCCESS);
            }
            else
            {
                Application.Current.Shutdown();
            }
        }

        /// <summary>
        /// Undoes a failed or cancelled install. For an upgrade it copies the backup back over the
        /// install folder, which replaces the recorded steps, and restarts the service; otherwise
        /// it undoes the recorded steps newest first. A failed restore ends the process with code 6
        /// in both GUI and silent mode, since ExitWithCode always calls Environment.Exit.
        /// </summary>
        private async Task Rollback()
        {
            if (isUpgrading)
            {
                if (Directory.Exists(backupPath))
                {
                    try
                    {
                        UpdateStatus(localization.GetInstallationString("status.restoring_backup"));
                        LogInfo("Restoring backup after failed upgrade");

                        await Task.Run(() =>
                        {
                            // Recreates the install folder if the upgrade already deleted it, then
                            // copies the backup over it, overwriting files with the same name.
                            if (!Directory.Exists(installedPath))
                            {
                                Directory.CreateDirectory(installedPath);
                            }
                            CopyDirectory(backupPath, installedPath, true);
                        });

                        UpdateStatus(localization.GetInstallationString("status.backup_restored"));
                        LogInfo("Backup restored successfully");
                        // The restored installation takes the place of every recorded step, whose
                        // undo would delete its files, service, shortcuts, registry entries and
                        // the backup again.
                        completedSteps.Clear();
                    }
                    catch (Exception ex)
                    {
                        LogError($"Error restoring backup: {ex.Message}");
                        if (!silentMode)
                        {
                            MessageBox.Show(
                                localization.GetErrorString("error_restoring_backup", ex.Message),
                                localization.GetErrorString("restore_error"),
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning);
                        }
                        UpdateStatus(localization.GetErrorString("upgrade_failed_no_restore"));
                        ExitWithCode(EXIT_BACKUP_ERROR);
                        return;
                    }
                }

                // The service that was stopped for the upgrade is started again, even when there
                // is no backup folder to restore.
                await ServiceUtil.ManageService(PririRexData.ServiceName, ServiceUtil.ServiceAction.Start, null);
                UpdateStatus(localization.GetErrorString("upgrade_failed_restored"));
                UpdateProgress(0);
            }

            // After a successful restore the list is empty, so the loop below does nothing and
            // only CleanUp and the final status remain.
            UpdateStatus(localization.GetInstallationString("status.rolling_back"));
            LogInfo("Starting rollback process");

            // Progress counts down from 100. With four records, the bar targets 75, 50, 25 and 0
            // as each one is undone.
            int totalSteps = completedSteps.Count;
            int currentStep = 0;

            for (int i = completedSteps.Count - 1; i >= 0; i--)
            {
                var step = completedSteps[i];
                try
                {
                    UpdateStatus(localization.GetInstallationString("status.rolling_back_step", step.StepName));
                    LogInfo($"Rolling back step: {step.StepName}");

                    // Records without an undo, such as the app launch, still count toward the
                    // progress countdown.
                    if (step.RollbackAction != null)
                    {
                        step.RollbackAction();
                    }

                    currentStep++;
                    double progress = 100 - ((currentStep * 100.0) / totalSteps);
                    UpdateProgress(progress);

                    await Task.Delay(300);
                }
                catch (Exception ex)
                {
                    // A failed undo is logged, and the remaining records are still undone.
                    LogError($"Error during rollback of {step.StepName}: {ex.Message}");
                }
            }

            try
            {
                // Deletes the temp files and resets the setup registry entries. Failures here are
                // logged, so the final status and the close button still appear.
                CleanUp();
            }
            catch (Exception ex)
            {
                LogError($"Error during final cleanup: {ex.Message}");
            }

            UpdateStatus(localization.GetInstallationString("status.cancelled") );
            UpdateProgress(0);
            LogInfo("Rollback completed");
            ShowCloseButton();
            // Cleared so that a second Rollback call cannot undo the same steps twice.
            completedSteps.Clear();
        }

        /// <summary>
        /// Looks for an existing install in the current folder and compares its version with this
        /// installer's assembly version. A newer installer leads to an upgrade: prepare, back up,
        /// stop the service, delete the old files. A same or older installer stops the run. The
        /// returned localized text is discarded by the step loop.
        /// </summary>
        private async Task<string> FindInstalledVersionsAsync(string folder)
        {
            string dirpath = Path.Combine(folder, "ValneLin", "ValneLin PririRex", "current");

            // The first of these files that exists supplies the version. For example, if only the
            // service executable is present, its FileVersion is used.
            string[] possibleFiles = { "PririRex.exe", "PririRex.Service.exe", "PririRex.CommonLib.dll", "pririrex.dns.exe" };
            string versionFile = null;

            foreach (string file in possibleFiles)
            {
                string fullPath = Path.Combine(dirpath, file);
                if (File.Exists(fullPath))
                {
                    versionFile = fullPath;
                    break;
                }
            }

            if (versionFile != null)
            {
                try
                {
                    FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(versionFile);

                    Version currentAppVersion = Assembly.GetExecutingAssembly().GetName().Version;
                    Version installedVersion = new Version(versionInfo.FileVersion ?? "0.0.0.0");

                    int versionComparison = currentAppVersion.CompareTo(installedVersion);

                    if (versionComparison > 0)
                    {
                        UpdateProgress(30);
                        LogInfo($"Found older version {installedVersion}, upgrading to {currentAppVersion}");

                        // A declined upgrade stops the run before any backup is taken. isUpgrading
                        // is still false, so the Rollback that follows only runs CleanUp and
                        // resets the status.
                        if (!await StartUpgradeProcess(dirpath))
                        {
                            ShowCloseButton();
                            StopInstallation(localization.GetDialogString("installation_cancelled_current"));
                            CleanUp();
                            if (silentMode)
                            {
                                ExitWithCode(EXIT_USER_CANCELLED);
                            }
                            return localization.GetDialogString("installation_cancelled_current");
                        }

                        // Nastavení příznaku pro upgrade 
                        isUpgrading = true;
                        // The restore target, also when the upgrade stops before the folder step.
                        installedPath = dirpath;

                        // The backup is taken before the service stop check and the deletion of
                        // old files, so a failure in either of those later actions still leaves a
                        // copy to restore.
                        await backupInstallation(folder);
                        UpdateProgress(50);

                        // Waits up to five seconds for the service to stop. IsServiceRunning then
                        // decides whether the old files may be removed.
                        ServiceManager.EnsureStopped(PririRexData.ServiceName, TimeSpan.FromSeconds(5));
                        UpdateProgress(55);

                        // If the service is still running, the run stops, the service is started
                        // again, and the loop's rollback copies the backup over the still-intact
                        // files.
                        if (ServiceUtil.IsServiceRunning(PririRexData.ServiceName))
                        {
                            ShowCloseButton();
                            LogError("Failed to stop service during upgrade");
                            StopInstallation(localization.GetErrorString("service_stop_failed"));
                            await ServiceUtil.ManageService(PririRexData.ServiceName, ServiceUtil.ServiceAction.Start, null);
                            if (silentMode)
                            {
                                ExitWithCode(EXIT_SERVICE_ERROR);
                            }
                            return localization.GetErrorString("service_stop_failed");
                        }

                        // A failure here throws, which fails this critical step and lets Rollback
                        // copy the backup back.
                        await DeleteOldInstallationFiles(dirpath);
                        UpdateProgress(60);

                        return localization.GetDialogString("upgrading_from_to", installedVersion, currentAppVersion);
                    }
                    else if (versionComparison == 0)
                    {
                        // Same version: this run changes nothing, and isAlreadyInstalled lets the
                        // loop stop without rollback. The GUI stays open with a Close button.
                        ShowCloseButton();
                        LogInfo($"Same version {installedVersion} already installed");
                        StopInstallation(localization.GetDialogString("installation_cancelled_current"));
                        isAlreadyInstalled = true;
                        if (silentMode)
                        {
                            ExitWithCode(EXIT_SAME_VERSION);
                        }
                        return localization.GetDialogString("same_version_installed");
                    }
                    else
                    {
                        // The installed copy is newer. This is handled like the same-version case,
                        // but with exit code 2 in silent mode and a different message.
                        ShowCloseButton();
                        LogInfo($"Newer version {installedVersion} already installed, current installer is {currentAppVersion}");
                        StopInstallation(localization.GetDialogString("installation_cancelled_newer"));
                        isAlreadyInstalled = true;
                        if (silentMode)
                        {
                            ExitWithCode(EXIT_NEWER_VERSION);
                        }
                        return localization.GetDialogString("newer_version_installed", installedVersion);
                    }
                }
                catch (Exception ex)
                {
                    // Reached when the version file cannot be read or parsed. The step still
                    // succeeds, so installation goes on as for a fresh install. A failed backup
                    // or delete of an upgrade fails the step, which restores the backup.
                    if (isUpgrading) throw;
                    LogError($"Could not determine version: {ex.Message}");
                    return localization.GetDialogString("could_not_determine_version", ex.Message);
                }
            }

            // None of the known files is in the current folder, so the run continues as a fresh
            // install.
            LogInfo("No previous installation found");
            return localization.GetDialogString("no_previous_installation");
        }

        /// <summary>
        /// Ends the app directly, without rollback.
        /// </summary>
        private void CloseButton_Click(object sender, RoutedEventArgs e)
        {
            Application.Current.Shutdown();
        }

        /// <summary>
        /// The Tag tells Cancel from Close. Confirming a cancel only sets the flag; the loop stops
        /// after the step in progress and rolls back. With no step recorded yet there is nothing to
        /// undo, so the app shuts down at once, unless an upgrade's backup has begun.
        /// </summary>
        private void ActionButton_Click(object sender, RoutedEventArgs e)
        {
            if (ActionButton.Tag?.ToString() == "Cancel")
            {
                // The ?? fallbacks supply English texts when the localization lookup returns null.
                var result = MessageBox.Show(
                    localization.GetDialogString("cancel_confirmation.message") ?? "Are you sure you want to cancel the installation? This will stop the current process.",
                    localization.GetDialogString("cancel_confirmation.title") ?? "Cancel Installation",
                    MessageBoxButton.YesNo,
                    MessageBoxImage.Warning);

                if (result == MessageBoxResult.Yes)
                {
                    LogInfo("Installation cancelled by user");
                    shouldStopInstallation = true;

                    // An upgrade may be backing up or deleting the old files: the loop then stops
                    // and restores the backup.
                    if (completedSteps.Count == 0 && !isUpgrading)
                    {
                        Application.Current.Shutdown();
                    }
                }
            }
            else
            {
                Application.Current.Shutdown();
            }
        }

        /// <summary>
        /// Sets the shared action button's text and its Tag to "Cancel"; ActionButton_Click reads
        /// the Tag to choose between confirming a cancel and closing. Dispatcher.Invoke lets it be
        /// called from any thread.
        /// </summary>
        private void ShowCancelButton()
        {
            if (silentMode)
            {
                return;
            }

            this.Dispatcher.Invoke(new Action(() =>
            {
                if (ActionButton != null)
                {
                    ActionButton.Content = localization.GetDialogString("cancelbutton");
                    ActionButton.Tag = "Cancel";
                    ActionButton.Visibility = Visibility.Visible;
                }
            }));
        }

        /// <summary>
        /// Switches the same button to close mode. After this, a click shuts the app down without
        /// asking and without rollback.
        /// </summary>
        private void ShowCloseButton()
        {
            if (silentMode)
            {
                return;
            }

            this.Dispatcher.Invoke(new Action(() =>
            {
                if (ActionButton != null)
                {
                    ActionButton.Content = localization.GetDialogString("closebutton");
                    ActionButton.Tag = "Close";
                    ActionButton.Visibility = Visibility.Visible;
                }
            }));
        }

        /// <summary>
        /// Runs the delete on the thread pool, which is why the texts go through UpdateStatusSafe.
        /// Any failure is rethrown as a plain Exception that carries the original message in a
        /// localized text, so the calling critical step fails.
        /// </summary>
        private async Task DeleteOldInstallationFiles(string dirpath)
        {
            try
            {
                UpdateStatusSafe(localization.GetInstallationString("status.removing_old_files"));
                LogInfo("Removing old installation files");

                await Task.Run(() => DeleteInstallationDirectory(dirpath));

                UpdateStatusSafe(localization.GetInstallationString("status.old_files_removed"));
                LogInfo("Old installation files removed successfully");
            }
            catch (Exception ex)
            {
                LogError($"Error deleting old installation files: {ex.Message}");
                throw new Exception(localization.GetErrorString("failed_remove_old_files", ex.Message));
            }
        }

        /// <summary>
        /// Copies the current folder into the previous folder beside it with xcopy, on the thread
        /// pool and with a five-minute limit. With no current folder nothing is copied, and the
        /// method still succeeds.
        /// </summary>
        private async Task backupInstallation(string folder)
        {
            string dirpath = Path.Combine(folder, "ValneLin", "ValneLin PririRex", "current");
            backupPath = Path.Combine(folder, "ValneLin", "ValneLin PririRex", "previous");

            try
            {
                if (Directory.Exists(dirpath))
                {
                    UpdateStatusSafe(localization.GetInstallationString("status.creating_backup"));
                    LogInfo("Creating backup of current installation");

                    // Created ahead of xcopy so the destination exists. Files left there from an
                    // earlier backup are overwritten one by one; the folder is not emptied first.
                    Directory.CreateDirectory(backupPath);

                    await Task.Run(() =>
                    {
                        // /E copies subfolders including empty ones, /I treats the destination as
                        // a folder, /H includes hidden and system files, /Y overwrites without
                        // asking, and /Q suppresses the file names.
                        var processInfo = new ProcessStartInfo
                        {
                            FileName = "cmd.exe",
                            Arguments = $"/C xcopy \"{dirpath}\" \"{backupPath}\" /E /I /H /Y /Q",
                            UseShellExecute = false,
                            CreateNoWindow = true,
                            WindowStyle = ProcessWindowStyle.Hidden,
                            RedirectStandardOutput = true,
                            RedirectStandardError = true
                        };

                        using (var process = Process.Start(processInfo))
                        {
                            // 300000 ms is five minutes. A copy that runs longer is killed and
                            // reported as a TimeoutException.
                            if (!process.WaitForExit(300000))
                            {
                                try { process.Kill(); } catch { }
                                throw new TimeoutException(localization.GetErrorString("backup_timeout"));
                            }

                            // Any non-zero code fails the backup; 4 is xcopy's initialization
                            // error, such as too little disk space.
                            if (process.ExitCode != 0)
                            {
                                string stdout = process.StandardOutput.ReadToEnd();
                                string stderr = process.StandardError.ReadToEnd();
                                throw new Exception(localization.GetErrorString("backup_failed_exit_code", process.ExitCode));
                            }
                        }
                    });

                    UpdateStatusSafe(localization.GetInstallationString("status.backup_created"));
                    LogInfo("Backup created successfully");
                }
                else
                {
                    UpdateStatusSafe(localization.GetDialogString("no_previous_installation"));
                    LogInfo("No previous installation to backup");
                }
            }
            catch (Exception ex)
            {
                LogError($"Error creating backup: {ex.Message}");
                try
                {
                    // Deletes the partial copy so a later Rollback finds no backup folder and does
                    // not restore from it. A failure of this delete is ignored, and the original
                    // error is still thrown.
                    if (Directory.Exists(backupPath))
                    {
                        Directory.Delete(backupPath, true);
                    }
                }
                catch { }
                // The step fails as critical, because isUpgrading is already true and the catch in
                // FindInstalledVersionsAsync rethrows.
                throw new Exception(localization.GetErrorString("backup_failed", ex.Message));
            }
        }

        /// <summary>
        /// Status update for code that may run off the UI thread. On the dispatcher it writes
        /// directly; elsewhere it posts with BeginInvoke, so the caller does not wait. Unlike
        /// UpdateStatus, it writes no log line in silent mode.
        /// </summary>
        private void UpdateStatusSafe(string status)
        {
            if (silentMode)
            {
                return;
            }

            if (Application.Current?.Dispatcher?.CheckAccess() == true)
            {
                ProgressText.Text = status;
            }
            else
            {
                Application.Current?.Dispatcher?.BeginInvoke(new Action(() =>
                {
                    ProgressText.Text = status;
                }));
            }
        }

        /// <summary>
        /// Recursive copy used for the backup restore. Only a missing source folder throws. A file
        /// or subfolder that fails to copy is written to the console and skipped, so a restore can
        /// finish with files missing while Rollback still reports it restored. Existing destination
        /// files are overwritten.
        /// </summary>
        private void CopyDirectory(string sourceDir, string destinationDir, bool recursive)
        {
            var dir = new DirectoryInfo(sourceDir);
            if (!dir.Exists)
                throw new DirectoryNotFoundException(localization.GetErrorString("source_directory_not_found", dir.FullName));

            Directory.CreateDirectory(destinationDir);
            foreach (FileInfo file in dir.GetFiles())
            {
                try
                {
                    var targetFilePath = Path.Combine(destinationDir, file.Name);
                    file.CopyTo(targetFilePath, true);
                }
                catch (Exception ex)
                {
                    Console.WriteLine($"Failed to copy {file.Name}: {ex.Message}");
                }
            }
            if (recursive)
            {
                foreach (DirectoryInfo subDir in dir.GetDirectories())
                {
                    try
                    {
                        var newDestinationDir = Path.Combine(destinationDir, subDir.Name);
                        CopyDirectory(subDir.FullName, newDestinationDir, true);
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine($"Failed to copy directory {subDir.Name}: {ex.Message}");
                    }
                }
            }
        }

        /// <summary>
        /// Prepares an upgrade by killing running app processes and asking the service, over a
        /// pipe, to remove protection. Silent runs go ahead without asking; GUI runs ask Yes or No
        /// and return false only on No. Errors during preparation are logged or shown, but the
        /// method still returns true, so the upgrade goes ahead.
        /// </summary>
        private async Task<bool> StartUpgradeProcess(string folder)
        {

            if (silentMode)
            {
                LogInfo("Silent mode: Automatically proceeding with upgrade");

                UpdateStatus(localization.GetInstallationString("status.preparing_upgrade"));
                try
                {
                    UpdateStatus(localization.GetInstallationString("status.stopping_processes"));
                    StopPririRexProcesses();
                    UpdateProgress(35);

                    UpdateStatus(localization.GetInstallationString("status.stopping_service"));
                    await StopPririRexServiceViaPipe();
                    UpdateProgress(45);

                    UpdateStatus(localization.GetInstallationString("status.ready_upgrade"));
                    return true;
                }
                catch (Exception ex)
                {
                    LogError($"Error during upgrade preparation: {ex.Message}");
                    return true;
                }
            }

            if (MessageBox.Show(
                localization.GetDialogString("upgrade_detected.message"),
                localization.GetDialogString("upgrade_detected.title"),
                MessageBoxButton.YesNo,
                MessageBoxImage.Information) == MessageBoxResult.No)
            {
                return false;
            }

            UpdateStatus(localization.GetInstallationString("status.preparing_upgrade"));
            try
            {
                UpdateStatus(localization.GetInstallationString("status.stopping_processes"));
                StopPririRexProcesses();
                UpdateProgress(35);

                UpdateStatus(localization.GetInstallationString("status.stopping_service"));
                await StopPririRexServiceViaPipe();
                UpdateProgress(45);

                UpdateStatus(localization.GetInstallationString("status.ready_upgrade"));
                return true;
            }
            catch (Exception ex)
            {
                if (!silentMode)
                {
                    MessageBox.Show(
                        localization.GetErrorString("error_during_upgrade_prep", ex.Message),
                        localization.GetErrorString("upgrade_error"),
                        MessageBoxButton.OK,
                        MessageBoxImage.Warning);
                }
                return true;
            }
        }

        /// <summary>
        /// Undo for service setup. Stops the main service, waiting up to 5 s, and removes it with
        /// sc delete. Errors are logged, and shown in the GUI, but not rethrown, so Rollback
        /// continues with the older records.
        /// </summary>
        private void RollbackServices()
        {
            try
            {
                ServiceManager.EnsureStopped(_client.MainServiceName, TimeSpan.FromSeconds(5));
                InstallerClient.RunSc($"delete \"{_client.MainServiceName}\"", false, out _, out _);
            }
            catch (Exception ex)
            {
                LogError($"Error rolling back services: {ex.Message}");
                if (!silentMode)
                {
                    MessageBox.Show(localization.GetErrorString("error_rolling_back_services", ex.Message));
                }
            }
        }

        /// <summary>
        /// On a fresh install the whole install folder is deleted. During an upgrade the install
        /// folder is left for the restore, and the backup folder is deleted instead if it exists.
        /// </summary>
        private void RollbackFolderCreation(string folderPath)
        {
            try
            {
                if (!isUpgrading && Directory.Exists(folderPath))
                {
                    // Nová instalace - smazat složku 
                    DeleteInstallationDirectory(folderPath);
                }
                else if (Directory.Exists(backupPath))
                {
                    // Upgrade za předpokladu že její základ je vytvořen pro backupu - když už backup existuje, smažeme ji
                    DeleteInstallationDirectory(backupPath);
                }
            }
            catch (Exception ex)
            {
                string logPath = isUpgrading ? backupPath : folderPath;
                LogError($"Error rolling back folder creation for {logPath}: {ex.Message}");
            }
        }

        /// <summary>
        /// Deletes every file under the install folder, recursively, but leaves the folders; a
        /// locked file is skipped. The folder step's undo, which runs after this one in rollback
        /// order, removes the folders.
        /// </summary>
        private void RollbackExtractedFiles(string installPath)
        {
            try
            {
                if (Directory.Exists(installPath))
                {
                    var files = Directory.GetFiles(installPath, "*", SearchOption.AllDirectories);
                    foreach (string file in files)
                    {
                        try
                        {
                            File.Delete(file);
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogError($"Error rolling back extracted files: {ex.Message}");
            }
        }

        private void RollbackFolderPermissions(string folderPath)
        {
            try
            {
                if (Directory.Exists(folderPath))
                {
                    DirectoryInfo dInfo = new DirectoryInfo(folderPath);
                    DirectorySecurity dSecurity = dInfo.GetAccessControl();

                    var accessRules = dSecurity.GetAccessRules(true, false, typeof(SecurityIdentifier));
                    foreach (FileSystemAccessRule rule in accessRules)
                    {
                        dSecurity.RemoveAccessRule(rule);
                    }

                    dInfo.SetAccessControl(dSecurity);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Deletes the recorded .lnk file if it exists. It serves both the desktop and the Start
        /// menu shortcut, and errors are ignored.
        /// </summary>
        private void RollbackShortcut(string shortcutPath)
        {
            try
            {
                if (File.Exists(shortcutPath))
                {
                    File.Delete(shortcutPath);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Removes the per-user Run value written by CreateRegistryStartup. The false argument
        /// means a missing value is not an error.
        /// </summary>
        private void RollbackRegistryStartup()
        {
            try
            {
                using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Run", true))
                {
                    key?.DeleteValue("ValneLin PririRex", false);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Deletes the whole per-user uninstall key with its values. The false argument means a
        /// missing key is not an error.
        /// </summary>
        private void RollbackUninstallEntry()
        {
            try
            {
                string uninstallKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\ValneLinPririRex";
                Registry.CurrentUser.DeleteSubKeyTree(uninstallKey, false);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// In silent mode the status becomes a log line. Otherwise Dispatcher.Invoke writes it
        /// synchronously, so a caller on another thread waits for the label update.
        /// </summary>
        private void UpdateStatus(string status)
        {
            if (silentMode)
            {
                LogInfo($"Status: {status}");
                return;
            }

            this.Dispatcher.Invoke(() => ProgressText.Text = status);
        }


        /// <summary>
        /// Value the bar and the logo currently show. AnimationTimer_Tick moves it one unit per
        /// tick toward targetProgressValue, the latest value passed to UpdateProgress.
        /// </summary>
        private double currentProgressValue = 0;
        private System.Windows.Threading.DispatcherTimer animationTimer;
        private double targetProgressValue = 0;

        /// <summary>
        /// Creates the 20 ms animation timer without starting it; UpdateProgress starts it and the
        /// tick handler stops it on arrival. It is not created in silent mode, which is why
        /// UpdateProgress returns before it touches the timer there.
        /// </summary>
        private void InitializeProgressAnimation()
        {
            if (silentMode)
            {
                return;
            }

            animationTimer = new System.Windows.Threading.DispatcherTimer();
            animationTimer.Interval = TimeSpan.FromMilliseconds(20);
            animationTimer.Tick += AnimationTimer_Tick;
        }

        /// <summary>
        /// Moves one percent per 20 ms tick, which is 50 percent per second, so going from 25 to 65
        /// takes 40 ticks, about 0.8 s. The last move is clamped to the target, so a fractional
        /// target such as 66.67 is reached exactly and the equality check below stops the timer.
        /// </summary>
        private void AnimationTimer_Tick(object sender, EventArgs e)
        {
            if (silentMode)
            {
                return;
            }

            if (currentProgressValue < targetProgressValue)
            {
                currentProgressValue += 1.0;
                if (currentProgressValue > targetProgressValue)
                {
                    currentProgressValue = targetProgressValue;
                }
            }
            else if (currentProgressValue > targetProgressValue)
            {
                currentProgressValue -= 1.0;
                if (currentProgressValue < targetProgressValue)
                {
                    currentProgressValue = targetProgressValue;
                }
            }

            // The lit part of the logo grows upward from y=125 over 100 units. At 40% the glow is
            // 40 high and starts at y=85. At 100% the clip opens to 150 from y=0 to show the whole
            // logo.
            double iconVisibleHeight = 25.0;
            double iconTotalHeight = 125.0;

            double visibleGlowHeight = (iconTotalHeight - iconVisibleHeight) * (currentProgressValue / 100.0);
            double clipTopY = iconTotalHeight - visibleGlowHeight;

            if (currentProgressValue >= 100.0)
            {
                clipTopY = 0.0;
                visibleGlowHeight = 150.0;
            }

            LogoClip.Rect = new Rect(0, clipTopY, 400, visibleGlowHeight);

            // The bar is 300 wide at 100%, for example 90 at 30%. The glow sits 10 units to the
            // left of the fill's end.
            double progressWidth = 300 * (currentProgressValue / 100.0);
            ProgressBarFill.Width = progressWidth;
            ProgressGlow.Margin = new Thickness(progressWidth - 10, 0, 0, 0);

            // The cast truncates, so 66.67 shows as 66%.
            PercentageText.Text = $"{(int)currentProgressValue}%";

            if (currentProgressValue == targetProgressValue)
            {
                animationTimer.Stop();
            }
        }

        /// <summary>
        /// Moves the shimmer transform from 0 to 450 over three seconds, repeating indefinitely.
        /// </summary>
        private void StartShimmerAnimation()
        {
            if (silentMode)
            {
                return;
            }

            var shimmerAnimation = new System.Windows.Media.Animation.DoubleAnimation
            {
                From = 0,
                To = 450,
                Duration = TimeSpan.FromSeconds(3),
                RepeatBehavior = System.Windows.Media.Animation.RepeatBehavior.Forever
            };

            ShimmerTransform.BeginAnimation(System.Windows.Media.TranslateTransform.XProperty, shimmerAnimation);
        }

        /// <summary>
        /// Only sets the target, and starts the timer if it is idle; the animation catches up over
        /// later ticks. In silent mode the value is logged as a whole percent, so 66.67 appears as
        /// 67%.
        /// </summary>
        private void UpdateProgress(double progress)
        {
            if (silentMode)
            {
                LogInfo($"Progress: {progress:F0}%");
                return;
            }

            this.Dispatcher.Invoke(() =>
            {
                targetProgressValue = progress;

                if (!animationTimer.IsEnabled)
                {
                    animationTimer.Start();
                }
            });
        }

        /// <summary>
        /// Reads the SystemDrive variable and falls back to "C:" when it is unset. The result is
        /// only stored in installedSystemDrive.
        /// </summary>
        private string FindWindowsDrive()
        {
            return Environment.GetEnvironmentVariable("SystemDrive") ?? "C:";
        }

        /// <summary>
        /// The 32-bit Program Files folder is the base for every install path and for the version
        /// check.
        /// </summary>
        private string FindProgramFilesFolder()
        {
            return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
        }

        private void SetupServices(string folder)
        {
            _client.SetupServices(folder);
        }

        /// <summary>
        /// Calls SimpleTaskCreator.CreateTask with a task name, the executable path and "/updated",
        /// then starts the app. Silent runs start it with /minimized through shell execute; the GUI
        /// starts it directly. A missing executable throws, which the non-critical step only logs.
        /// </summary>
        private void runMainApp(string folder)
        {
            var fullPath = Path.Combine(folder, "PririRex.exe");
            SimpleTaskCreator.CreateTask("PririRex Updated", $"{fullPath}", "/updated");
            if (silentMode)
            {
                if (File.Exists(fullPath))
                {
                    Process.Start(new ProcessStartInfo
                    {
                        FileName = fullPath,
                        Arguments = "/minimized",
                        UseShellExecute = true
                    });
                }
                else
                {
                    throw new Exception(localization.GetErrorString("pririrex_not_found"));
                }
            }
            else
            {
                if (File.Exists(fullPath))
                {
                    Process.Start(fullPath);
                }
                else
                {
                    throw new Exception(localization.GetErrorString("pririrex_not_found"));
                }
            }
        }

        /// <summary>
        /// Shared by the last step, by Rollback and by a declined upgrade. It resets the setup
        /// registry entries and deletes the temp extraction folder. Each delete is wrapped so that
        /// a missing folder is ignored, but errors from ClearSetupLatches are not caught here.
        /// </summary>
        private void CleanUp()
        {
            if (!silentMode)
            {
                ShowCloseButton();
            }

            ClearSetupLatches();

            try
            {
                Directory.Delete(Path.GetDirectoryName(tempZip), true);
            }
            catch (Exception)
            {
            }

            try
            {
                Directory.Delete(tempPath, true);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Counts only top-level files: a current folder with 4 files is deleted, while one with 5
        /// is kept for the version check. The returned text is the same either way.
        /// </summary>
        private string CheckIfDirectoryEmpty(string folder)
        {
            string dirpath = Path.Combine(folder, "ValneLin", "ValneLin PririRex", "current");
            if (Directory.Exists(dirpath) && (Directory.EnumerateFiles(dirpath).Count() < 5))
            {
                DeleteInstallationDirectory(dirpath);
            }
            return localization.GetInstallationString("results.empty");
        }

        /// <summary>
        /// Shows and logs the reason and sets the stop flag. The step that calls it still returns
        /// normally, and the loop acts on the flag right after that step.
        /// </summary>
        private void StopInstallation(string message)
        {
            UpdateStatus(message);
            LogError(message);
            shouldStopInstallation = true;
        }

        /// <summary>
        /// For each running app process, kills its child processes found through WMI and then the
        /// process itself, waiting up to 5 s for each. Failures for a single process are ignored.
        /// The final one-second sleep blocks the calling thread.
        /// </summary>
        private void StopPririRexProcesses()
        {

            try
            {
                var processes = Process.GetProcessesByName("PririRex");

                foreach (var process in processes)
                {
                    try
                    {
                        var childProcesses = GetChildProcesses(process.Id);
                        foreach (var childId in childProcesses)
                        {
                            try
                            {
                                var childProcess = Process.GetProcessById(childId);
                                childProcess.Kill();
                                childProcess.WaitForExit(5000);
                            }
                            catch
                            {
                            }
                        }

                        process.Kill();
                        process.WaitForExit(5000);
                    }
                    catch (Exception)
                    {
                    }
                }

                System.Threading.Thread.Sleep(1000);
            }
            catch (Exception ex)
            {
                LogError($"Error stopping processes: {ex.Message}");
            }
        }

        /// <summary>
        /// Queries Win32_Process in the local CIMV2 namespace for processes whose parent is the
        /// given id. Values that are missing or not integers become -1 and are filtered out. Any
        /// WMI failure gives an empty array, so the parent is still killed.
        /// </summary>
        private int[] GetChildProcesses(int parentId)
        {
            try
            {
                var scope = new ManagementScope(@"\\.\root\CIMV2");
                scope.Connect();

                var query = new ObjectQuery($"SELECT ProcessId FROM Win32_Process WHERE ParentProcessId = {parentId}");
                using (var searcher = new ManagementObjectSearcher(scope, query))
                using (var results = searcher.Get())
                {
                    return results.Cast<ManagementObject>()
                        .Select(mo =>
                        {
                            object val = mo["ProcessId"];
                            if (val == null || !int.TryParse(val.ToString(), out int id))
                                return -1;
                            return id;
                        })
                        .Where(pid => pid >= 0)
                        .ToArray();
                }
            }
            catch (Exception)
            {
                return new int[0];
            }
        }

        /// <summary>
        /// Sends "RemoveProtection" over a named pipe with a 5000 timeout argument. A non-ok status
        /// or an exception is only written to the console and never fails the upgrade, and the 2 s
        /// delay runs in every case.
        /// </summary>
        private async Task StopPririRexServiceViaPipe()
        {
            try
            {
                var client = new NewPipeClient("ValneLinPririRexService");
                var response = await client.SendFunctionAsync("RemoveProtection", null, 5000);

                if (response.Status != "ok")
                {
                    Console.WriteLine(localization.GetErrorString("failed_communicate_service", response.Error));
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(localization.GetErrorString("failed_communicate_service", ex.Message));
            }

            await Task.Delay(2000);
        }

        /// <summary>
        /// Deletes a folder tree with fallbacks. A missing folder returns at once. Access denied
        /// leads to an ownership change and a retry. An IOException with the HResult checked here
        /// leads to a 2 s wait and one retry, then rmdir. Any other error goes to rmdir. Errors
        /// from the ownership change reach the caller, but rmdir failures are silent, so the folder
        /// can remain without any exception.
        /// </summary>
        private void DeleteInstallationDirectory(string directoryPath)
        {
            if (!Directory.Exists(directoryPath))
            {
                return;
            }

            try
            {
                Directory.Delete(directoryPath, true);
            }
            catch (UnauthorizedAccessException)
            {
                TryDeleteWithOwnershipChange(directoryPath);
            }
            catch (IOException ex) when (ex.HResult == -2147024864)
            {
                Thread.Sleep(2000);
                try
                {
                    Directory.Delete(directoryPath, true);
                }
                catch
                {
                    TryDeleteWithCmd(directoryPath);
                }
            }
            catch (Exception)
            {
                // Použít cmd jako fallback
                TryDeleteWithCmd(directoryPath);
            }
        }

        /// <summary>
        /// Makes the current user the owner of the top folder, adds an inherited full-control rule
        /// for that user, clears file attributes and deletes the tree. Any failure is rethrown to
        /// the caller of DeleteInstallationDirectory.
        /// </summary>
        private void TryDeleteWithOwnershipChange(string directoryPath)
        {
            try
            {
                DirectoryInfo dirInfo = new DirectoryInfo(directoryPath);
                DirectorySecurity security = dirInfo.GetAccessControl();

                WindowsIdentity currentUser = WindowsIdentity.GetCurrent();
                security.SetOwner(currentUser.User);
                dirInfo.SetAccessControl(security);

                FileSystemAccessRule rule = new FileSystemAccessRule(
                    currentUser.User,
                    FileSystemRights.FullControl,
                    InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit,
                    PropagationFlags.None,
                    AccessControlType.Allow);

                security.AddAccessRule(rule);
                dirInfo.SetAccessControl(security);

                ResetFileAttributes(directoryPath);

                Directory.Delete(directoryPath, true);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Sets the Normal attribute on the folder, then on all files and all subfolders, so
        /// read-only or hidden attributes do not block Directory.Delete. The first failure ends the
        /// pass silently.
        /// </summary>
        private void ResetFileAttributes(string directoryPath)
        {
            try
            {
                File.SetAttributes(directoryPath, FileAttributes.Normal);

                string[] files = Directory.GetFiles(directoryPath, "*", SearchOption.AllDirectories);
                foreach (string file in files)
                {
                    File.SetAttributes(file, FileAttributes.Normal);
                }

                string[] directories = Directory.GetDirectories(directoryPath, "*", SearchOption.AllDirectories);
                foreach (string dir in directories)
                {
                    File.SetAttributes(dir, FileAttributes.Normal);
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Last resort: cmd's rmdir /S /Q removes the tree without prompts. It waits up to 10 s and
        /// does not check the exit code, so success is not reported back.
        /// </summary>
        private void TryDeleteWithCmd(string directoryPath)
        {
            try
            {
                var processInfo = new ProcessStartInfo
                {
                    FileName = "cmd.exe",
                    Arguments = $"/C rmdir /S /Q \"{directoryPath}\"",
                    UseShellExecute = false,
                    CreateNoWindow = true,
                    WindowStyle = ProcessWindowStyle.Hidden
                };

                using (var process = Process.Start(processInfo))
                {
                    process.WaitForExit(10000);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns the current folder inside the product folder under the given base. The version
        /// check, the backup and the empty-folder check build the same path.
        /// </summary>
        private string CreatePririRexFolder(string folder)
        {
            string dirpath = Path.Combine(folder, "ValneLin", "ValneLin PririRex", "current");
            Directory.CreateDirectory(dirpath);
            return dirpath;
        }

        private string CreatePreviousPririRexFolder(string folder)
        {
            string dirpath = Path.Combine(folder, "ValneLin", "ValneLin PririRex", "previous");
            Directory.CreateDirectory(dirpath);
            return dirpath;
        }

        /// <summary>
        /// Copies the embedded installation zip into a new temp folder named ast_ plus six digits,
        /// for example ast_004217 for 4217, and extracts it into the install folder. The paths are
        /// kept in tempPath and tempZip so CleanUp can delete them. A missing resource throws with
        /// the list of resource names.
        /// </summary>
        private string ExtractInstallationFiles(string folder)
        {
            string tempF = Path.GetTempPath();
            tempPath = Path.Combine(tempF, $"ast_{new Random().Next(0, 1000000):D6}");
            Directory.CreateDirectory(tempPath);
            var zipPath = Path.Combine(tempPath, "Installation.zip");
            tempZip = Path.Combine(tempPath, "Installation.zip");

            Assembly assembly = Assembly.GetExecutingAssembly();
            using (var src = assembly.GetManifestResourceStream("MibeNix.Installer.installation.zip"))
            {
                if (src == null)
                    throw new InvalidOperationException(
                        localization.GetErrorString("embedded_resource_not_found", string.Join(", ", assembly.GetManifestResourceNames())));
                using (var dst = File.Create(zipPath))
                    src.CopyTo(dst);
            }

            string extractPath = folder;

            if (File.Exists(zipPath))
            {
                ExtractZipWithOverwrite(zipPath, extractPath);
            }
            else
            {
                throw new FileNotFoundException(localization.GetErrorString("installation_zip_not_found"));
            }

            return extractPath;
        }

        /// <summary>
        /// Entries with an empty Name are folder entries and are skipped, and parent folders are
        /// created for each file. An entry "bin/app.dll" lands at the install folder's bin
        /// subfolder, replacing any existing file.
        /// </summary>
        private void ExtractZipWithOverwrite(string zipPath, string extractPath)
        {
            using (var archive = ZipFile.OpenRead(zipPath))
            {
                foreach (var entry in archive.Entries)
                {
                    if (string.IsNullOrEmpty(entry.Name))
                        continue;

                    var entryPath = Path.Combine(extractPath, entry.FullName);
                    var directoryPath = Path.GetDirectoryName(entryPath);

                    if (!Directory.Exists(directoryPath))
                        Directory.CreateDirectory(directoryPath);

                    entry.ExtractToFile(entryPath, overwrite: true);
                }
            }
        }

        /// <summary>
        /// Creates a .lnk on the current user's desktop that points to the app in the install
        /// folder, and returns its path for the undo record.
        /// </summary>
        private string CreateDesktopShortcut(string folder)
        {
            string shortcutPath = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.Desktop),
                "ValneLin PririRex.lnk");

            string targetPath = Path.Combine(folder, "Pririrex.exe");

            CreateShortcut(shortcutPath, targetPath);

            return shortcutPath;
        }

        /// <summary>
        /// Writes a per-user Run value holding the quoted executable path followed by /minimized.
        /// If the Run key cannot be opened, nothing is written, but the success text is still
        /// returned.
        /// </summary>
        private string CreateRegistryStartup(string folder)
        {
            string targetPath = Path.Combine(folder, "Pririrex.exe");

            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Run", true))
            {
                key?.SetValue("ValneLin PririRex", $"\"{targetPath}\" /minimized");
            }

            return localization.GetInstallationString("results.registry_created");
        }

        /// <summary>
        /// Creates the same kind of shortcut in the current user's Start menu Programs folder.
        /// </summary>
        private string CreateStartMenuShortcut(string folder)
        {
            string startMenuPath = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.StartMenu),
                "Programs",
                "ValneLin PririRex.lnk");

            string targetPath = Path.Combine(folder, "Pririrex.exe");

            CreateShortcut(startMenuPath, targetPath);

            return startMenuPath;
        }

        /// <summary>
        /// Registers the app under the current user's Uninstall key with display name, version,
        /// icon, install location and uninstaller path. Without a version argument it uses this
        /// installer's FileVersion and falls back to 1.0.0.0. InstallDate is today as eight digits
        /// (year, month, day), and NoModify and NoRepair are set to 1.
        /// </summary>
        private string CreateUninstallEntry(string folder, string version = null)
        {
            string uninstallKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\ValneLinPririRex";

            if (string.IsNullOrEmpty(version))
            {
                try
                {
                    version = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion ?? "1.0.0.0";
                }
                catch
                {
                    version = "1.0.0.0";
                }
            }

            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(uninstallKey))
            {
                key?.SetValue("DisplayName", "ValneLin PririRex (" + Appcon.Data.Client + ")");
                key?.SetValue("DisplayVersion", version);
                key?.SetValue("DisplayIcon", Path.Combine(folder, "PririRex.exe"));
                key?.SetValue("Publisher", "ValneLin");
                key?.SetValue("InstallLocation", folder);
                key?.SetValue("UninstallString", Path.Combine(folder, "uninstaller.exe"));
                key?.SetValue("InstallDate", DateTime.Now.ToString("yyyyMMdd"));
                key?.SetValue("EstimatedSize", 120000);
                key?.SetValue("NoModify", 1);
                key?.SetValue("NoRepair", 1);
            }

            return localization.GetInstallationString("results.uninstall_created");
        }

        /// <summary>
        /// Creates the COM object for the given CLSID and drives it late-bound through dynamic.
        /// Every shortcut gets the argument "/elevate" and the target's folder as its working
        /// directory. The COM object is released in finally, even when Save throws.
        /// </summary>
        private void CreateShortcut(string shortcutPath, string targetPath)
        {
            Type shellType = Type.GetTypeFromCLSID(new Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8"));
            dynamic shell = Activator.CreateInstance(shellType);
            try
            {
                dynamic shortcut = shell.CreateShortcut(shortcutPath);
                shortcut.TargetPath = targetPath;
                shortcut.Arguments = "/elevate";
                shortcut.WorkingDirectory = Path.GetDirectoryName(targetPath);
                shortcut.Save();
            }
            finally
            {
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shell);
            }
        }


        /// <summary>
        /// Acts only while no msiexec process exists. In both the 64-bit and the 32-bit view of
        /// HKLM, it sets UpdateExeVolatile to 0 when that value is present and deletes the
        /// Installer InProgress and Rollback subkeys. The two deletes swallow their errors, but
        /// failures opening the key or setting the value reach CleanUp's caller.
        /// </summary>
        private static void ClearSetupLatches()
        {
            if (Process.GetProcessesByName("msiexec").Length == 0)
            {
                foreach (var view in new[] { RegistryView.Registry64, RegistryView.Registry32 })
                {
                    using (var root = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view))
                    {
                        using (var update = root.OpenSubKey(@"SOFTWARE\Microsoft\Updates", true))
                        {
                            if (update?.GetValue("UpdateExeVolatile") != null)
                                update.SetValue("UpdateExeVolatile", 0, RegistryValueKind.DWord);
                        }
                        try { root.DeleteSubKeyTree(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\InProgress", false); } catch { }
                        try { root.DeleteSubKeyTree(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\Rollback", false); } catch { }
                    }
                }
            }
        }
        #region slideshow


        /// <summary>
        /// Starts a four-second timer that advances through the four feature slides. The timer is
        /// not stored in a field, so nothing in this class stops it.
        /// </summary>
        private void StartCarousel()
        {
            if (silentMode)
            {
                return;
            }

            slides = new System.Windows.Controls.StackPanel[] { Slide1, Slide2, Slide3, Slide4 };

            var carouselTimer = new System.Windows.Threading.DispatcherTimer
            {
                Interval = TimeSpan.FromSeconds(4)
            };

            carouselTimer.Tick += (s, e) => AnimateSlideTransition();

            carouselTimer.Start();
        }

        /// <summary>
        /// Index of the slide being shown, from 0 to 3. It is updated when a transition starts, not
        /// when it completes.
        /// </summary>
        private int currentSlide = 0;
        private System.Windows.Controls.StackPanel[] slides;

        /// <summary>
        /// Cross-fades over 0.5 s: the next slide is made visible at opacity 0 and faded in while
        /// the current one fades out and is then hidden. The index wraps, for example from slide 3
        /// back to 0, and the dots update when the fade-out completes.
        /// </summary>
        private void AnimateSlideTransition()
        {

            if (silentMode)
            {
                return;
            }

            var currentPanel = slides[currentSlide];
            int nextSlide = (currentSlide + 1) % slides.Length;
            var nextPanel = slides[nextSlide];

            nextPanel.Visibility = Visibility.Visible;
            nextPanel.Opacity = 0;

            var fadeOut = new System.Windows.Media.Animation.DoubleAnimation(1, 0, TimeSpan.FromSeconds(0.5));
            fadeOut.Completed += (s, e) =>
            {
                currentPanel.Visibility = Visibility.Hidden;
                UpdateCarouselDots(nextSlide);
            };

            var fadeIn = new System.Windows.Media.Animation.DoubleAnimation(0, 1, TimeSpan.FromSeconds(0.5));

            currentPanel.BeginAnimation(OpacityProperty, fadeOut);
            nextPanel.BeginAnimation(OpacityProperty, fadeIn);

            currentSlide = nextSlide;
        }

        /// <summary>
        /// Gives the dot at activeIndex the first color and the other three dots the second. New
        /// brushes are created for each dot on every call.
        /// </summary>
        private void UpdateCarouselDots(int activeIndex)
        {
            if (silentMode)
            {
                return;
            }

            Dot1.Fill = activeIndex == 0 ?
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 120, 212)) :
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(221, 221, 221));

            Dot2.Fill = activeIndex == 1 ?
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 120, 212)) :
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(221, 221, 221));

            Dot3.Fill = activeIndex == 2 ?
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 120, 212)) :
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(221, 221, 221));

            Dot4.Fill = activeIndex == 3 ?
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 120, 212)) :
                new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(221, 221, 221));
        }

        /// <summary>
        /// Opens the terms page through shell execute, so the system's default handler for the
        /// address opens it.
        /// </summary>
        private void License_Click(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            if (silentMode)
            {
                return;
            }

            // ! Zde Licence odkaz !  ---------------------------------
            Process.Start(new ProcessStartInfo
            {
                FileName = "https://valnelin.example/terms-of-service/",
                UseShellExecute = true
            });
        }

        /// <summary>
        /// Opens the privacy page through shell execute, so the system's default handler for the
        /// address opens it.
        /// </summary>
        private void Privacy_Click(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {

            if (silentMode)
            {
                return;
            }

            // ! Zde Privacy odkaz !  ---------------------------------
            Process.Start(new ProcessStartInfo
            {
                FileName = "https://valnelin.example/pririrex/privacy-policy/",
                UseShellExecute = true
            });
        }
        #endregion

        /// <summary>
        /// Undo record. StepName is shown and logged during rollback, RollbackAction may be null,
        /// and Data holds the path the undo works on, where there is one.
        /// </summary>
        private class CompletedStep
        {
            public string StepName { get; set; }
            public Action RollbackAction { get; set; }
            public object Data { get; set; }
        }

        /// <summary>
        /// Holds a step's description, critical flag and body. The sync constructor wraps its
        /// action with Task.FromResult, so an exception from it is thrown when ExecuteAsync is
        /// called, which is still inside the loop's try. Async lambdas bind to the first
        /// constructor.
        /// </summary>
        private class InstallStep
        {
            public string Description { get; set; }
            public bool IsCritical { get; set; }
            public Func<Task<string>> ExecuteAsync { get; set; }

            public InstallStep(string desc, bool critical, Func<Task<string>> asyncAction)
            {
                Description = desc;
                IsCritical = critical;
                ExecuteAsync = asyncAction;
            }

            public InstallStep(string desc, bool critical, Func<string> syncAction)
            {
                Description = desc;
                IsCritical = critical;
                ExecuteAsync = () => Task.FromResult(syncAction());
            }
        }
    }
}
