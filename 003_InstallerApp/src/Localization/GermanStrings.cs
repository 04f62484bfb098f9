/*
 * Supplies the installer's German interface text from a single per-instance dictionary behind the
 * ILanguageStrings lookups. Keys are dotted identifiers whose first segment names the area of the
 * UI or the kind of message. GetString maps a key to its text and substitutes the bracketed key
 * when no entry exists. GetFormattedString first obtains that text through GetString, then uses it
 * as a string.Format template for the supplied arguments, returning the unfilled template if
 * formatting throws. The table is only read after construction, so the two methods can be called
 * in any order.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// German language strings for Installer
    /// </summary>
    public class GermanStrings : ILanguageStrings
    {
        /// <summary>
        /// Filled by a collection initializer that performs one Add per pair when the object is
        /// created, so repeating a key throws ArgumentException during construction. Lookups
        /// compare keys ordinally and case-sensitively. Entries with numbered braces such as {0}
        /// are meant to go through GetFormattedString. Embedded "\r\n\r\n" sequences separate a
        /// message heading from its detail with an empty line.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            // Window Titles
            { "window.title", "ValneLin PririRex Installer" },

            // Splash Screen
            { "splash.product_name", "PririRex" },
            { "splash.brand_name", "ValneLin" },

            // Installation Steps
            { "installation.steps.check_previous", "Vorherige Installationen überprüfen" },
            { "installation.steps.find_system_drive", "Windows-Systemlaufwerk finden" },
            { "installation.steps.locate_program_files", "Programme-Ordner lokalisieren" },
            { "installation.steps.create_folder", "PririRex-Unterordner erstellen" },
            { "installation.steps.extract_files", "Installationsdateien extrahieren" },
            { "installation.steps.create_desktop_shortcut", "Desktop-Verknüpfung erstellen" },
            { "installation.steps.create_start_menu", "Startmenü-Eintrag erstellen" },
            { "installation.steps.register_windows", "Bei Windows registrieren" },
            { "installation.steps.setup_services", "Services einrichten" },
            { "installation.steps.setup_autostart", "Autostart einrichten" },
            { "installation.steps.additional_checks", "Zusätzliche Überprüfungen" },
            { "installation.steps.cleanup", "Installer aufräumen" },
            { "installation.steps.open_app", "Anwendung öffnen" },

            // Installation Results
            { "installation.results.services_configured", "Services konfiguriert" },
            { "installation.results.registry_created", "Registry-Eintrag erstellt" },
            { "installation.results.uninstall_created", "Deinstallations-Eintrag erstellt" },
            { "installation.results.app_started", "Anwendung gestartet" },
            { "installation.results.done", "Fertig" },
            { "installation.results.empty", "Leer" },

            // Status Messages
            { "installation.status.initialized", "Installation initialisiert 0%" },
            { "installation.status.completed", "Installation erfolgreich abgeschlossen!" },
            { "installation.status.cancelled", "Installation abgebrochen und rückgängig gemacht" },
            { "installation.status.rolling_back", "Installation rückgängig machen..." },
            { "installation.status.rolling_back_step", "Rückgängig machen: {0}" },
            { "installation.status.creating_backup", "Backup erstellen..." },
            { "installation.status.backup_created", "Backup erfolgreich erstellt" },
            { "installation.status.stopping_processes", "PririRex-Prozesse stoppen..." },
            { "installation.status.stopping_service", "PririRex-Service stoppen..." },
            { "installation.status.restoring_backup", "Backup wiederherstellen..." },
            { "installation.status.backup_restored", "Backup erfolgreich wiederhergestellt" },
            { "installation.status.preparing_upgrade", "Vorbereitung für Upgrade..." },
            { "installation.status.ready_upgrade", "Bereit für Upgrade" },
            { "installation.status.removing_old_files", "Alte Installationsdateien entfernen..." },
            { "installation.status.old_files_removed", "Alte Installationsdateien entfernt" },

            // Dialog Messages
            { "dialogs.cancelbutton", "Abbrechen" },
            { "dialogs.cancel_confirmation.message", "Möchten Sie die Installation wirklich abbrechen? Der laufende Vorgang wird beendet." },
            { "dialogs.cancel_confirmation.title", "Installation abbrechen" },
            { "dialogs.closebutton", "Schließen" },
            { "dialogs.could_not_determine_version", "Installierte Version konnte nicht ermittelt werden: {0}" },
            { "dialogs.installation_cancelled_current", "Installation abgebrochen, aktuelle Version von PririRex installiert" },
            { "dialogs.installation_cancelled_newer", "Installation abgebrochen, neuere Version von PririRex installiert" },
            { "dialogs.newer_version_installed", "Neuere Version ({0}) bereits installiert" },
            { "dialogs.no_previous_installation", "Keine vorherige Installation gefunden" },
            { "dialogs.same_version_installed", "Gleiche Version bereits installiert" },
            { "dialogs.upgrade_detected.message", "Eine vorherige Version von ValneLin PririRex wurde erkannt. Dieser Installer wird PririRex auf eine neuere Version aktualisieren.\r\n\r\nMöchten Sie fortfahren?" },
            { "dialogs.upgrade_detected.title", "Upgrade-Installation" },
            { "dialogs.upgrading_from_to", "Upgrade von Version {0} auf {1}" },

            // Installation Buttons and UI
            { "install.button_install", "Installieren" },
            { "install.tagline", "Jetzt installieren und genießen" },

            // Languages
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

            // Features Screen
            { "features.browser_protection.title", "Browser-Schutz" },
            { "features.browser_protection.description", "Das ValneLin PririRex Browser-Plugin überprüft jede Webseite in Echtzeit, blockiert oder warnt vor Phishing- und Betrugsseiten und sorgt so für mehr Sicherheit beim Surfen." },
            { "features.proactive_scanner.title", "Proaktiver DarkWeb-Scanner" },
            { "features.proactive_scanner.description", "Unser proaktiver DarkWeb-Scanner überwacht 24/7 alle Ihre abonnierten E-Mails, Benutzernamen und Passwörter. Bei Übereinstimmungen—z. B. geleakte Konten oder Passwörter—benachrichtigen wir Sie sofort." },
            { "features.remote_desktop.title", "Remote-Desktop-Schutz" },
            { "features.remote_desktop.description", "Unser Remote-Desktop-Schutz überwacht jeden Prozess, der eine Fernzugriffs-Sitzung initiiert, und blockiert unbefugte Zugriffe umgehend durch Abgleich mit unserer umfassenden Signaturdatenbank. Vertrauenswürdige Anwendungen können Sie einfach auf die Whitelist setzen, und Sie erhalten Echtzeit-Benachrichtigungen sowie detaillierte Statistiken zu abgewehrten Versuchen." },
            { "features.network_defense.title", "Netzwerk-Schutz" },
            { "features.network_defense.description", "Der Netzwerk-Schutz schützt Ihr Netzwerk rund um die Uhr, überprüft die Verbindung, warnt bei Risiken, erkennt Nutzung von VPNs oder Proxys und blockiert verdächtige Webseiten, um Ihre Daten sicher zu halten." },

            // Install Screen Legal Links
            { "install.legal_text", "Durch die Installation oder Nutzung unseres Produkts stimmen Sie unserer " },
            { "install.license_link", "Endbenutzer-Lizenzvereinbarung" },
            { "install.legal_connector", " und " },
            { "install.privacy_link", "Datenschutzrichtlinie" },

            // Error Messages
            { "errors.critical_error", "Kritischer Fehler während: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Eingebettete Ressource nicht gefunden. Verfügbar: {0}" },
            { "errors.pririrex_not_found", "PririRex nicht gefunden, kann nicht ausgeführt werden" },
            { "errors.installation_zip_not_found", "Installation.zip nicht gefunden" },
            { "errors.source_directory_not_found", "Quellverzeichnis nicht gefunden: {0}" },
            { "errors.upgrade_failed_restored", "Upgrade fehlgeschlagen - vorherige Version wiederhergestellt" },
            { "errors.upgrade_failed_no_restore", "Upgrade fehlgeschlagen - vorherige Version konnte nicht wiederhergestellt werden. Bitte neu installieren." },
            { "errors.backup_failed", "Backup fehlgeschlagen: {0}" },
            { "errors.backup_failed_exit_code", "Backup fehlgeschlagen mit Exit-Code {0}" },
            { "errors.backup_timeout", "Backup-Vorgang nach 5 Minuten abgebrochen" },
            { "errors.restore_error", "Wiederherstellungsfehler" },
            { "errors.error_restoring_backup", "Fehler beim Wiederherstellen des Backups: {0}" },
            { "errors.error_during_upgrade_prep", "Fehler während Upgrade-Vorbereitung: {0}" },
            { "errors.upgrade_error", "Upgrade-Fehler" },
            { "errors.service_stop_failed", "PririRex-Service konnte nicht gestoppt werden - Upgrade kann nicht fortgesetzt werden" },
            { "errors.failed_communicate_service", "Kommunikation mit Service fehlgeschlagen: {0}" },
            { "errors.failed_remove_old_files", "Entfernen alter Installationsdateien fehlgeschlagen: {0}" },
            { "errors.error_rolling_back_services", "Fehler beim Rückgängigmachen der Services: {0}" },
            { "errors.installation_failed", "Installation Fehlgeschlagen" }
        };

        /// <summary>
        /// Returns the raw text, so templates retrieved this way keep their {0} and {1}
        /// placeholders unfilled.
        /// </summary>
        public string GetString(string key)
        {
            // A lookup miss does not throw. For "dialogs.unknown" the result is
            // "[dialogs.unknown]", so an absent translation appears on screen under its own key.
            // Passing null as the key makes the dictionary throw ArgumentNullException.
            return _strings.TryGetValue(key, out string value) ? value : $"[{key}]";
        }

        /// <summary>
        /// Placeholder numbers index into args. For example, "dialogs.upgrading_from_to" with "1.2"
        /// and "1.3" produces "Upgrade von Version 1.2 auf 1.3". "errors.backup_failed_exit_code"
        /// with 5 produces "Backup fehlgeschlagen mit Exit-Code 5". Arguments beyond the highest
        /// placeholder are ignored.
        /// </summary>
        public string GetFormattedString(string key, params object[] args)
        {
            // The lookup happens before the try block, so only formatting errors are caught, not a
            // null key. An unknown key arrives as "[key]", which contains no braces and so formats
            // to itself.
            string template = GetString(key);
            // string.Format throws FormatException when a placeholder index exceeds the supplied
            // arguments, for example one argument for the two-slot "errors.critical_error". It
            // also throws for unbalanced braces, and it throws ArgumentNullException for a null
            // args array.
            try
            {
                // This overload formats with the current thread culture, so numbers or dates
                // passed in follow that culture regardless of the German text around them.
                return string.Format(template, args);
            }
            catch
            {
                // Every exception type is caught here. The caller then gets the template with its
                // braces still present, e.g. "Backup fehlgeschlagen: {0}", rather than an
                // exception or a partly filled message.
                return template; // Return unformatted if formatting fails
            }
        }
    }
}
