/*
 * Provides the English interface text as a dictionary of dotted keys and two accessors over it.
 * GetString resolves a key or falls back to the bracketed key, and GetFormattedString reuses that
 * result as a composite format template and inserts caller arguments by index. The table is filled
 * once by the field initializer and only read by the methods below. Neither method throws for an
 * unknown key or for mismatched format arguments. Only a null key surfaces as an exception. The
 * keys correspond to those of the Danish and Dutch classes, so code working through
 * ILanguageStrings gets matching entries whichever language is active.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// English language strings
    /// </summary>
    public class EnglishStrings : ILanguageStrings
    {
        #region Private Members
        /// <summary>
        /// The dictionary keeps its default ordinal, case-sensitive comparer, so keys must be
        /// spelled exactly in their lowercase dotted form. The initializer adds entries with Add,
        /// so a second entry with an existing key would throw ArgumentException when EnglishStrings
        /// is instantiated. Placeholder counts matter to GetFormattedString:
        /// "dialogs.upgrading_from_to" and "errors.critical_error" need two arguments, and the
        /// other {0} entries need one. Any literal brace in a value must be doubled to survive
        /// string.Format. "installation.status.initialized" contains a plain "0%" and no
        /// placeholder.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Cancel" },
            { "dialogs.cancel_confirmation.message", "Are you sure you want to cancel the installation? This will stop the current process." },
            { "dialogs.cancel_confirmation.title", "Cancel Installation" },
            { "dialogs.closebutton", "Close" },
            { "dialogs.could_not_determine_version", "Could not determine installed version: {0}" },
            { "dialogs.installation_cancelled_current", "Installation cancelled, current version of PririRex installed" },
            { "dialogs.installation_cancelled_newer", "Installation cancelled, newer version of PririRex installed" },
            { "dialogs.newer_version_installed", "Newer version ({0}) already installed" },
            { "dialogs.no_previous_installation", "No previous installation found" },
            { "dialogs.same_version_installed", "Same version already installed" },
            { "dialogs.upgrade_detected.message", "A previous version of ValneLin PririRex has been detected. This installer will upgrade PririRex to a newer version.\r\n\r\nDo you want to continue?" },
            { "dialogs.upgrade_detected.title", "Upgrade Installation" },
            { "dialogs.upgrading_from_to", "Upgrading from version {0} to {1}" },
            { "errors.pririrex_not_found", "PririRex not found, cannot run" },
            { "errors.backup_failed", "Backup failed: {0}" },
            { "errors.backup_failed_exit_code", "Backup failed with exit code {0}" },
            { "errors.backup_timeout", "Backup operation timed out after 5 minutes" },
            { "errors.critical_error", "Critical error during: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Embedded resource not found. Available: {0}" },
            { "errors.error_during_upgrade_prep", "Error during upgrade preparation: {0}" },
            { "errors.error_restoring_backup", "Error restoring backup: {0}" },
            { "errors.error_rolling_back_services", "Error rolling back services: {0}" },
            { "errors.failed_communicate_service", "Failed to communicate with service: {0}" },
            { "errors.failed_remove_old_files", "Failed to remove old installation files: {0}" },
            { "errors.installation_failed", "Installation Failed" },
            { "errors.installation_zip_not_found", "Installation.zip not found" },
            { "errors.restore_error", "Restore Error" },
            { "errors.service_stop_failed", "Failed to stop PririRex service - cannot proceed with upgrade" },
            { "errors.source_directory_not_found", "Source directory not found: {0}" },
            { "errors.upgrade_error", "Upgrade Error" },
            { "errors.upgrade_failed_no_restore", "Upgrade failed - previous version could not be restored. Please reinstall." },
            { "errors.upgrade_failed_restored", "Upgrade failed - previous version restored" },
            { "features.browser_protection.description", "ValneLin PririRex Browser Security is a lightweight extension that checks every page you visit in real time. It instantly blocks or warns you about phishing and scam sites, lets you define custom blocking rules, and offers url reporting to keep the web safer for everyone." },
            { "features.browser_protection.title", "Browser Protection" },
            { "features.network_defense.description", "Network Defense continuously monitors and hardens your network traffic by verifying that you're connected to a trusted network and alerting you if it appears unsecured, detecting proxy or VPN routing to keep your data private, and intercepting DNS requests at the TCP layer to block any application from reaching domains flagged as suspicious in our threat database." },
            { "features.network_defense.title", "Network Defense" },
            { "features.proactive_scanner.description", "Our Proactive DarkWeb Scanner works quietly in the background—24/7/365—automatically checking all your subscribed email addresses, usernames and passwords against the largest, most up-to-date breach repositories on the planet. Whenever a match appears—whether it's a leaked corporate account, a customer's email, or a high-value executive's password—you're notified instantly so you can take action." },
            { "features.proactive_scanner.title", "Proactive DarkWeb Scanner" },
            { "features.remote_desktop.description", "Our Remote Desktop Protection silently monitors every process that opens a remote‐desktop session and instantly blocks any unwanted client by cross refrencing our signature database. You can whitelist trusted apps, and receive real‐time alerts and statistics of blocked attempts." },
            { "features.remote_desktop.title", "Remote Desktop Protection" },
            { "install.button_install", "Install" },
            { "install.legal_connector", " and " },
            { "install.legal_text", "By installing or using our product you agree to our " },
            { "install.license_link", "End user License Agreement" },
            { "install.privacy_link", "Privacy Policy" },
            { "install.tagline", "Install now and enjoy" },
            { "installation.results.app_started", "App started" },
            { "installation.results.done", "Done" },
            { "installation.results.empty", "Empty" },
            { "installation.results.registry_created", "Registry entry created" },
            { "installation.results.services_configured", "Services configured" },
            { "installation.results.uninstall_created", "Uninstall entry created" },
            { "installation.status.backup_created", "Backup created successfully" },
            { "installation.status.backup_restored", "Backup restored successfully" },
            { "installation.status.cancelled", "Installation cancelled and rolled back" },
            { "installation.status.completed", "Installation completed successfully!" },
            { "installation.status.creating_backup", "Creating backup..." },
            { "installation.status.initialized", "Install Initialized 0%" },
            { "installation.status.old_files_removed", "Old installation files removed" },
            { "installation.status.preparing_upgrade", "Preparing for upgrade..." },
            { "installation.status.ready_upgrade", "Ready for upgrade" },
            { "installation.status.removing_old_files", "Removing old installation files..." },
            { "installation.status.restoring_backup", "Restoring backup..." },
            { "installation.status.rolling_back", "Rolling back installation..." },
            { "installation.status.rolling_back_step", "Rolling back: {0}" },
            { "installation.status.stopping_processes", "Stopping PririRex processes..." },
            { "installation.status.stopping_service", "Stopping PririRex service..." },
            { "installation.steps.additional_checks", "Additional Checks" },
            { "installation.steps.check_previous", "Checking for previous installations" },
            { "installation.steps.cleanup", "Cleaning Up Installer" },
            { "installation.steps.create_desktop_shortcut", "Creating desktop shortcut" },
            { "installation.steps.create_folder", "Creating PririRex subfolder" },
            { "installation.steps.create_start_menu", "Creating Start Menu entry" },
            { "installation.steps.extract_files", "Extracting installation files" },
            { "installation.steps.find_system_drive", "Finding Windows system drive" },
            { "installation.steps.locate_program_files", "Locating Program Files folder" },
            { "installation.steps.open_app", "Opening App" },
            { "installation.steps.register_windows", "Registering with Windows" },
            { "installation.steps.setup_autostart", "Setting up auto-start" },
            { "installation.steps.setup_services", "Setting up Services" },
            { "languages.danish", "Dansk" },
            { "languages.dutch", "Nederlands" },
            { "languages.english", "English" },
            { "languages.french", "Français" },
            { "languages.german", "Deutsch" },
            { "languages.italian", "Italiano" },
            { "languages.norwegian", "Norsk" },
            { "languages.polish", "Polski" },
            { "languages.portuguese", "Português" },
            { "languages.spanish", "Español" },
            { "languages.swedish", "Svenska" },
            { "splash.brand_name", "ValneLin" },
            { "splash.product_name", "PririRex" },
            { "window.title", "ValneLin PririRex Installer" }
        };

        #endregion

        #region ILanguageStrings Implementation
        /// <summary>
        /// Get a localized string by key
        /// </summary>
        /// <param name="key">The localization key</param>
        /// <returns>The localized string or the key in brackets if not found</returns>
        public string GetString(string key)
        {
            // TryGetValue reports a miss through its return value, so unknown keys cost no
            // exception. The key "errors.unknown", for instance, produces "[errors.unknown]",
            // which makes a missing translation easy to spot in the interface. A null key is not
            // handled: the dictionary throws ArgumentNullException straight to the caller.
            if (_strings.TryGetValue(key, out string value))
            {
                // The value is returned unchanged, with placeholders unfilled. "Backup failed:
                // {0}" keeps its {0} unless the caller uses GetFormattedString.
                return value;
            }

            // Return the key in brackets if not found
            return $"[{key}]";
        }

        /// <summary>
        /// Get a formatted string with parameters
        /// </summary>
        /// <param name="key">The localization key</param>
        /// <param name="args">Format arguments</param>
        /// <returns>The formatted localized string</returns>
        public string GetFormattedString(string key, params object[] args)
        {
            // The template is fetched through GetString, so the same miss fallback applies. A
            // bracketed key without braces passes through string.Format unchanged. A null key
            // throws from here, before the try is entered.
            string format = GetString(key);
            // The guard wraps only the formatting call. The bare catch takes every exception type
            // it may raise.
            try
            {
                // Indexed placeholders are replaced from args in order.
                // "dialogs.upgrading_from_to" with ("3.0", "3.1") gives "Upgrading from version
                // 3.0 to 3.1". Additional arguments beyond the highest index are ignored.
                // Supplying fewer arguments than the template needs, such as one argument for that
                // key, makes string.Format throw FormatException. Passing a null args array throws
                // ArgumentNullException. Both are caught below.
                return string.Format(format, args);
            }
            catch
            {
                // After a failure the caller receives the unfilled template, for example
                // "Upgrading from version {0} to {1}", with literal braces visible. The failure is
                // neither logged nor rethrown.
                return format; // Return unformatted if formatting fails
            }
        }
        #endregion
    }
}
