/*
 * Provides the installer's Italian interface text as a dictionary of dotted keys, each grouped by
 * screen or message type, exposed through ILanguageStrings. GetString answers a key from the
 * table, or with the key wrapped in square brackets when there is no entry. GetFormattedString
 * layers formatting on top: it fetches the text via GetString, fills its numbered placeholders
 * from the supplied arguments with string.Format, and returns the unfilled text if that call
 * throws. Nothing alters the table after construction, so there is no required call order between
 * the two methods.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Italian language strings for Installer
    /// </summary>
    public class ItalianStrings : ILanguageStrings
    {
        /// <summary>
        /// Each pair in the initializer becomes an Add call when the instance is created, so a
        /// duplicated key raises ArgumentException at that point rather than replacing the first
        /// value. Keys are matched ordinally with case significance, so lookups must use the exact
        /// lower-case dotted form. Values carrying {0} or {1} are composite format templates. The
        /// "\r\n\r\n" in the error and upgrade texts inserts an empty line between the summary and
        /// the detail.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            // Window Titles
            { "window.title", "Installatore ValneLin PririRex" },

            // Splash Screen
            { "splash.product_name", "PririRex" },
            { "splash.brand_name", "ValneLin" },

            // Installation Steps
            { "installation.steps.check_previous", "Controllo installazioni precedenti" },
            { "installation.steps.find_system_drive", "Ricerca unità di sistema Windows" },
            { "installation.steps.locate_program_files", "Localizzazione cartella Programmi" },
            { "installation.steps.create_folder", "Creazione sottocartella PririRex" },
            { "installation.steps.extract_files", "Estrazione file di installazione" },
            { "installation.steps.create_desktop_shortcut", "Creazione collegamento desktop" },
            { "installation.steps.create_start_menu", "Creazione voce Menu Start" },
            { "installation.steps.register_windows", "Registrazione con Windows" },
            { "installation.steps.setup_services", "Configurazione Servizi" },
            { "installation.steps.setup_autostart", "Configurazione avvio automatico" },
            { "installation.steps.additional_checks", "Controlli Aggiuntivi" },
            { "installation.steps.cleanup", "Pulizia Installatore" },
            { "installation.steps.open_app", "Apertura Applicazione" },

            // Installation Results
            { "installation.results.services_configured", "Servizi configurati" },
            { "installation.results.registry_created", "Voce di registro creata" },
            { "installation.results.uninstall_created", "Voce di disinstallazione creata" },
            { "installation.results.app_started", "Applicazione avviata" },
            { "installation.results.done", "Completato" },
            { "installation.results.empty", "Vuoto" },

            // Status Messages
            { "installation.status.initialized", "Installazione Inizializzata 0%" },
            { "installation.status.completed", "Installazione completata con successo!" },
            { "installation.status.cancelled", "Installazione annullata e ripristinata" },
            { "installation.status.rolling_back", "Annullamento installazione..." },
            { "installation.status.rolling_back_step", "Annullamento: {0}" },
            { "installation.status.creating_backup", "Creazione backup..." },
            { "installation.status.backup_created", "Backup creato con successo" },
            { "installation.status.stopping_processes", "Arresto processi PririRex..." },
            { "installation.status.stopping_service", "Arresto servizio PririRex..." },
            { "installation.status.restoring_backup", "Ripristino backup..." },
            { "installation.status.backup_restored", "Backup ripristinato con successo" },
            { "installation.status.preparing_upgrade", "Preparazione per aggiornamento..." },
            { "installation.status.ready_upgrade", "Pronto per aggiornamento" },
            { "installation.status.removing_old_files", "Rimozione vecchi file di installazione..." },
            { "installation.status.old_files_removed", "Vecchi file di installazione rimossi" },

            // Dialog Messages
            { "dialogs.cancelbutton", "Cancel" },
            { "dialogs.cancel_confirmation.message", "Vuoi davvero annullare l'installazione? Il processo in corso verrà interrotto." },
            { "dialogs.cancel_confirmation.title", "Annulla installazione" },
            { "dialogs.closebutton", "Close" },
            { "dialogs.could_not_determine_version", "Impossibile determinare la versione installata: {0}" },
            { "dialogs.installation_cancelled_current", "Installazione annullata, versione corrente di PririRex installata" },
            { "dialogs.installation_cancelled_newer", "Installazione annullata, versione più recente di PririRex installata" },
            { "dialogs.newer_version_installed", "Versione più recente ({0}) già installata" },
            { "dialogs.no_previous_installation", "Nessuna installazione precedente trovata" },
            { "dialogs.same_version_installed", "La stessa versione è già installata" },
            { "dialogs.upgrade_detected.message", "È stata rilevata una versione precedente di ValneLin PririRex. Questo installatore aggiornerà PririRex a una versione più recente.\r\n\r\nVuoi continuare?" },
            { "dialogs.upgrade_detected.title", "Installazione Aggiornamento" },
            { "dialogs.upgrading_from_to", "Aggiornamento dalla versione {0} alla {1}" },

            // Installation Buttons and UI
            { "install.button_install", "Installa" },
            { "install.tagline", "Installa ora e goditi" },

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
            { "features.browser_protection.title", "Protezione Browser" },
            { "features.browser_protection.description", "ValneLin PririRex Browser Security è un'estensione leggera che controlla ogni pagina che visiti in tempo reale. Blocca istantaneamente o ti avverte sui siti di phishing e truffa, ti permette di definire regole di blocco personalizzate, e offre segnalazioni URL per rendere il web più sicuro per tutti." },
            { "features.proactive_scanner.title", "Scanner Proattivo DarkWeb" },
            { "features.proactive_scanner.description", "Il nostro Scanner Proattivo DarkWeb funziona silenziosamente in background—24/7/365—controllando automaticamente tutti i tuoi indirizzi email iscritti, nomi utente e password contro i più grandi e aggiornati repository di violazioni del pianeta. Ogni volta che appare una corrispondenza—che si tratti di un account aziendale trapelato, l'email di un cliente, o la password di un dirigente di alto valore—vieni notificato istantaneamente per poter agire." },
            { "features.remote_desktop.title", "Protezione Desktop Remoto" },
            { "features.remote_desktop.description", "La nostra Protezione Desktop Remoto monitora silenziosamente ogni processo che apre una sessione di desktop remoto e blocca istantaneamente qualsiasi client indesiderato facendo riferimenti incrociati con il nostro database di firme. Puoi aggiungere app fidate alla whitelist e ricevere avvisi in tempo reale e statistiche dei tentativi bloccati." },
            { "features.network_defense.title", "Difesa di Rete" },
            { "features.network_defense.description", "Network Defense monitora e rafforza continuamente il tuo traffico di rete verificando che tu sia connesso a una rete affidabile e avvisandoti se sembra non sicura, rilevando il routing proxy o VPN per mantenere i tuoi dati privati, e intercettando le richieste DNS a livello TCP per impedire a qualsiasi applicazione di raggiungere domini contrassegnati come sospetti nel nostro database delle minacce." },

            // Install Screen Legal Links
            { "install.legal_text", "Installando o utilizzando il nostro prodotto accetti il nostro " },
            { "install.license_link", "Contratto di Licenza per l'Utente Finale" },
            { "install.legal_connector", " e " },
            { "install.privacy_link", "Informativa sulla Privacy" },

            // Error Messages
            { "errors.critical_error", "Errore critico durante: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Risorsa incorporata non trovata. Disponibili: {0}" },
            { "errors.pririrex_not_found", "PririRex non trovato, impossibile eseguire" },
            { "errors.installation_zip_not_found", "Installation.zip non trovato" },
            { "errors.source_directory_not_found", "Directory sorgente non trovata: {0}" },
            { "errors.upgrade_failed_restored", "Aggiornamento fallito - versione precedente ripristinata" },
            { "errors.upgrade_failed_no_restore", "Aggiornamento fallito - la versione precedente non può essere ripristinata. Si prega di reinstallare." },
            { "errors.backup_failed", "Backup fallito: {0}" },
            { "errors.backup_failed_exit_code", "Backup fallito con codice di uscita {0}" },
            { "errors.backup_timeout", "Operazione di backup scaduta dopo 5 minuti" },
            { "errors.restore_error", "Errore di Ripristino" },
            { "errors.error_restoring_backup", "Errore ripristinando backup: {0}" },
            { "errors.error_during_upgrade_prep", "Errore durante preparazione aggiornamento: {0}" },
            { "errors.upgrade_error", "Errore di Aggiornamento" },
            { "errors.service_stop_failed", "Impossibile arrestare il servizio PririRex - non è possibile procedere con l'aggiornamento" },
            { "errors.failed_communicate_service", "Impossibile comunicare con il servizio: {0}" },
            { "errors.failed_remove_old_files", "Impossibile rimuovere i vecchi file di installazione: {0}" },
            { "errors.error_rolling_back_services", "Errore annullando servizi: {0}" },
            { "errors.installation_failed", "Installazione Fallita" }
        };

        /// <summary>
        /// Unformatted lookup, so placeholders in the returned text are left exactly as written.
        /// </summary>
        public string GetString(string key)
        {
            // TryGetValue turns a miss into text instead of a KeyNotFoundException. For example,
            // "errors.unknown" returns "[errors.unknown]", which keeps the screen readable and
            // exposes the missing entry. A null key still makes the dictionary throw
            // ArgumentNullException.
            return _strings.TryGetValue(key, out string value) ? value : $"[{key}]";
        }

        /// <summary>
        /// args[0] replaces {0} and args[1] replaces {1}. For instance,
        /// "dialogs.newer_version_installed" with "2.0" becomes "Versione più recente (2.0) già
        /// installata". "errors.critical_error" with a step name and a message becomes both, split
        /// by a blank line. Extra arguments have no effect.
        /// </summary>
        public string GetFormattedString(string key, params object[] args)
        {
            // Called before the try, so exceptions from the lookup itself, such as a null key, are
            // not caught below. A missing key yields "[key]", and string.Format returns it as-is
            // because square brackets carry no format meaning.
            string template = GetString(key);
            // The protected call fails when the arguments are fewer than the highest placeholder
            // index requires, when the template has an unmatched brace, or when args is null. The
            // first case occurs, for example, when only one value is passed for
            // "errors.critical_error".
            try
            {
                // Formatting uses the current thread culture, so any numeric or date arguments
                // appear in that culture's style whatever language the surrounding text is in.
                return string.Format(template, args);
            }
            catch
            {
                // The catch has no filter, so any exception from formatting ends here. The result
                // then keeps its raw placeholders, e.g. "Errore ripristinando backup: {0}",
                // instead of propagating to the caller.
                return template; // Return unformatted if formatting fails
            }
        }
    }
}
