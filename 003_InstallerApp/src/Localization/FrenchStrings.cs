/*
 * Holds one fixed table of French interface text for the installer and serves it through the
 * ILanguageStrings lookups. Each entry is keyed by a dotted identifier whose first part groups it
 * by screen or purpose. GetString resolves a key against the table and puts the key in square
 * brackets when it is absent. GetFormattedString builds on GetString: it treats the looked-up text
 * as a composite format template, fills its numbered placeholders from the caller's arguments, and
 * falls back to the raw template when formatting throws. Neither method changes the table, so
 * calls need no particular order.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// French language strings for Installer
    /// </summary>
    public class FrenchStrings : ILanguageStrings
    {
        /// <summary>
        /// The collection initializer calls Add for each pair while the instance is built, so a key
        /// written twice here throws ArgumentException at construction instead of overwriting the
        /// earlier entry. The default string comparer is ordinal and case-sensitive, so
        /// "Window.Title" would not find the "window.title" entry. Values containing {0} or {1} are
        /// templates for GetFormattedString. The "\r\n\r\n" inside some values puts a blank line
        /// between a heading and its detail. Text such as "0%" has no braces and passes through
        /// formatting unchanged.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            // Window Titles
            { "window.title", "Installateur ValneLin PririRex" },

            // Splash Screen
            { "splash.product_name", "PririRex" },
            { "splash.brand_name", "ValneLin" },

            // Installation Steps
            { "installation.steps.check_previous", "Vérification des installations précédentes" },
            { "installation.steps.find_system_drive", "Recherche du lecteur système Windows" },
            { "installation.steps.locate_program_files", "Localisation du dossier Program Files" },
            { "installation.steps.create_folder", "Création du sous-dossier PririRex" },
            { "installation.steps.extract_files", "Extraction des fichiers d'installation" },
            { "installation.steps.create_desktop_shortcut", "Création du raccourci bureau" },
            { "installation.steps.create_start_menu", "Création de l'entrée Menu Démarrer" },
            { "installation.steps.register_windows", "Enregistrement avec Windows" },
            { "installation.steps.setup_services", "Configuration des Services" },
            { "installation.steps.setup_autostart", "Configuration du démarrage automatique" },
            { "installation.steps.additional_checks", "Vérifications Supplémentaires" },
            { "installation.steps.cleanup", "Nettoyage de l'Installateur" },
            { "installation.steps.open_app", "Ouverture de l'Application" },

            // Installation Results
            { "installation.results.services_configured", "Services configurés" },
            { "installation.results.registry_created", "Entrée de registre créée" },
            { "installation.results.uninstall_created", "Entrée de désinstallation créée" },
            { "installation.results.app_started", "Application démarrée" },
            { "installation.results.done", "Terminé" },
            { "installation.results.empty", "Vide" },

            // Status Messages
            { "installation.status.initialized", "Installation Initialisée 0%" },
            { "installation.status.completed", "Installation terminée avec succès !" },
            { "installation.status.cancelled", "Installation annulée et annulée" },
            { "installation.status.rolling_back", "Annulation de l'installation..." },
            { "installation.status.rolling_back_step", "Annulation : {0}" },
            { "installation.status.creating_backup", "Création de la sauvegarde..." },
            { "installation.status.backup_created", "Sauvegarde créée avec succès" },
            { "installation.status.stopping_processes", "Arrêt des processus PririRex..." },
            { "installation.status.stopping_service", "Arrêt du service PririRex..." },
            { "installation.status.restoring_backup", "Restauration de la sauvegarde..." },
            { "installation.status.backup_restored", "Sauvegarde restaurée avec succès" },
            { "installation.status.preparing_upgrade", "Préparation pour la mise à niveau..." },
            { "installation.status.ready_upgrade", "Prêt pour la mise à niveau" },
            { "installation.status.removing_old_files", "Suppression des anciens fichiers d'installation..." },
            { "installation.status.old_files_removed", "Anciens fichiers d'installation supprimés" },

            // Dialog Messages
            { "dialogs.cancelbutton", "Cancel" },
            { "dialogs.cancel_confirmation.message", "Voulez-vous vraiment annuler l'installation ? Le processus en cours sera arrêté." },
            { "dialogs.cancel_confirmation.title", "Annuler l'installation" },
            { "dialogs.closebutton", "Close" },
            { "dialogs.could_not_determine_version", "Impossible de déterminer la version installée : {0}" },
            { "dialogs.installation_cancelled_current", "Installation annulée, version actuelle d'PririRex installée" },
            { "dialogs.installation_cancelled_newer", "Installation annulée, version plus récente d'PririRex installée" },
            { "dialogs.newer_version_installed", "Version plus récente ({0}) déjà installée" },
            { "dialogs.no_previous_installation", "Aucune installation précédente trouvée" },
            { "dialogs.same_version_installed", "La même version est déjà installée" },
            { "dialogs.upgrade_detected.message", "Une version précédente d'ValneLin PririRex a été détectée. Cet installateur mettra à niveau PririRex vers une version plus récente.\r\n\r\nVoulez-vous continuer ?" },
            { "dialogs.upgrade_detected.title", "Installation de Mise à Niveau" },
            { "dialogs.upgrading_from_to", "Mise à niveau de la version {0} vers {1}" },

            // Installation Buttons and UI
            { "install.button_install", "Installer" },
            { "install.tagline", "Installer maintenant et profiter" },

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
            { "features.browser_protection.title", "Protection du Navigateur" },
            { "features.browser_protection.description", "ValneLin PririRex Browser Security est une extension légère qui vérifie chaque page que vous visitez en temps réel. Elle bloque instantanément ou vous avertit des sites de phishing et d'escroquerie, vous permet de définir des règles de blocage personnalisées, et offre un signalement d'URL pour rendre le web plus sûr pour tous." },
            { "features.proactive_scanner.title", "Scanner Proactif DarkWeb" },
            { "features.proactive_scanner.description", "Notre Scanner Proactif DarkWeb fonctionne silencieusement en arrière-plan—24h/24, 7j/7, 365j/an—vérifiant automatiquement toutes vos adresses e-mail abonnées, noms d'utilisateur et mots de passe contre les plus grandes bases de données de violations les plus récentes de la planète. Chaque fois qu'une correspondance apparaît—qu'il s'agisse d'un compte d'entreprise divulgué, d'un e-mail client, ou du mot de passe d'un cadre de haut niveau—vous êtes notifié instantanément pour pouvoir agir." },
            { "features.remote_desktop.title", "Protection Bureau à Distance" },
            { "features.remote_desktop.description", "Notre Protection Bureau à Distance surveille silencieusement chaque processus qui ouvre une session de bureau à distance et bloque instantanément tout client non désiré en référençant notre base de données de signatures. Vous pouvez mettre en liste blanche les applications de confiance et recevoir des alertes en temps réel et des statistiques des tentatives bloquées." },
            { "features.network_defense.title", "Défense Réseau" },
            { "features.network_defense.description", "Network Defense surveille et renforce continuellement votre trafic réseau en vérifiant que vous êtes connecté à un réseau de confiance et en vous alertant s'il semble non sécurisé, détectant le routage proxy ou VPN pour garder vos données privées, et interceptant les requêtes DNS au niveau TCP pour empêcher toute application d'atteindre des domaines signalés comme suspects dans notre base de données de menaces." },

            // Install Screen Legal Links
            { "install.legal_text", "En installant ou en utilisant notre produit, vous acceptez notre " },
            { "install.license_link", "Contrat de Licence Utilisateur Final" },
            { "install.legal_connector", " et " },
            { "install.privacy_link", "Politique de Confidentialité" },

            // Error Messages
            { "errors.critical_error", "Erreur critique pendant : {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Ressource intégrée introuvable. Disponibles : {0}" },
            { "errors.pririrex_not_found", "PririRex introuvable, impossible d'exécuter" },
            { "errors.installation_zip_not_found", "Installation.zip introuvable" },
            { "errors.source_directory_not_found", "Répertoire source introuvable : {0}" },
            { "errors.upgrade_failed_restored", "Mise à niveau échouée - version précédente restaurée" },
            { "errors.upgrade_failed_no_restore", "Mise à niveau échouée - la version précédente n'a pas pu être restaurée. Veuillez réinstaller." },
            { "errors.backup_failed", "Sauvegarde échouée : {0}" },
            { "errors.backup_failed_exit_code", "Sauvegarde échouée avec le code de sortie {0}" },
            { "errors.backup_timeout", "Opération de sauvegarde expirée après 5 minutes" },
            { "errors.restore_error", "Erreur de Restauration" },
            { "errors.error_restoring_backup", "Erreur lors de la restauration de la sauvegarde : {0}" },
            { "errors.error_during_upgrade_prep", "Erreur lors de la préparation de la mise à niveau : {0}" },
            { "errors.upgrade_error", "Erreur de Mise à Niveau" },
            { "errors.service_stop_failed", "Échec de l'arrêt du service PririRex - impossible de procéder à la mise à niveau" },
            { "errors.failed_communicate_service", "Échec de la communication avec le service : {0}" },
            { "errors.failed_remove_old_files", "Échec de la suppression des anciens fichiers d'installation : {0}" },
            { "errors.error_rolling_back_services", "Erreur lors de l'annulation des services : {0}" },
            { "errors.installation_failed", "Installation Échouée" }
        };

        /// <summary>
        /// Plain lookup with no substitution, so a template fetched here still shows its {0} and
        /// {1} markers verbatim.
        /// </summary>
        public string GetString(string key)
        {
            // TryGetValue avoids KeyNotFoundException. A missing key such as "install.unknown"
            // yields "[install.unknown]", which makes the gap visible on screen without stopping
            // the installer. A null key is not handled here, and Dictionary throws
            // ArgumentNullException for it.
            return _strings.TryGetValue(key, out string value) ? value : $"[{key}]";
        }

        /// <summary>
        /// Arguments are positional: args[0] fills {0} and args[1] fills {1}. For example,
        /// "installation.status.rolling_back_step" with "Services" gives "Annulation : Services".
        /// "errors.critical_error" with a step name and a message gives the two joined by a blank
        /// line. string.Format ignores surplus arguments.
        /// </summary>
        public string GetFormattedString(string key, params object[] args)
        {
            // This call sits outside the try, so a null key still throws from here. An unknown key
            // reaches string.Format as "[key]". Square brackets are not format syntax, so that
            // text comes back unchanged.
            string template = GetString(key);
            // The guarded call can fail in three ways: too few arguments for the template's
            // placeholders, as with one argument for the two-placeholder "errors.critical_error";
            // a stray brace in the text; or an explicitly null args array.
            try
            {
                // This overload formats with the current culture, so numeric or date arguments
                // follow the running thread's culture rather than necessarily French conventions.
                return string.Format(template, args);
            }
            catch
            {
                // The bare catch swallows every exception type that formatting raises. In those
                // cases the placeholders stay visible: for example, "Erreur critique pendant :
                // {0}\r\n\r\n{1}" comes back with its braces intact instead of a half-filled
                // message.
                return template; // Return unformatted if formatting fails
            }
        }
    }
}
