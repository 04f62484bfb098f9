/*
 * Maps fixed dotted keys to Danish interface text and hands the text out through two lookups.
 * GetString resolves a key directly, and GetFormattedString resolves it the same way and then
 * fills numbered placeholders such as {0} with the caller's arguments. The table is built once per
 * instance by a field initializer and is only read afterwards, so neither method changes shared
 * state. A missing key does not throw; it yields the key wrapped in square brackets. Formatting
 * failures are absorbed too, so callers get the raw template instead of an exception. The keys
 * match those of the other language classes, so callers can switch languages behind
 * ILanguageStrings.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Danish language strings
    /// </summary>
    public class DanishStrings : ILanguageStrings
    {
        #region Private Members
        /// <summary>
        /// Keys are lowercase dotted paths grouped by prefix (dialogs, errors, features, install,
        /// installation, languages, splash, window). They are compared with the dictionary's
        /// default ordinal, case-sensitive comparer, so "Errors.backup_failed" would miss. The
        /// collection initializer calls Add for each pair, so a repeated key would throw
        /// ArgumentException when the class is constructed. Values holding {0} or {1} belong with
        /// GetFormattedString; "errors.critical_error" needs two arguments. Any literal brace added
        /// to a value must be doubled, or string.Format rejects the template. The \r\n\r\n pairs
        /// insert a blank line between paragraphs. The language names here are written in Danish.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Cancel" },
            { "dialogs.cancel_confirmation.message", "Er du sikker på, at du vil annullere installationen? Den igangværende proces stoppes." },
            { "dialogs.cancel_confirmation.title", "Annuller installation" },
            { "dialogs.closebutton", "Close" },
            { "dialogs.could_not_determine_version", "Kunne ikke bestemme installeret version: {0}" },
            { "dialogs.installation_cancelled_current", "Installation afbrudt, nuværende version af PririRex installeret" },
            { "dialogs.installation_cancelled_newer", "Installation afbrudt, nyere version af PririRex installeret" },
            { "dialogs.newer_version_installed", "Nyere version ({0}) allerede installeret" },
            { "dialogs.no_previous_installation", "Ingen tidligere installation fundet" },
            { "dialogs.same_version_installed", "Samme version allerede installeret" },
            { "dialogs.upgrade_detected.message", "En tidligere version af ValneLin PririRex er blevet opdaget. Dette installationsprogram vil opgradere PririRex til en nyere version.\r\n\r\nVil du fortsætte?" },
            { "dialogs.upgrade_detected.title", "Opgradering Installation" },
            { "dialogs.upgrading_from_to", "Opgraderer fra version {0} til {1}" },
            { "errors.pririrex_not_found", "PririRex ikke fundet, kan ikke køre" },
            { "errors.backup_failed", "Sikkerhedskopi fejlede: {0}" },
            { "errors.backup_failed_exit_code", "Sikkerhedskopi fejlede med exit kode {0}" },
            { "errors.backup_timeout", "Sikkerhedskopi operation fik timeout efter 5 minutter" },
            { "errors.critical_error", "Kritisk fejl under: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Indlejret ressource ikke fundet. Tilgængelige: {0}" },
            { "errors.error_during_upgrade_prep", "Fejl under opgradering forberedelse: {0}" },
            { "errors.error_restoring_backup", "Fejl ved gendannelse af sikkerhedskopi: {0}" },
            { "errors.error_rolling_back_services", "Fejl ved tilbagerulning af tjenester: {0}" },
            { "errors.failed_communicate_service", "Kunne ikke kommunikere med tjeneste: {0}" },
            { "errors.failed_remove_old_files", "Kunne ikke fjerne gamle installationsfiler: {0}" },
            { "errors.installation_failed", "Installation Fejlede" },
            { "errors.installation_zip_not_found", "Installation.zip ikke fundet" },
            { "errors.restore_error", "Gendannelse Fejl" },
            { "errors.service_stop_failed", "Kunne ikke stoppe PririRex tjeneste - kan ikke fortsætte med opgradering" },
            { "errors.source_directory_not_found", "Kilde-mappe ikke fundet: {0}" },
            { "errors.upgrade_error", "Opgradering Fejl" },
            { "errors.upgrade_failed_no_restore", "Opgradering fejlede - tidligere version kunne ikke gendannes. Geninstaller venligst." },
            { "errors.upgrade_failed_restored", "Opgradering fejlede - tidligere version gendannet" },
            { "features.browser_protection.description", "ValneLin PririRex Browser Security er en letvægts udvidelse, der tjekker hver side du besøger i realtid. Den blokerer øjeblikkeligt eller advarer dig om phishing- og svindelsites, lader dig definere brugerdefinerede blokeringsregler, og tilbyder URL-rapportering for at gøre nettet sikrere for alle." },
            { "features.browser_protection.title", "Browser Beskyttelse" },
            { "features.network_defense.description", "Netværksforsvar overvåger og styrker kontinuerligt din netværkstrafik ved at verificere, at du er forbundet til et betroet netværk og advare dig, hvis det virker usikkert, ved at detektere proxy- eller VPN-routing for at holde dine data private, og ved at opfange DNS-forespørgsler på TCP-lag for at forhindre enhver applikation i at nå domæner markeret som mistænkelige i vores trusselsdatabase." },
            { "features.network_defense.title", "Netværksforsvar" },
            { "features.proactive_scanner.description", "Vores Proaktive DarkWeb Scanner arbejder stille i baggrunden—24/7/365—og kontrollerer automatisk alle dine tilmeldte e-mailadresser, brugernavne og adgangskoder mod de største, mest opdaterede brud-databaser på planeten. Når der findes et match—om det er en lækket virksomhedskonto, en kundes e-mail, eller en højt placeret leders adgangskode—får du besked med det samme, så du kan handle." },
            { "features.proactive_scanner.title", "Proaktiv DarkWeb Scanner" },
            { "features.remote_desktop.description", "Vores Fjernskrivebord Beskyttelse overvåger stille hver proces, der åbner en fjernskrivebord-session og blokerer øjeblikkeligt enhver uønsket klient ved at krydstjekke med vores signaturdatabase. Du kan hvidliste betroede apps og modtage realtidsadvarsler og statistikker over blokerede forsøg." },
            { "features.remote_desktop.title", "Fjernskrivebord Beskyttelse" },
            { "install.button_install", "Installer" },
            { "install.legal_connector", " og " },
            { "install.legal_text", "Ved at installere eller bruge vores produkt accepterer du vores " },
            { "install.license_link", "Slutbruger Licensaftale" },
            { "install.privacy_link", "Privatlivspolitik" },
            { "install.tagline", "Installer nu og nyd" },
            { "installation.results.app_started", "Program startet" },
            { "installation.results.done", "Færdig" },
            { "installation.results.empty", "Tom" },
            { "installation.results.registry_created", "Register post oprettet" },
            { "installation.results.services_configured", "Tjenester konfigureret" },
            { "installation.results.uninstall_created", "Afinstallations post oprettet" },
            { "installation.status.backup_created", "Sikkerhedskopi oprettet med succes" },
            { "installation.status.backup_restored", "Sikkerhedskopi gendannet med succes" },
            { "installation.status.cancelled", "Installation afbrudt og rullet tilbage" },
            { "installation.status.completed", "Installation fuldført med succes!" },
            { "installation.status.creating_backup", "Opretter sikkerhedskopi..." },
            { "installation.status.initialized", "Installation Initialiseret 0%" },
            { "installation.status.old_files_removed", "Gamle installationsfiler fjernet" },
            { "installation.status.preparing_upgrade", "Forbereder opgradering..." },
            { "installation.status.ready_upgrade", "Klar til opgradering" },
            { "installation.status.removing_old_files", "Fjerner gamle installationsfiler..." },
            { "installation.status.restoring_backup", "Gendanner sikkerhedskopi..." },
            { "installation.status.rolling_back", "Ruller installation tilbage..." },
            { "installation.status.rolling_back_step", "Ruller tilbage: {0}" },
            { "installation.status.stopping_processes", "Stopper PririRex processer..." },
            { "installation.status.stopping_service", "Stopper PririRex tjeneste..." },
            { "installation.steps.additional_checks", "Yderligere Kontroller" },
            { "installation.steps.check_previous", "Kontrollerer tidligere installationer" },
            { "installation.steps.cleanup", "Rydder op i Installationsprogram" },
            { "installation.steps.create_desktop_shortcut", "Opretter skrivebord genvej" },
            { "installation.steps.create_folder", "Opretter PririRex undermappe" },
            { "installation.steps.create_start_menu", "Opretter Start Menu punkt" },
            { "installation.steps.extract_files", "Udpakker installationsfiler" },
            { "installation.steps.find_system_drive", "Finder Windows systemdrev" },
            { "installation.steps.locate_program_files", "Lokaliserer Programfiler mappe" },
            { "installation.steps.open_app", "Åbner Program" },
            { "installation.steps.register_windows", "Registrerer med Windows" },
            { "installation.steps.setup_autostart", "Opsætter automatisk start" },
            { "installation.steps.setup_services", "Opsætter Tjenester" },
            { "languages.danish", "Dansk" },
            { "languages.dutch", "Hollandsk" },
            { "languages.english", "Engelsk" },
            { "languages.french", "Fransk" },
            { "languages.german", "Tysk" },
            { "languages.italian", "Italiensk" },
            { "languages.norwegian", "Norsk" },
            { "languages.polish", "Polsk" },
            { "languages.portuguese", "Portugisisk" },
            { "languages.spanish", "Spansk" },
            { "languages.swedish", "Svensk" },
            { "splash.brand_name", "ValneLin" },
            { "splash.product_name", "PririRex" },
            { "window.title", "ValneLin PririRex Installationsprogram" }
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
            // TryGetValue does one hash lookup and signals a miss through its return value, so a
            // missing key needs no exception handling. For example, the key "errors.unknown" falls
            // through to "[errors.unknown]", which makes the gap visible in the interface instead
            // of leaving it blank. A null key is different: the dictionary throws
            // ArgumentNullException, and nothing here catches it.
            if (_strings.TryGetValue(key, out string value))
            {
                // A hit returns the stored text as is, with any {0} placeholders still unfilled,
                // so callers that need values inserted must go through GetFormattedString.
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
            // Resolution goes through GetString, so a missing key becomes the bracketed key. For
            // keys without braces that text contains no placeholders, and the Format call below
            // returns it unchanged. This call sits outside the try, so the ArgumentNullException
            // from a null key still reaches the caller.
            string format = GetString(key);
            // Only the formatting step is guarded, and the bare catch below absorbs every
            // exception type, not just FormatException.
            try
            {
                // Placeholders are filled by index from args. Called with
                // "dialogs.upgrading_from_to" and ("1.2", "1.3"), this gives "Opgraderer fra
                // version 1.2 til 1.3". Extra arguments are ignored: "errors.backup_failed" with
                // two arguments uses only the first. Too few arguments, such as that two-slot key
                // with only one, make string.Format throw FormatException. An explicitly null args
                // array throws ArgumentNullException. Both exceptions land in the catch.
                return string.Format(format, args);
            }
            catch
            {
                // After a failure the caller receives the unfilled template, for instance
                // "Opgraderer fra version {0} til {1}", so raw braces appear in the shown text.
                // Nothing is logged or rethrown.
                return format; // Return unformatted if formatting fails
            }
        }
        #endregion
    }
}
