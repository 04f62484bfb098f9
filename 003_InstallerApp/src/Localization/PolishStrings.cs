/*
 * Polish string table, created by LocalizationManager.LoadLanguage for the code "pl", which
 * GetOSLanguageCode returns for a Polish UI culture. It answers the manager's lookups through two
 * calls: GetString for plain text and GetFormattedString for templates with {0} and {1}
 * placeholders. Keys are dotted paths whose first part matches a manager helper prefix, except the
 * splash keys, which have no helper. Neither call throws for an unknown key; both yield the key in
 * square brackets.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Has no mutable state; the manager keeps only the most recently loaded instance in its
    /// _currentLanguage field.
    /// </summary>
    public class PolishStrings : ILanguageStrings
    {
        /// <summary>
        /// Uses the dictionary's default, case-sensitive comparer on the full key. Example:
        /// "install.button_install" gives "Zainstaluj", while "install.Button_Install" is not
        /// found.
        /// </summary>
        public string GetString(string key)
        {
            if (_strings.TryGetValue(key, out string value))
            {
                return value;
            }
            // Unknown keys are wrapped, so "install.missing" becomes "[install.missing]" and the
            // gap shows up in the UI as that text.
            return $"[{key}]";
        }

        /// <summary>
        /// Goes through GetString, so a missing key still yields the bracketed key, which for a
        /// dotted key holds no braces and passes through string.Format unchanged. Example:
        /// ("errors.backup_failed_exit_code", 3) gives "Kopia zapasowa nie powiodła się z kodem
        /// wyjścia 3".
        /// </summary>
        public string GetFormattedString(string key, params object[] args)
        {
            string format = GetString(key);
            // Only the formatting is guarded; GetString throws on a null key, and that exception
            // reaches the caller, where GetLocalizedString turns it into a bracketed key.
            try
            {
                // No format provider is passed, so numbers and dates in args take the current
                // thread culture's format, which need not be Polish.
                return string.Format(format, args);
            }
            catch
            {
                // Returned when string.Format throws, for example when args is null or has fewer
                // entries than the highest placeholder index needs; "errors.critical_error" with
                // one argument returns its template with {0} and {1} still visible.
                return format;
            }
        }

        /// <summary>
        /// Built by the field initializer when the object is constructed, so it is ready before the
        /// first GetString call even though it is declared last. The "languages" entries give
        /// native names, the same texts LanguageInfo.NativeName holds in the manager.
        /// "install.legal_text" ends with a space and "install.legal_connector" is " i ", so the
        /// legal text, the two links and the connector join into one sentence; \r\n pairs put blank
        /// lines into dialog messages.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Anuluj" }
            , { "dialogs.cancel_confirmation.message", "Czy na pewno chcesz anulować instalację? Bieżący proces zostanie zatrzymany." }
            , { "dialogs.cancel_confirmation.title", "Anuluj instalację" }
            , { "dialogs.closebutton", "Zamknij" }
            , { "dialogs.could_not_determine_version", "Nie można określić zainstalowanej wersji: {0}" }
            , { "dialogs.installation_cancelled_current", "Instalacja anulowana, bieżąca wersja PririRex zainstalowana" }
            , { "dialogs.installation_cancelled_newer", "Instalacja anulowana, nowsza wersja PririRex zainstalowana" }
            , { "dialogs.newer_version_installed", "Nowsza wersja ({0}) już zainstalowana" }
            , { "dialogs.no_previous_installation", "Nie znaleziono poprzedniej instalacji" }
            , { "dialogs.same_version_installed", "Ta sama wersja już zainstalowana" }
            , { "dialogs.upgrade_detected.message", "Wykryto poprzednią wersję ValneLin PririRex. Ten instalator zaktualizuje PririRex do nowszej wersji.\r\n\r\nCzy chcesz kontynuować?" }
            , { "dialogs.upgrade_detected.title", "Instalacja Aktualizacji" }
            , { "dialogs.upgrading_from_to", "Aktualizacja z wersji {0} do {1}" }
            , { "errors.pririrex_not_found", "PririRex nie znaleziony, nie można uruchomić" }
            , { "errors.backup_failed", "Kopia zapasowa nie powiodła się: {0}" }
            , { "errors.backup_failed_exit_code", "Kopia zapasowa nie powiodła się z kodem wyjścia {0}" }
            , { "errors.backup_timeout", "Operacja kopii zapasowej przekroczyła limit czasu po 5 minutach" }
            , { "errors.critical_error", "Błąd krytyczny podczas: {0}\r\n\r\n{1}" }
            , { "errors.embedded_resource_not_found", "Osadzony zasób nie znaleziony. Dostępne: {0}" }
            , { "errors.error_during_upgrade_prep", "Błąd podczas przygotowania aktualizacji: {0}" }
            , { "errors.error_restoring_backup", "Błąd przywracania kopii zapasowej: {0}" }
            , { "errors.error_rolling_back_services", "Błąd wycofywania usług: {0}" }
            , { "errors.failed_communicate_service", "Nie udało się komunikować z usługą: {0}" }
            , { "errors.failed_remove_old_files", "Nie udało się usunąć starych plików instalacyjnych: {0}" }
            , { "errors.installation_failed", "Instalacja Nieudana" }
            , { "errors.installation_zip_not_found", "Installation.zip nie znaleziony" }
            , { "errors.restore_error", "Błąd Przywracania" }
            , { "errors.service_stop_failed", "Nie udało się zatrzymać usługi PririRex - nie można kontynuować aktualizacji" }
            , { "errors.source_directory_not_found", "Katalog źródłowy nie znaleziony: {0}" }
            , { "errors.upgrade_error", "Błąd Aktualizacji" }
            , { "errors.upgrade_failed_no_restore", "Aktualizacja nie powiodła się - poprzednia wersja nie mogła zostać przywrócona. Proszę przeinstalować." }
            , { "errors.upgrade_failed_restored", "Aktualizacja nie powiodła się - poprzednia wersja przywrócona" }
            , { "features.browser_protection.description", "ValneLin PririRex Browser Security to lekkie rozszerzenie, które sprawdza każdą stronę, którą odwiedzasz w czasie rzeczywistym. Natychmiast blokuje lub ostrzega przed phishingiem i oszukańczymi stronami, pozwala definiować niestandardowe reguły blokowania i oferuje raportowanie URL, aby uczynić sieć bezpieczniejszą dla wszystkich." }
            , { "features.browser_protection.title", "Ochrona Przeglądarki" }
            , { "features.network_defense.description", "Obrona Sieciowa ciągle monitoruje i wzmacnia Twój ruch sieciowy poprzez weryfikację, że jesteś podłączony do zaufanej sieci i ostrzega Cię, jeśli wydaje się niebezpieczna, wykrywa routing proxy lub VPN, aby zachować prywatność Twoich danych, i przechwytuje żądania DNS na warstwie TCP, aby blokować każdą aplikację od docierania do domen oznaczonych jako podejrzane w naszej bazie danych zagrożeń." }
            , { "features.network_defense.title", "Obrona Sieciowa" }
            , { "features.proactive_scanner.description", "Nasz Proaktywny Skaner DarkWeb działa cicho w tle—24/7/365—automatycznie sprawdzając wszystkie Twoje subskrybowane adresy e-mail, nazwy użytkowników i hasła w największych, najbardziej aktualnych bazach danych naruszeń na planecie. Gdy pojawi się dopasowanie—czy to przeciekające konto firmowe, e-mail klienta, czy hasło wysokiej rangi dyrektora—otrzymujesz natychmiastowe powiadomienie, abyś mógł podjąć działanie." }
            , { "features.proactive_scanner.title", "Proaktywny Skaner DarkWeb" }
            , { "features.remote_desktop.description", "Nasza Ochrona Pulpitu Zdalnego cicho monitoruje każdy proces, który otwiera sesję zdalnego pulpitu i natychmiast blokuje każdego niechcianego klienta poprzez krzyżowe odniesienia z naszą bazą danych sygnatur. Możesz dodać zaufane aplikacje do białej listy i otrzymywać ostrzeżenia w czasie rzeczywistym oraz statystyki zablokowanych prób." }
            , { "features.remote_desktop.title", "Ochrona Pulpitu Zdalnego" }
            , { "install.button_install", "Zainstaluj" }
            , { "install.legal_connector", " i " }
            , { "install.legal_text", "Instalując lub używając naszego produktu zgadzasz się z naszym " }
            , { "install.license_link", "Umową Licencyjną Użytkownika Końcowego" }
            , { "install.privacy_link", "Polityką Prywatności" }
            , { "install.tagline", "Zainstaluj teraz i ciesz się" }
            , { "installation.results.app_started", "Aplikacja uruchomiona" }
            , { "installation.results.done", "Zakończone" }
            , { "installation.results.empty", "Pusty" }
            , { "installation.results.registry_created", "Wpis w rejestrze utworzony" }
            , { "installation.results.services_configured", "Usługi skonfigurowane" }
            , { "installation.results.uninstall_created", "Wpis odinstalowania utworzony" }
            , { "installation.status.backup_created", "Kopia zapasowa utworzona pomyślnie" }
            , { "installation.status.backup_restored", "Kopia zapasowa przywrócona pomyślnie" }
            , { "installation.status.cancelled", "Instalacja anulowana i wycofana" }
            , { "installation.status.completed", "Instalacja zakończona pomyślnie!" }
            , { "installation.status.creating_backup", "Tworzenie kopii zapasowej..." }
            , { "installation.status.initialized", "Instalacja Zainicjowana 0%" }
            , { "installation.status.old_files_removed", "Stare pliki instalacyjne usunięte" }
            , { "installation.status.preparing_upgrade", "Przygotowywanie do aktualizacji..." }
            , { "installation.status.ready_upgrade", "Gotowy do aktualizacji" }
            , { "installation.status.removing_old_files", "Usuwanie starych plików instalacyjnych..." }
            , { "installation.status.restoring_backup", "Przywracanie kopii zapasowej..." }
            , { "installation.status.rolling_back", "Wycofywanie instalacji..." }
            , { "installation.status.rolling_back_step", "Wycofywanie: {0}" }
            , { "installation.status.stopping_processes", "Zatrzymywanie procesów PririRex..." }
            , { "installation.status.stopping_service", "Zatrzymywanie usługi PririRex..." }
            , { "installation.steps.additional_checks", "Dodatkowe Sprawdzenia" }
            , { "installation.steps.check_previous", "Sprawdzanie poprzednich instalacji" }
            , { "installation.steps.cleanup", "Czyszczenie Instalatora" }
            , { "installation.steps.create_desktop_shortcut", "Tworzenie skrótu na pulpicie" }
            , { "installation.steps.create_folder", "Tworzenie podfolderu PririRex" }
            , { "installation.steps.create_start_menu", "Tworzenie wpisu w Menu Start" }
            , { "installation.steps.extract_files", "Wypakowywanie plików instalacyjnych" }
            , { "installation.steps.find_system_drive", "Znajdowanie dysku systemowego Windows" }
            , { "installation.steps.locate_program_files", "Lokalizowanie folderu Program Files" }
            , { "installation.steps.open_app", "Otwieranie Aplikacji" }
            , { "installation.steps.register_windows", "Rejestrowanie w Windows" }
            , { "installation.steps.setup_autostart", "Konfigurowanie automatycznego uruchamiania" }
            , { "installation.steps.setup_services", "Konfigurowanie Usług" }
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
            , { "window.title", "Instalator ValneLin PririRex" }
        };
    }
}
