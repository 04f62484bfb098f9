/*
 * Holds the Dutch interface text as a key-to-string table and serves it through a plain lookup and
 * a formatting lookup that builds on it. GetFormattedString first calls GetString and then
 * substitutes indexed placeholders, so both share the same miss behaviour: an unknown key turns
 * into the key in square brackets. The table is created per instance by the field initializer, and
 * no shown code writes to it later. Bad format arguments do not escape as exceptions; the
 * unformatted template comes back instead. The key set mirrors the other language classes, which
 * lets callers choose a language through ILanguageStrings.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Dutch language strings
    /// </summary>
    public class DutchStrings : ILanguageStrings
    {
        #region Private Members
        /// <summary>
        /// Lookups are exact, ordinal and case-sensitive, since the dictionary uses its default
        /// comparer; a key must match its lowercase dotted spelling character for character.
        /// Because the initializer adds each pair with Add, a duplicated key would make
        /// construction of DutchStrings throw ArgumentException. Entries with {0} or {1} expect
        /// that many arguments in GetFormattedString. "errors.critical_error" takes two, a step
        /// name and a detail. A literal brace in any value would have to be written as {{ or }}.
        /// The embedded \r\n\r\n gives a blank line before the question in the upgrade message.
        /// Language names appear in each language's own form.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Cancel" },
            { "dialogs.cancel_confirmation.message", "Weet je zeker dat je de installatie wilt annuleren? Het huidige proces wordt gestopt." },
            { "dialogs.cancel_confirmation.title", "Installatie annuleren" },
            { "dialogs.closebutton", "Close" },
            { "dialogs.could_not_determine_version", "Kon geïnstalleerde versie niet bepalen: {0}" },
            { "dialogs.installation_cancelled_current", "Installatie geannuleerd, huidige versie van PririRex geïnstalleerd" },
            { "dialogs.installation_cancelled_newer", "Installatie geannuleerd, nieuwere versie van PririRex geïnstalleerd" },
            { "dialogs.newer_version_installed", "Nieuwere versie ({0}) al geïnstalleerd" },
            { "dialogs.no_previous_installation", "Geen vorige installatie gevonden" },
            { "dialogs.same_version_installed", "Zelfde versie al geïnstalleerd" },
            { "dialogs.upgrade_detected.message", "Er is een vorige versie van ValneLin PririRex gedetecteerd. Deze installer zal PririRex upgraden naar een nieuwere versie.\r\n\r\nWil je doorgaan?" },
            { "dialogs.upgrade_detected.title", "Upgrade Installatie" },
            { "dialogs.upgrading_from_to", "Upgraden van versie {0} naar {1}" },
            { "errors.pririrex_not_found", "PririRex niet gevonden, kan niet uitvoeren" },
            { "errors.backup_failed", "Backup mislukt: {0}" },
            { "errors.backup_failed_exit_code", "Backup mislukt met exit code {0}" },
            { "errors.backup_timeout", "Backup operatie time-out na 5 minuten" },
            { "errors.critical_error", "Kritieke fout tijdens: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Ingebedde bron niet gevonden. Beschikbaar: {0}" },
            { "errors.error_during_upgrade_prep", "Fout tijdens upgrade voorbereiding: {0}" },
            { "errors.error_restoring_backup", "Fout bij herstellen backup: {0}" },
            { "errors.error_rolling_back_services", "Fout bij terugdraaien services: {0}" },
            { "errors.failed_communicate_service", "Communicatie met service mislukt: {0}" },
            { "errors.failed_remove_old_files", "Verwijderen van oude installatiebestanden mislukt: {0}" },
            { "errors.installation_failed", "Installatie Mislukt" },
            { "errors.installation_zip_not_found", "Installation.zip niet gevonden" },
            { "errors.restore_error", "Herstel Fout" },
            { "errors.service_stop_failed", "Kan PririRex service niet stoppen - kan niet doorgaan met upgrade" },
            { "errors.source_directory_not_found", "Bronmap niet gevonden: {0}" },
            { "errors.upgrade_error", "Upgrade Fout" },
            { "errors.upgrade_failed_no_restore", "Upgrade mislukt - vorige versie kon niet worden hersteld. Herinstalleer aub." },
            { "errors.upgrade_failed_restored", "Upgrade mislukt - vorige versie hersteld" },
            { "features.browser_protection.description", "ValneLin PririRex Browserbeveiliging is een lichtgewicht extensie die elke pagina die je bezoekt in realtime controleert. Het blokkeert onmiddellijk of waarschuwt je voor phishing- en oplichtersites, laat je aangepaste blokkeringsregels definiëren, en biedt URL-rapportage om het web veiliger te maken voor iedereen." },
            { "features.browser_protection.title", "Browserbeveiliging" },
            { "features.network_defense.description", "Netwerkdefensie monitort en versterkt continu je netwerkverkeer door te verifiëren dat je verbonden bent met een vertrouwd netwerk en je te waarschuwen als het onveilig lijkt, het detecteren van proxy- of VPN-routing om je gegevens privé te houden, en het onderscheppen van DNS-verzoeken op TCP-niveau om te voorkomen dat applicaties domeinen bereiken die als verdacht zijn gemarkeerd in onze bedreigingsdatabase." },
            { "features.network_defense.title", "Netwerkdefensie" },
            { "features.proactive_scanner.description", "Onze Proactieve DarkWeb Scanner werkt stil op de achtergrond—24/7/365—en controleert automatisch al je geabonneerde e-mailadressen, gebruikersnamen en wachtwoorden tegen de grootste, meest actuele inbraakdatabases ter wereld. Wanneer er een match wordt gevonden—of het nu gaat om een gelekt bedrijfsaccount, een klant-e-mail, of het wachtwoord van een hooggeplaatste directeur—word je onmiddellijk gewaarschuwd zodat je actie kunt ondernemen." },
            { "features.proactive_scanner.title", "Proactieve DarkWeb Scanner" },
            { "features.remote_desktop.description", "Onze Remote Desktop Beveiliging monitort stil elk proces dat een remote desktop-sessie opent en blokkeert onmiddellijk elke ongewenste client door kruisverwijzing met onze handtekeningdatabase. Je kunt vertrouwde apps op de whitelist zetten en realtime waarschuwingen en statistieken ontvangen van geblokkeerde pogingen." },
            { "features.remote_desktop.title", "Remote Desktop Beveiliging" },
            { "install.button_install", "Installeren" },
            { "install.legal_connector", " en " },
            { "install.legal_text", "Door het installeren of gebruiken van ons product ga je akkoord met onze " },
            { "install.license_link", "Eindgebruiker Licentieovereenkomst" },
            { "install.privacy_link", "Privacybeleid" },
            { "install.tagline", "Installeer nu en geniet" },
            { "installation.results.app_started", "Applicatie gestart" },
            { "installation.results.done", "Voltooid" },
            { "installation.results.empty", "Leeg" },
            { "installation.results.registry_created", "Register-invoer gemaakt" },
            { "installation.results.services_configured", "Services geconfigureerd" },
            { "installation.results.uninstall_created", "Verwijder-invoer gemaakt" },
            { "installation.status.backup_created", "Backup succesvol gemaakt" },
            { "installation.status.backup_restored", "Backup succesvol hersteld" },
            { "installation.status.cancelled", "Installatie geannuleerd en teruggedraaid" },
            { "installation.status.completed", "Installatie succesvol voltooid!" },
            { "installation.status.creating_backup", "Backup maken..." },
            { "installation.status.initialized", "Installatie Geïnitialiseerd 0%" },
            { "installation.status.old_files_removed", "Oude installatiebestanden verwijderd" },
            { "installation.status.preparing_upgrade", "Voorbereiden voor upgrade..." },
            { "installation.status.ready_upgrade", "Klaar voor upgrade" },
            { "installation.status.removing_old_files", "Oude installatiebestanden verwijderen..." },
            { "installation.status.restoring_backup", "Backup herstellen..." },
            { "installation.status.rolling_back", "Installatie terugdraaien..." },
            { "installation.status.rolling_back_step", "Terugdraaien: {0}" },
            { "installation.status.stopping_processes", "PririRex processen stoppen..." },
            { "installation.status.stopping_service", "PririRex service stoppen..." },
            { "installation.steps.additional_checks", "Extra Controles" },
            { "installation.steps.check_previous", "Vorige installaties controleren" },
            { "installation.steps.cleanup", "Installatieprogramma opruimen" },
            { "installation.steps.create_desktop_shortcut", "Bureaublad snelkoppeling maken" },
            { "installation.steps.create_folder", "PririRex submap maken" },
            { "installation.steps.create_start_menu", "Startmenu-item maken" },
            { "installation.steps.extract_files", "Installatiebestanden uitpakken" },
            { "installation.steps.find_system_drive", "Windows systeemschijf zoeken" },
            { "installation.steps.locate_program_files", "Programmabestanden map lokaliseren" },
            { "installation.steps.open_app", "Applicatie openen" },
            { "installation.steps.register_windows", "Registreren bij Windows" },
            { "installation.steps.setup_autostart", "Automatisch opstarten instellen" },
            { "installation.steps.setup_services", "Services instellen" },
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
            { "window.title", "ValneLin PririRex Installatie" }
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
            // A single TryGetValue both tests and fetches, so a miss costs no exception. A key
            // absent from the table, say "dialogs.unknown", ends in "[dialogs.unknown]", which
            // shows the missing entry on screen rather than as empty text. Passing null is the
            // exception to this: the dictionary throws ArgumentNullException, which propagates out
            // of this method.
            if (_strings.TryGetValue(key, out string value))
            {
                // The stored value comes back verbatim, placeholders included. "Bronmap niet
                // gevonden: {0}" still carries its {0} here.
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
            // Missing keys come back from GetString already bracketed. Keys without braces
            // therefore pass through string.Format untouched. The call is outside the try, so a
            // null key's ArgumentNullException is not absorbed by the catch below.
            string format = GetString(key);
            // Only string.Format is protected. The parameterless catch swallows any exception type
            // it raises, not only FormatException.
            try
            {
                // Each {n} is replaced by args[n]. "dialogs.upgrading_from_to" with ("2.0", "2.1")
                // yields "Upgraden van versie 2.0 naar 2.1". Surplus arguments are simply unused,
                // so "errors.backup_failed" with three arguments keeps only the first. When a
                // template index exceeds the supplied arguments, for example {1} with a single
                // argument, string.Format throws FormatException. A null args array throws
                // ArgumentNullException. Either way control moves to the catch.
                return string.Format(format, args);
            }
            catch
            {
                // On failure the template itself is returned, such as "Upgraden van versie {0}
                // naar {1}", so callers see literal placeholders. The error is neither logged nor
                // rethrown.
                return format; // Return unformatted if formatting fails
            }
        }
        #endregion
    }
}
