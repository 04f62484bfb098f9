/*
 * Turns the GUI's toast requests into calls on NotificationManager.Instance. It covers four fixed
 * kinds, a kind chosen from a type name, a block alert built from its parts, and ready-worded
 * messages for protection state, dark web scans and credential leaks. The helper keeps no state of
 * its own, and each call ends in exactly one NotificationManager call.
 */
namespace MibeNix.GUI.Classes
{
    /// <summary>
    /// Short calls for toasts, all handed to NotificationManager.Instance (at most five on screen,
    /// the rest queued).
    /// </summary>
    public static class NotificationHelper
    {
        /// <summary>
        /// The 5000 ms default closes the toast after five seconds. NotificationWindow keeps it
        /// open when the duration is zero or less.
        /// </summary>
        public static void ShowSuccess(string message, string subMessage = "", int autoCloseDurationMs = 5000) => NotificationManager.Instance.ShowSuccess(message, subMessage, autoCloseDurationMs);
        public static void ShowError(string message, string subMessage = "", int autoCloseDurationMs = 5000) => NotificationManager.Instance.ShowError(message, subMessage, autoCloseDurationMs);
        public static void ShowWarning(string message, string subMessage = "", int autoCloseDurationMs = 5000) => NotificationManager.Instance.ShowWarning(message, subMessage, autoCloseDurationMs);
        public static void ShowInfo(string message, string subMessage = "", int autoCloseDurationMs = 5000) => NotificationManager.Instance.ShowInfo(message, subMessage, autoCloseDurationMs);
        public static void CloseAll() => NotificationManager.Instance.CloseAll();

        /// <summary>
        /// The type by name: "success", "error", "warn" or "warning", anything else info (case is
        /// ignored).
        /// </summary>
        public static void CreateToast(string message, string subMessage, string type, int autoCloseDurationMs = 5000)
        {
            // A null type becomes empty text instead of throwing, so it lands on info, as does an
            // unknown name such as "danger". Lowering is culture-invariant, so "ERROR" matches on
            // any system locale.
            switch ((type ?? "").ToLowerInvariant())
            {
                case "success": ShowSuccess(message, subMessage, autoCloseDurationMs); break;
                case "error": ShowError(message, subMessage, autoCloseDurationMs); break;
                case "warn":
                case "warning": ShowWarning(message, subMessage, autoCloseDurationMs); break;
                default: ShowInfo(message, subMessage, autoCloseDurationMs); break;
            }
        }

        /// <summary>
        /// The title becomes the bold line and the message the sub-line. The duration is always the
        /// five-second default.
        /// </summary>
        public static void ShowAlert(string title, string message, string type) => CreateToast(title, message, type);

        /// <summary>
        /// Stays eight seconds by default, longer than the other toasts. With proAccess false, the
        /// button is shown disabled, so onButtonClick cannot run from it.
        /// </summary>
        public static void ShowDefaultBlockAlert(string programName, string ruleName, string buttonText, System.Action onButtonClick, bool proAccess, int autoCloseDurationMs = 8000)
            => NotificationManager.Instance.ShowBlockAlert(new NotificationWindow.BlockAlertData
            {
                ProgramName = programName, RuleName = ruleName, ButtonText = buttonText, OnButtonClick = onButtonClick, ProAccess = proAccess
            }, autoCloseDurationMs);

        public static void ShowProtectionNotification(bool enabled)
        {
            if (enabled) ShowSuccess("Protection Enabled", "Your device is protected");
            else ShowWarning("Protection Disabled", "Your device is not protected");
        }

        /// <summary>A positive count warns; zero (or less) reports no breaches.</summary>
        public static void ShowDarkWebScanResult(int breachCount)
        {
            // Found breaches stay on screen ten seconds, against five for a clean result. A count
            // of 3, for example, gives "Found 3 potential breach(es)".
            if (breachCount > 0) ShowWarning("Dark Web Scan Complete", $"Found {breachCount} potential breach(es)", 10000);
            else ShowSuccess("Dark Web Scan Complete", "No breaches detected");
        }

        /// <summary>
        /// Shown as an error for ten seconds, with the caller's details as the sub-line.
        /// </summary>
        public static void ShowCredentialLeakNotification(string details) => ShowError("Credential Leak Detected", details, 10000);
    }
}
