/*
 * Holds the Portuguese setup texts in one dictionary and answers lookups from it through the
 * ILanguageStrings contract. GetString is the only reader of the table. GetFormattedString calls
 * it first and then fills the {0} and {1} placeholders, so a missing key and a bad format both
 * come back as text instead of an exception. The texts use European Portuguese forms with the
 * formal address ("pretende", "ficheiros", "detetada"). Nothing is shared between instances: each
 * one builds its own table when it is created.
 */
using System.Collections.Generic;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Portuguese language strings, with the same keys as the English table; the brand names and the native language
    /// names stay as they are.
    /// </summary>
    public class PortugueseStrings : ILanguageStrings
    {
        /// <summary>
        /// Keys are dot-separated groups (dialogs, errors, features, install, installation.results,
        /// installation.status, installation.steps, languages, splash, window). They are matched
        /// with the dictionary's default, case-sensitive comparer, so "Install.button_install"
        /// would miss. The initializer calls Add for each pair, so a repeated key makes the
        /// constructor throw ArgumentException. Values with {0} or {1} are filled only through
        /// GetFormattedString; read through GetString, their braces stay literal. "\r\n\r\n" puts a
        /// blank line between the parts of a dialog message. install.legal_text ends in a space and
        /// install.legal_connector has one on each side, so those gaps are part of the values
        /// themselves.
        /// </summary>
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>
        {
            { "dialogs.cancelbutton", "Cancelar" },
            { "dialogs.cancel_confirmation.message", "Tem a certeza de que pretende cancelar a instalação? O processo atual será interrompido." },
            { "dialogs.cancel_confirmation.title", "Cancelar instalação" },
            { "dialogs.closebutton", "Fechar" },
            { "dialogs.could_not_determine_version", "Não foi possível determinar a versão instalada: {0}" },
            { "dialogs.installation_cancelled_current", "Instalação cancelada, a versão atual do PririRex já está instalada" },
            { "dialogs.installation_cancelled_newer", "Instalação cancelada, está instalada uma versão mais recente do PririRex" },
            { "dialogs.newer_version_installed", "Já está instalada uma versão mais recente ({0})" },
            { "dialogs.no_previous_installation", "Nenhuma instalação anterior encontrada" },
            { "dialogs.same_version_installed", "A mesma versão já está instalada" },
            { "dialogs.upgrade_detected.message", "Foi detetada uma versão anterior do ValneLin PririRex. Este instalador irá atualizar o PririRex para uma versão mais recente.\r\n\r\nPretende continuar?" },
            { "dialogs.upgrade_detected.title", "Atualização da instalação" },
            { "dialogs.upgrading_from_to", "A atualizar da versão {0} para a {1}" },
            { "errors.pririrex_not_found", "PririRex não encontrado, não é possível executar" },
            { "errors.backup_failed", "A cópia de segurança falhou: {0}" },
            { "errors.backup_failed_exit_code", "A cópia de segurança falhou com o código de saída {0}" },
            { "errors.backup_timeout", "A cópia de segurança excedeu o tempo limite de 5 minutos" },
            { "errors.critical_error", "Erro crítico durante: {0}\r\n\r\n{1}" },
            { "errors.embedded_resource_not_found", "Recurso incorporado não encontrado. Disponíveis: {0}" },
            { "errors.error_during_upgrade_prep", "Erro ao preparar a atualização: {0}" },
            { "errors.error_restoring_backup", "Erro ao restaurar a cópia de segurança: {0}" },
            { "errors.error_rolling_back_services", "Erro ao reverter os serviços: {0}" },
            { "errors.failed_communicate_service", "Falha na comunicação com o serviço: {0}" },
            { "errors.failed_remove_old_files", "Falha ao remover os ficheiros da instalação anterior: {0}" },
            { "errors.installation_failed", "A instalação falhou" },
            { "errors.installation_zip_not_found", "Installation.zip não encontrado" },
            { "errors.restore_error", "Erro de restauro" },
            { "errors.service_stop_failed", "Falha ao parar o serviço PririRex; não é possível prosseguir com a atualização" },
            { "errors.source_directory_not_found", "Pasta de origem não encontrada: {0}" },
            { "errors.upgrade_error", "Erro de atualização" },
            { "errors.upgrade_failed_no_restore", "A atualização falhou e não foi possível restaurar a versão anterior. Reinstale o programa." },
            { "errors.upgrade_failed_restored", "A atualização falhou; a versão anterior foi restaurada" },
            { "features.browser_protection.description", "O ValneLin PririRex Browser Security é uma extensão leve que verifica em tempo real cada página que visita. Bloqueia instantaneamente sites de phishing e burlas ou avisa-o sobre eles, permite definir regras de bloqueio personalizadas e oferece a denúncia de URL para tornar a Web mais segura para todos." },
            { "features.browser_protection.title", "Proteção do navegador" },
            { "features.network_defense.description", "O Network Defense monitoriza e reforça continuamente o seu tráfego de rede: verifica se está ligado a uma rede fidedigna e avisa-o se esta parecer insegura, deteta o encaminhamento por proxy ou VPN para manter os seus dados privados e interceta os pedidos DNS na camada TCP para impedir que qualquer aplicação chegue a domínios assinalados como suspeitos na nossa base de dados de ameaças." },
            { "features.network_defense.title", "Defesa de rede" },
            { "features.proactive_scanner.description", "O nosso analisador proativo da Dark Web trabalha discretamente em segundo plano, 24/7/365, verificando automaticamente todos os endereços de e-mail, nomes de utilizador e palavras-passe subscritos nos maiores e mais atualizados repositórios de fugas de dados do planeta. Sempre que surge uma correspondência, seja uma conta empresarial exposta, o e-mail de um cliente ou a palavra-passe de um executivo, é notificado de imediato para poder agir." },
            { "features.proactive_scanner.title", "Analisador proativo da Dark Web" },
            { "features.remote_desktop.description", "A nossa proteção de ambiente de trabalho remoto monitoriza silenciosamente cada processo que abre uma sessão de ambiente de trabalho remoto e bloqueia de imediato qualquer cliente indesejado, comparando-o com a nossa base de dados de assinaturas. Pode colocar aplicações de confiança na lista de permissões e receber alertas em tempo real e estatísticas das tentativas bloqueadas." },
            { "features.remote_desktop.title", "Proteção de ambiente de trabalho remoto" },
            { "install.button_install", "Instalar" },
            { "install.legal_connector", " e a " },
            { "install.legal_text", "Ao instalar ou utilizar o nosso produto, aceita o nosso " },
            { "install.license_link", "Contrato de Licença do Utilizador Final" },
            { "install.privacy_link", "Política de Privacidade" },
            { "install.tagline", "Instale agora e aproveite" },
            { "installation.results.app_started", "Aplicação iniciada" },
            { "installation.results.done", "Concluído" },
            { "installation.results.empty", "Vazio" },
            { "installation.results.registry_created", "Entrada de registo criada" },
            { "installation.results.services_configured", "Serviços configurados" },
            { "installation.results.uninstall_created", "Entrada de desinstalação criada" },
            { "installation.status.backup_created", "Cópia de segurança criada com êxito" },
            { "installation.status.backup_restored", "Cópia de segurança restaurada com êxito" },
            { "installation.status.cancelled", "Instalação cancelada e revertida" },
            { "installation.status.completed", "Instalação concluída com êxito!" },
            { "installation.status.creating_backup", "A criar cópia de segurança..." },
            { "installation.status.initialized", "Instalação iniciada 0%" },
            { "installation.status.old_files_removed", "Ficheiros da instalação anterior removidos" },
            { "installation.status.preparing_upgrade", "A preparar a atualização..." },
            { "installation.status.ready_upgrade", "Pronto para atualizar" },
            { "installation.status.removing_old_files", "A remover os ficheiros da instalação anterior..." },
            { "installation.status.restoring_backup", "A restaurar a cópia de segurança..." },
            { "installation.status.rolling_back", "A reverter a instalação..." },
            { "installation.status.rolling_back_step", "A reverter: {0}" },
            { "installation.status.stopping_processes", "A parar os processos do PririRex..." },
            { "installation.status.stopping_service", "A parar o serviço PririRex..." },
            { "installation.steps.additional_checks", "Verificações adicionais" },
            { "installation.steps.check_previous", "A procurar instalações anteriores" },
            { "installation.steps.cleanup", "A limpar o instalador" },
            { "installation.steps.create_desktop_shortcut", "A criar o atalho no ambiente de trabalho" },
            { "installation.steps.create_folder", "A criar a subpasta do PririRex" },
            { "installation.steps.create_start_menu", "A criar a entrada no menu Iniciar" },
            { "installation.steps.extract_files", "A extrair os ficheiros de instalação" },
            { "installation.steps.find_system_drive", "A procurar a unidade de sistema do Windows" },
            { "installation.steps.locate_program_files", "A localizar a pasta Programas" },
            { "installation.steps.open_app", "A abrir a aplicação" },
            { "installation.steps.register_windows", "A registar no Windows" },
            { "installation.steps.setup_autostart", "A configurar o arranque automático" },
            { "installation.steps.setup_services", "A configurar os serviços" },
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
            { "window.title", "Instalador do ValneLin PririRex" }
        };

        /// <summary>
        /// TryGetValue does the lookup once. An unknown key returns the key wrapped in brackets,
        /// for example "setup.unknown" gives "[setup.unknown]", so a gap in the table shows on
        /// screen instead of throwing. A null key is not caught here: TryGetValue throws
        /// ArgumentNullException.
        /// </summary>
        public string GetString(string key) => _strings.TryGetValue(key, out string value) ? value : $"[{key}]";

        /// <summary>The text with its placeholders filled, or unfilled when formatting fails.</summary>
        public string GetFormattedString(string key, params object[] args)
        {
            // The lookup comes first, so an unknown key yields "[key]". That text has no braces
            // and passes through string.Format unchanged.
            string format = GetString(key);
            try
            {
                // Example: errors.backup_failed_exit_code with 5 gives "A cópia de segurança
                // falhou com o código de saída 5". Arguments beyond the last placeholder are
                // ignored, and a text without placeholders comes back as it is.
                return string.Format(format, args);
            }
            catch
            {
                // Reached on any exception from string.Format: a placeholder index beyond the
                // arguments (errors.backup_failed called with none), unbalanced braces, or an args
                // array passed as null. The raw text is returned with its {0} still in it, so a
                // caller never gets an exception from this method.
                return format;
            }
        }
    }
}
