/*
 * Serves the Spanish setup texts from a single dictionary behind ILanguageStrings.
 * GetFormattedString reads through GetString and then fills the {0} and {1} placeholders. Neither
 * method lets a missing key or a format problem escape as an exception; both return text. The
 * texts address the user informally ("quieres", "vuelve a instalar") and keep the Spanish marks ¿
 * and ¡ inside the values. Each instance creates its own copy of the table.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Spanish language strings, with the same keys as the English table; the brand names and the native language
    /// names stay as they are.
    /// </summary>
    public class SpanishStrings : ILanguageStrings
    {
        /// <summary>
        /// Lookups use the default string comparer, so keys are case-sensitive and must match
        /// exactly, for example "installation.steps.cleanup". Each pair goes through Add, so
        /// putting the same key in twice makes construction fail with ArgumentException. Values
        /// holding {0} or {1} are filled only by GetFormattedString (dialogs.upgrading_from_to
        /// takes two); through GetString the braces show literally. "\r\n\r\n" splits a dialog
        /// message into paragraphs. The leading and trailing spaces in install.legal_connector (" y
        /// la ") and the trailing space in install.legal_text are part of the values.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Cancelar" },
            { "dialogs.cancel_confirmation.message", "¿Seguro que quieres cancelar la instalación? Se detendrá el proceso en curso." },
            { "dialogs.cancel_confirmation.title", "Cancelar instalación" },
            { "dialogs.closebutton", "Cerrar" },
            { "dialogs.could_not_determine_version", "No se pudo determinar la versión instalada: {0}" },
            { "dialogs.installation_cancelled_current", "Instalación cancelada, la versión actual de PririRex ya está instalada" },
            { "dialogs.installation_cancelled_newer", "Instalación cancelada, hay una versión más reciente de PririRex instalada" },
            { "dialogs.newer_version_installed", "Ya hay instalada una versión más reciente ({0})" },
            { "dialogs.no_previous_installation", "No se encontró ninguna instalación anterior" },
            { "dialogs.same_version_installed", "La misma versión ya está instalada" },
            { "dialogs.upgrade_detected.message", "Se ha detectado una versión anterior de ValneLin PririRex. Este instalador actualizará PririRex a una versión más reciente.\r\n\r\n¿Quieres continuar?" },
            { "dialogs.upgrade_detected.title", "Actualización de la instalación" },
            { "dialogs.upgrading_from_to", "Actualizando de la versión {0} a la {1}" },
            { "errors.pririrex_not_found", "No se encontró PririRex, no se puede ejecutar" },
            { "errors.backup_failed", "Error en la copia de seguridad: {0}" },
            { "errors.backup_failed_exit_code", "La copia de seguridad falló con el código de salida {0}" },
            { "errors.backup_timeout", "La copia de seguridad superó el tiempo límite de 5 minutos" },
            { "errors.critical_error", "Error crítico durante: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "No se encontró el recurso incrustado. Disponibles: {0}" },
            { "errors.error_during_upgrade_prep", "Error al preparar la actualización: {0}" },
            { "errors.error_restoring_backup", "Error al restaurar la copia de seguridad: {0}" },
            { "errors.error_rolling_back_services", "Error al revertir los servicios: {0}" },
            { "errors.failed_communicate_service", "No se pudo comunicar con el servicio: {0}" },
            { "errors.failed_remove_old_files", "No se pudieron eliminar los archivos de la instalación anterior: {0}" },
            { "errors.installation_failed", "La instalación ha fallado" },
            { "errors.installation_zip_not_found", "No se encontró Installation.zip" },
            { "errors.restore_error", "Error de restauración" },
            { "errors.service_stop_failed", "No se pudo detener el servicio de PririRex; no se puede continuar con la actualización" },
            { "errors.source_directory_not_found", "No se encontró el directorio de origen: {0}" },
            { "errors.upgrade_error", "Error de actualización" },
            { "errors.upgrade_failed_no_restore", "La actualización falló y no se pudo restaurar la versión anterior. Vuelve a instalar el programa." },
            { "errors.upgrade_failed_restored", "La actualización falló; se restauró la versión anterior" },
            { "features.browser_protection.description", "ValneLin PririRex Browser Security es una extensión ligera que comprueba en tiempo real cada página que visitas. Bloquea al instante los sitios de phishing y estafas o te avisa de ellos, te permite definir tus propias reglas de bloqueo y ofrece la denuncia de URL para que la web sea más segura para todos." },
            { "features.browser_protection.title", "Protección del navegador" },
            { "features.network_defense.description", "Network Defense supervisa y refuerza continuamente tu tráfico de red: comprueba que estás conectado a una red de confianza y te avisa si parece insegura, detecta el enrutamiento por proxy o VPN para mantener tus datos privados e intercepta las solicitudes DNS en la capa TCP para impedir que cualquier aplicación llegue a dominios marcados como sospechosos en nuestra base de datos de amenazas." },
            { "features.network_defense.title", "Defensa de red" },
            { "features.proactive_scanner.description", "Nuestro escáner proactivo de la Dark Web trabaja discretamente en segundo plano, 24/7/365, comprobando automáticamente todas tus direcciones de correo, nombres de usuario y contraseñas suscritos en los mayores y más actualizados repositorios de filtraciones del planeta. En cuanto aparece una coincidencia, ya sea una cuenta corporativa filtrada, el correo de un cliente o la contraseña de un directivo, recibes un aviso al instante para que puedas actuar." },
            { "features.proactive_scanner.title", "Escáner proactivo de la Dark Web" },
            { "features.remote_desktop.description", "Nuestra protección de escritorio remoto supervisa en silencio cada proceso que abre una sesión de escritorio remoto y bloquea al instante cualquier cliente no deseado cotejándolo con nuestra base de datos de firmas. Puedes añadir aplicaciones de confianza a la lista blanca y recibir alertas en tiempo real y estadísticas de los intentos bloqueados." },
            { "features.remote_desktop.title", "Protección de escritorio remoto" },
            { "install.button_install", "Instalar" },
            { "install.legal_connector", " y la " },
            { "install.legal_text", "Al instalar o usar nuestro producto aceptas nuestro " },
            { "install.license_link", "Contrato de licencia de usuario final" },
            { "install.privacy_link", "Política de privacidad" },
            { "install.tagline", "Instálalo ahora y disfruta" },
            { "installation.results.app_started", "Aplicación iniciada" },
            { "installation.results.done", "Hecho" },
            { "installation.results.empty", "Vacío" },
            { "installation.results.registry_created", "Entrada de registro creada" },
            { "installation.results.services_configured", "Servicios configurados" },
            { "installation.results.uninstall_created", "Entrada de desinstalación creada" },
            { "installation.status.backup_created", "Copia de seguridad creada correctamente" },
            { "installation.status.backup_restored", "Copia de seguridad restaurada correctamente" },
            { "installation.status.cancelled", "Instalación cancelada y revertida" },
            { "installation.status.completed", "¡Instalación completada correctamente!" },
            { "installation.status.creating_backup", "Creando copia de seguridad..." },
            { "installation.status.initialized", "Instalación iniciada 0%" },
            { "installation.status.old_files_removed", "Archivos de la instalación anterior eliminados" },
            { "installation.status.preparing_upgrade", "Preparando la actualización..." },
            { "installation.status.ready_upgrade", "Listo para actualizar" },
            { "installation.status.removing_old_files", "Eliminando archivos de la instalación anterior..." },
            { "installation.status.restoring_backup", "Restaurando copia de seguridad..." },
            { "installation.status.rolling_back", "Revirtiendo la instalación..." },
            { "installation.status.rolling_back_step", "Revirtiendo: {0}" },
            { "installation.status.stopping_processes", "Deteniendo los procesos de PririRex..." },
            { "installation.status.stopping_service", "Deteniendo el servicio de PririRex..." },
            { "installation.steps.additional_checks", "Comprobaciones adicionales" },
            { "installation.steps.check_previous", "Buscando instalaciones anteriores" },
            { "installation.steps.cleanup", "Limpiando el instalador" },
            { "installation.steps.create_desktop_shortcut", "Creando acceso directo en el escritorio" },
            { "installation.steps.create_folder", "Creando la subcarpeta de PririRex" },
            { "installation.steps.create_start_menu", "Creando la entrada del menú Inicio" },
            { "installation.steps.extract_files", "Extrayendo los archivos de instalación" },
            { "installation.steps.find_system_drive", "Buscando la unidad del sistema de Windows" },
            { "installation.steps.locate_program_files", "Localizando la carpeta Archivos de programa" },
            { "installation.steps.open_app", "Abriendo la aplicación" },
            { "installation.steps.register_windows", "Registrando en Windows" },
            { "installation.steps.setup_autostart", "Configurando el inicio automático" },
            { "installation.steps.setup_services", "Configurando los servicios" },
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
            { "window.title", "Instalador de ValneLin PririRex" }
        };

        /// <summary>
        /// A single TryGetValue. On a miss the key is returned in brackets, for example
        /// "window.subtitle" becomes "[window.subtitle]", so an untranslated key is visible in the
        /// interface instead of raising an error. Passing null throws ArgumentNullException from
        /// TryGetValue.
        /// </summary>
        public string GetString(string key) => _strings.TryGetValue(key, out string value) ? value : $"[{key}]";

        /// <summary>The text with its placeholders filled, or unfilled when formatting fails.</summary>
        public string GetFormattedString(string key, params object[] args)
        {
            // Looked up first. A missing key gives "[key]", which has no braces, so string.Format
            // returns it as it is.
            string format = GetString(key);
            try
            {
                // Example: errors.critical_error with "extraer" and "disco lleno" gives "Error
                // crítico durante: extraer", then a blank line, then "disco lleno". Arguments past
                // the last placeholder are ignored.
                return string.Format(format, args);
            }
            catch
            {
                // Any exception from string.Format lands here: an index with no argument
                // (errors.backup_failed with no args), stray braces, or args passed as null. The
                // user then sees the unformatted text, placeholders included.
                return format;
            }
        }
    }
}
