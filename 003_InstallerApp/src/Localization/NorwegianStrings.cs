/*
 * Norwegian string table that LocalizationManager.LoadLanguage creates for the code "no", which
 * GetOSLanguageCode also returns for the cultures nb and nn. Lookups match the exact dotted key in
 * one dictionary. The prefixes dialogs, errors, features, install, installation, languages and
 * window match the manager's helper methods, while the splash keys are reached only through the
 * indexer or GetLocalizedString. Some values are composite-format templates with numbered
 * placeholders that GetFormattedString fills, and a missing key comes back as the key in brackets
 * instead of an exception.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Holds no state besides its dictionary, so each LoadLanguage("no") call gets a fresh,
    /// independent instance.
    /// </summary>
    public class NorwegianStrings : ILanguageStrings
    {
        /// <summary>
        /// Exact, case-sensitive match with the default comparer. Example: "window.title" gives
        /// "ValneLin PririRex Installasjonsprogram", while "Window.Title" gives "[Window.Title]".
        /// </summary>
        public string GetString(string key)
        {
            // The stored value may itself hold placeholders; GetString returns it as is, braces
            // included.
            if (_strings.TryGetValue(key, out string value))
            {
                return value;
            }
            // Same bracket form as the manager's own fallback, so callers cannot tell a missing
            // key from a failed lookup; a null key instead makes TryGetValue throw, and
            // GetLocalizedString catches that.
            return $"[{key}]";
        }

        /// <summary>
        /// Looks up the template first, then fills the placeholders. Example:
        /// ("dialogs.upgrading_from_to", "1.2", "1.3") gives "Oppgraderer fra versjon 1.2 til 1.3".
        /// </summary>
        public string GetFormattedString(string key, params object[] args)
        {
            string format = GetString(key);
            // string.Format throws when a placeholder index has no matching argument or args is
            // null; extra arguments are ignored, so passing one to a key without placeholders
            // returns the text unchanged.
            try
            {
                return string.Format(format, args);
            }
            catch
            {
                // On a format error the raw template is shown, braces included. Example:
                // "dialogs.upgrading_from_to" with only "1.2" fails on {1} and returns
                // "Oppgraderer fra versjon {0} til {1}".
                return format;
            }
        }

        /// <summary>
        /// An instance field initializer, so it is built before any method runs even though it
        /// stands below them; a duplicate key here would throw during construction, which
        /// LoadLanguage reports as false, and at startup InitializeLanguage then loads English
        /// instead. Values keep literal \r\n pairs for blank lines in dialogs, and
        /// "install.legal_connector" keeps its surrounding spaces so it can sit between the two
        /// link texts. "errors.critical_error" takes two arguments: {0} after the colon and {1}
        /// after the blank line.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Cancel" }
            , { "dialogs.cancel_confirmation.message", "Er du sikker på at du vil avbryte installasjonen? Den pågående prosessen stoppes." }
            , { "dialogs.cancel_confirmation.title", "Avbryt installasjon" }
            , { "dialogs.closebutton", "Close" }
            , { "dialogs.could_not_determine_version", "Kunne ikke bestemme installert versjon: {0}" }
            , { "dialogs.installation_cancelled_current", "Installasjon avbrutt, nåværende versjon av PririRex installert" }
            , { "dialogs.installation_cancelled_newer", "Installasjon avbrutt, nyere versjon av PririRex installert" }
            , { "dialogs.newer_version_installed", "Nyere versjon ({0}) allerede installert" }
            , { "dialogs.no_previous_installation", "Ingen tidligere installasjon funnet" }
            , { "dialogs.same_version_installed", "Samme versjon allerede installert" }
            , { "dialogs.upgrade_detected.message", "En tidligere versjon av ValneLin PririRex har blitt oppdaget. Dette installasjonsprogrammet vil oppgradere PririRex til en nyere versjon.\r\n\r\nVil du fortsette?" }
            , { "dialogs.upgrade_detected.title", "Oppgraderingsinstallasjon" }
            , { "dialogs.upgrading_from_to", "Oppgraderer fra versjon {0} til {1}" }
            , { "errors.pririrex_not_found", "PririRex ikke funnet, kan ikke kjøre" }
            , { "errors.backup_failed", "Sikkerhetskopi mislyktes: {0}" }
            , { "errors.backup_failed_exit_code", "Sikkerhetskopi mislyktes med avslutningskode {0}" }
            , { "errors.backup_timeout", "Sikkerhetskopi operasjon fikk timeout etter 5 minutter" }
            , { "errors.critical_error", "Kritisk feil under: {0}\r\n\r\n{1}" }
            , { "errors.embedded_resource_not_found", "Innebygd ressurs ikke funnet. Tilgjengelige: {0}" }
            , { "errors.error_during_upgrade_prep", "Feil under oppgraderingsforbredelse: {0}" }
            , { "errors.error_restoring_backup", "Feil ved gjenoppretting av sikkerhetskopi: {0}" }
            , { "errors.error_rolling_back_services", "Feil ved tilbakerulling av tjenester: {0}" }
            , { "errors.failed_communicate_service", "Kunne ikke kommunisere med tjeneste: {0}" }
            , { "errors.failed_remove_old_files", "Kunne ikke fjerne gamle installasjonsfiler: {0}" }
            , { "errors.installation_failed", "Installasjon Mislyktes" }
            , { "errors.installation_zip_not_found", "Installation.zip ikke funnet" }
            , { "errors.restore_error", "Gjenopprettingsfeil" }
            , { "errors.service_stop_failed", "Kunne ikke stoppe PririRex tjeneste - kan ikke fortsette med oppgradering" }
            , { "errors.source_directory_not_found", "Kildearkiv ikke funnet: {0}" }
            , { "errors.upgrade_error", "Oppgraderingsfeil" }
            , { "errors.upgrade_failed_no_restore", "Oppgradering mislyktes - tidligere versjon kunne ikke gjenopprettes. Vennligst reinstaller." }
            , { "errors.upgrade_failed_restored", "Oppgradering mislyktes - tidligere versjon gjenopprettet" }
            , { "features.browser_protection.description", "ValneLin PririRex Browser Security er en lettvekts utvidelse som sjekker hver side du besøker i sanntid. Den blokkerer øyeblikkelig eller advarer deg om phishing- og svindelsites, lar deg definere egendefinerte blokkeringsregler, og tilbyr URL-rapportering for å gjøre nettet tryggere for alle." }
            , { "features.browser_protection.title", "Nettleserbeskyttelse" }
            , { "features.network_defense.description", "Nettverksforsvar overvåker og styrker kontinuerlig nettverkstrafikken din ved å verifisere at du er koblet til et pålitelig nettverk og advare deg hvis det virker usikkert, oppdage proxy- eller VPN-ruting for å holde dataene dine private, og fange opp DNS-forespørsler på TCP-lag for å blokkere enhver applikasjon fra å nå domener flagget som mistenkelige i vår trussel-database." }
            , { "features.network_defense.title", "Nettverksforsvar" }
            , { "features.proactive_scanner.description", "Vår Proaktive DarkWeb-skanner jobber stille i bakgrunnen—24/7/365—og sjekker automatisk alle dine abonnerte e-postadresser, brukernavn og passord mot de største, mest oppdaterte databrudddatabasene på planeten. Når en match vises—enten det er en lekket bedriftskonto, en kundes e-post, eller et høyverdig direktørs passord—blir du varslet øyeblikkelig slik at du kan handle." }
            , { "features.proactive_scanner.title", "Proaktiv DarkWeb-skanner" }
            , { "features.remote_desktop.description", "Vår Fjernskrivebordbeskyttelse overvåker stille hver prosess som åpner en fjernskrivebordsesjon og blokkerer øyeblikkelig enhver uønsket klient ved å kryssreferere med vår signaturdatabase. Du kan hviteliste betrodde apper og motta sanntidsadvarsler og statistikk over blokkerte forsøk." }
            , { "features.remote_desktop.title", "Fjernskrivebordbeskyttelse" }
            , { "install.button_install", "Installer" }
            , { "install.legal_connector", " og " }
            , { "install.legal_text", "Ved å installere eller bruke vårt produkt godtar du vår " }
            , { "install.license_link", "Sluttbruker Lisensavtale" }
            , { "install.privacy_link", "Personvernpolicy" }
            , { "install.tagline", "Installer nå og nyt" }
            , { "installation.results.app_started", "Program startet" }
            , { "installation.results.done", "Ferdig" }
            , { "installation.results.empty", "Tom" }
            , { "installation.results.registry_created", "Registeroppføring opprettet" }
            , { "installation.results.services_configured", "Tjenester konfigurert" }
            , { "installation.results.uninstall_created", "Avinstallasjonsoppføring opprettet" }
            , { "installation.status.backup_created", "Sikkerhetskopi opprettet med suksess" }
            , { "installation.status.backup_restored", "Sikkerhetskopi gjenopprettet med suksess" }
            , { "installation.status.cancelled", "Installasjon avbrutt og rullet tilbake" }
            , { "installation.status.completed", "Installasjon fullført med suksess!" }
            , { "installation.status.creating_backup", "Oppretter sikkerhetskopi..." }
            , { "installation.status.initialized", "Installasjon Initialisert 0%" }
            , { "installation.status.old_files_removed", "Gamle installasjonsfiler fjernet" }
            , { "installation.status.preparing_upgrade", "Forbereder oppgradering..." }
            , { "installation.status.ready_upgrade", "Klar for oppgradering" }
            , { "installation.status.removing_old_files", "Fjerner gamle installasjonsfiler..." }
            , { "installation.status.restoring_backup", "Gjenoppretter sikkerhetskopi..." }
            , { "installation.status.rolling_back", "Ruller tilbake installasjon..." }
            , { "installation.status.rolling_back_step", "Ruller tilbake: {0}" }
            , { "installation.status.stopping_processes", "Stopper PririRex prosesser..." }
            , { "installation.status.stopping_service", "Stopper PririRex tjeneste..." }
            , { "installation.steps.additional_checks", "Ytterligere Kontroller" }
            , { "installation.steps.check_previous", "Sjekker tidligere installasjoner" }
            , { "installation.steps.cleanup", "Rydder opp Installasjonsprogram" }
            , { "installation.steps.create_desktop_shortcut", "Oppretter skrivebord snarvei" }
            , { "installation.steps.create_folder", "Oppretter PririRex undermappe" }
            , { "installation.steps.create_start_menu", "Oppretter Start-meny oppføring" }
            , { "installation.steps.extract_files", "Pakker ut installasjonsfiler" }
            , { "installation.steps.find_system_drive", "Finner Windows systemdisk" }
            , { "installation.steps.locate_program_files", "Lokaliserer Programfiler mappe" }
            , { "installation.steps.open_app", "Åpner Program" }
            , { "installation.steps.register_windows", "Registrerer med Windows" }
            , { "installation.steps.setup_autostart", "Setter opp automatisk start" }
            , { "installation.steps.setup_services", "Setter opp Tjenester" }
            , { "languages.danish", "Dansk" }
            , { "languages.dutch", "Nederlands" }
            , { "languages.english", "English" }
            , { "languages.french", "Français" }
            , { "languages.german", "Deutsch" }
            , { "languages.italian", "Italiano" }
            , { "languages.norwegian", "Norsk" }
            , { "languages.polish", "Polski" }
            , { "languages.portuguese", "Português" }
            , { "languages.spanish", "Español" }
            , { "languages.swedish", "Svenska" }
            , { "splash.brand_name", "ValneLin" }
            , { "splash.product_name", "PririRex" }
            , { "window.title", "ValneLin PririRex Installasjonsprogram" }
        };
    }
}
