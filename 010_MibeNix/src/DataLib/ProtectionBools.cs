/*
 * One flag per protection feature, all starting off. current_disable_type is a free-form string
 * and timer_done is a separate completion flag. All are plain statics with no synchronization.
 */
namespace MibeNix.DataLib
{
    public static class ProtectionBools
    {
        public static bool timer_done { get; set; } = false;
        public static string current_disable_type { get; set; } = "";
        public static bool uninstall_protection { get; set; } = false;

        public static bool rdaappsprotection { get; set; } = false;
        public static bool procTimer { get; set; } = false;
        public static bool procWatcher { get; set; } = false;
        public static bool proactive_dw_scanner { get; set; } = false;
        public static bool network_shield_dns { get; set; } = false;


        public static bool browser_plugin { get; set; } = false;
    }
}
