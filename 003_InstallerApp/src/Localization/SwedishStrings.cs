/*
 * Maps dotted lookup keys to Swedish display text for the installer's dialogs, errors, feature
 * descriptions, install screen, results, statuses, steps, language names, splash and window title.
 * GetString returns one text by exact key, or the key in brackets when the key is missing.
 * GetFormattedString takes that text and fills its numbered placeholders with the caller's
 * arguments. The table is filled once, when an instance is built, and is only read afterwards. The
 * two methods share it without changing it, so they need no call order.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Swedish language strings, with the same keys as the English table; the brand names and the native language
    /// names stay as they are.
    /// </summary>
    public class SwedishStrings : ILanguageStrings
    {
        /// <summary>
        /// Keys are grouped by their first dotted segment. The default string comparer matches them
        /// ordinally and case-sensitively, so "Dialogs.closebutton" finds nothing. The initializer
        /// adds each pair with Add, so a repeated key would throw when the class is instantiated.
        /// Values with {0} or {1} need that many arguments from GetFormattedString;
        /// errors.critical_error, for example, needs two. "\r\n\r\n" puts a blank line between
        /// paragraphs. Leading and trailing spaces, as in install.legal_connector and
        /// install.legal_text, are part of the value and come back as stored. The "0%" in
        /// installation.status.initialized has no braces, so formatting leaves it alone.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Avbryt" },
            { "dialogs.cancel_confirmation.message", "Är du säker på att du vill avbryta installationen? Den pågående processen stoppas." },
            { "dialogs.cancel_confirmation.title", "Avbryt installationen" },
            { "dialogs.closebutton", "Stäng" },
            { "dialogs.could_not_determine_version", "Det gick inte att avgöra den installerade versionen: {0}" },
            { "dialogs.installation_cancelled_current", "Installationen avbröts, den aktuella versionen av PririRex är redan installerad" },
            { "dialogs.installation_cancelled_newer", "Installationen avbröts, en nyare version av PririRex är installerad" },
            { "dialogs.newer_version_installed", "En nyare version ({0}) är redan installerad" },
            { "dialogs.no_previous_installation", "Ingen tidigare installation hittades" },
            { "dialogs.same_version_installed", "Samma version är redan installerad" },
            { "dialogs.upgrade_detected.message", "En tidigare version av ValneLin PririRex har upptäckts. Det här installationsprogrammet uppgraderar PririRex till en nyare version.\r\n\r\nVill du fortsätta?" },
            { "dialogs.upgrade_detected.title", "Uppgradera installationen" },
            { "dialogs.upgrading_from_to", "Uppgraderar från version {0} till {1}" },
            { "errors.pririrex_not_found", "PririRex hittades inte, kan inte köras" },
            { "errors.backup_failed", "Säkerhetskopieringen misslyckades: {0}" },
            { "errors.backup_failed_exit_code", "Säkerhetskopieringen misslyckades med slutkoden {0}" },
            { "errors.backup_timeout", "Säkerhetskopieringen avbröts efter 5 minuter" },
            { "errors.critical_error", "Kritiskt fel under: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Den inbäddade resursen hittades inte. Tillgängliga: {0}" },
            { "errors.error_during_upgrade_prep", "Fel vid förberedelsen av uppgraderingen: {0}" },
            { "errors.error_restoring_backup", "Fel vid återställning av säkerhetskopian: {0}" },
            { "errors.error_rolling_back_services", "Fel när tjänsterna återställdes: {0}" },
            { "errors.failed_communicate_service", "Det gick inte att kommunicera med tjänsten: {0}" },
            { "errors.failed_remove_old_files", "Det gick inte att ta bort den gamla installationens filer: {0}" },
            { "errors.installation_failed", "Installationen misslyckades" },
            { "errors.installation_zip_not_found", "Installation.zip hittades inte" },
            { "errors.restore_error", "Återställningsfel" },
            { "errors.service_stop_failed", "Det gick inte att stoppa PririRex-tjänsten – uppgraderingen kan inte fortsätta" },
            { "errors.source_directory_not_found", "Källmappen hittades inte: {0}" },
            { "errors.upgrade_error", "Uppgraderingsfel" },
            { "errors.upgrade_failed_no_restore", "Uppgraderingen misslyckades – den tidigare versionen kunde inte återställas. Installera om programmet." },
            { "errors.upgrade_failed_restored", "Uppgraderingen misslyckades – den tidigare versionen har återställts" },
            { "features.browser_protection.description", "ValneLin PririRex Browser Security är ett lätt tillägg som kontrollerar varje sida du besöker i realtid. Det blockerar eller varnar dig direkt för nätfiske- och bedrägerisajter, låter dig definiera egna blockeringsregler och erbjuder rapportering av webbadresser för att göra webben säkrare för alla." },
            { "features.browser_protection.title", "Webbläsarskydd" },
            { "features.network_defense.description", "Network Defense övervakar och skärper kontinuerligt din nätverkstrafik: den kontrollerar att du är ansluten till ett betrott nätverk och varnar dig om det verkar osäkert, upptäcker routning via proxy eller VPN för att hålla dina data privata och fångar upp DNS-förfrågningar i TCP-lagret för att hindra alla program från att nå domäner som flaggats som misstänkta i vår hotdatabas." },
            { "features.network_defense.title", "Nätverksförsvar" },
            { "features.proactive_scanner.description", "Vår proaktiva Dark Web-skanner arbetar tyst i bakgrunden, dygnet runt året om, och kontrollerar automatiskt alla dina bevakade e-postadresser, användarnamn och lösenord mot världens största och mest aktuella databaser över dataintrång. Så snart en träff dyker upp – oavsett om det är ett läckt företagskonto, en kunds e-postadress eller en chefs lösenord – får du en avisering direkt så att du kan agera." },
            { "features.proactive_scanner.title", "Proaktiv Dark Web-skanner" },
            { "features.remote_desktop.description", "Vårt skydd för fjärrskrivbord övervakar i tysthet varje process som öppnar en fjärrskrivbordssession och blockerar direkt oönskade klienter genom att jämföra dem med vår signaturdatabas. Du kan vitlista betrodda program och få aviseringar i realtid och statistik över blockerade försök." },
            { "features.remote_desktop.title", "Skydd för fjärrskrivbord" },
            { "install.button_install", "Installera" },
            { "install.legal_connector", " och " },
            { "install.legal_text", "Genom att installera eller använda vår produkt godkänner du vårt " },
            { "install.license_link", "Licensavtal för slutanvändare" },
            { "install.privacy_link", "Integritetspolicy" },
            { "install.tagline", "Installera nu och njut" },
            { "installation.results.app_started", "Appen har startats" },
            { "installation.results.done", "Klart" },
            { "installation.results.empty", "Tom" },
            { "installation.results.registry_created", "Registerpost skapad" },
            { "installation.results.services_configured", "Tjänsterna har konfigurerats" },
            { "installation.results.uninstall_created", "Avinstallationspost skapad" },
            { "installation.status.backup_created", "Säkerhetskopian har skapats" },
            { "installation.status.backup_restored", "Säkerhetskopian har återställts" },
            { "installation.status.cancelled", "Installationen avbröts och återställdes" },
            { "installation.status.completed", "Installationen är klar!" },
            { "installation.status.creating_backup", "Skapar säkerhetskopia..." },
            { "installation.status.initialized", "Installationen har startat 0%" },
            { "installation.status.old_files_removed", "Den gamla installationens filer har tagits bort" },
            { "installation.status.preparing_upgrade", "Förbereder uppgraderingen..." },
            { "installation.status.ready_upgrade", "Redo för uppgradering" },
            { "installation.status.removing_old_files", "Tar bort den gamla installationens filer..." },
            { "installation.status.restoring_backup", "Återställer säkerhetskopian..." },
            { "installation.status.rolling_back", "Återställer installationen..." },
            { "installation.status.rolling_back_step", "Återställer: {0}" },
            { "installation.status.stopping_processes", "Stoppar PririRex-processerna..." },
            { "installation.status.stopping_service", "Stoppar PririRex-tjänsten..." },
            { "installation.steps.additional_checks", "Ytterligare kontroller" },
            { "installation.steps.check_previous", "Söker efter tidigare installationer" },
            { "installation.steps.cleanup", "Rensar upp installationsprogrammet" },
            { "installation.steps.create_desktop_shortcut", "Skapar genväg på skrivbordet" },
            { "installation.steps.create_folder", "Skapar undermappen PririRex" },
            { "installation.steps.create_start_menu", "Skapar post i Start-menyn" },
            { "installation.steps.extract_files", "Packar upp installationsfilerna" },
            { "installation.steps.find_system_drive", "Söker efter Windows systemenhet" },
            { "installation.steps.locate_program_files", "Letar upp mappen Program" },
            { "installation.steps.open_app", "Öppnar appen" },
            { "installation.steps.register_windows", "Registrerar i Windows" },
            { "installation.steps.setup_autostart", "Konfigurerar automatisk start" },
            { "installation.steps.setup_services", "Konfigurerar tjänsterna" },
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
            { "window.title", "ValneLin PririRex installationsprogram" }
        };

        /// <summary>
        /// Looks up the exact key only. A key absent from the table comes back wrapped in brackets:
        /// GetString("dialogs.unknown") gives "[dialogs.unknown]". So a misspelled key or a missing
        /// translation shows on screen in a form that points to the key, instead of throwing. A
        /// null key is not handled here: Dictionary.TryGetValue throws ArgumentNullException for
        /// it, and that reaches the caller.
        /// </summary>
        public string GetString(string key) => _strings.TryGetValue(key, out string value) ? value : $"[{key}]";

        /// <summary>The text with its placeholders filled, or unfilled when formatting fails.</summary>
        public string GetFormattedString(string key, params object[] args)
        {
            // The lookup sits before the try, so a null key still throws from this method. An
            // unknown key gives the bracketed key, which has no placeholders and passes through
            // Format unchanged.
            string format = GetString(key);
            // Anything Format throws is caught, so wrong or missing arguments never raise an
            // exception from here. The caller always gets displayable text, filled or not.
            try
            {
                // Placeholders take the arguments by index: "dialogs.upgrading_from_to" with
                // ("2.1", "2.4") becomes "Uppgraderar från version 2.1 till 2.4". Extra arguments
                // are ignored, and a null element prints as empty text. Format throws when there
                // are too few arguments, such as one argument for errors.critical_error with its
                // {0} and {1}, or when the args array itself is null.
                return string.Format(format, args);
            }
            catch
            {
                // Returns the unfilled text with its braces: errors.critical_error with one
                // argument gives "Kritiskt fel under: {0}\r\n\r\n{1}" as stored. The message still
                // shows, but without its details. The exception is discarded without logging.
                return format;
            }
        }
    }
}
