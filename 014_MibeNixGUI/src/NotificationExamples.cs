using System;
using System.Windows.Forms;
using MibeNix.GUI.Classes;

namespace MibeNix.GUI
{
    /// <summary>
    /// Quick reference for showing native notifications throughout your application
    /// </summary>
    public class NotificationExamples
    {
        // ==================== BASIC USAGE ====================

        /// <summary>
        /// Show a simple notification
        /// </summary>
        public static void BasicExamples()
        {
            // Info notification
            NotificationHelper.ShowInfo("System Update", "A new update is available", 5000);

            // Success notification
            NotificationHelper.ShowSuccess("Settings Saved", "Your preferences have been updated", 5000);

            // Warning notification
            NotificationHelper.ShowWarning("Low Disk Space", "Your disk space is running low", 5000);

            // Error notification
            NotificationHelper.ShowError("Connection Failed", "Unable to connect to the server", 5000);

            // Longer display time
            NotificationHelper.ShowInfo("Important Message", "This notification stays longer", 10000);

            // Duration of zero
            NotificationHelper.ShowWarning("Action Required", "Please review and confirm", 0);
        }

        // ==================== CREATE TOAST BY TYPE NAME ====================

        /// <summary>
        /// Show notifications by passing the type as a string
        /// </summary>
        public static void CreateToastExamples()
        {
            NotificationHelper.CreateToast("Operation Complete", "Files synchronized successfully", "success", 5000);
            NotificationHelper.CreateToast("Update Failed", "Could not install update", "error", 7000);
            // Uses "warn" rather than "warning", so the accepted names are whatever CreateToast
            // maps.
            NotificationHelper.CreateToast("License Expiring", "Your license expires in 7 days", "warn", 8000);
            NotificationHelper.CreateToast("New Feature", "Check out our new dark web scanner", "info", 6000);
        }

        // ==================== REPLACING CEF ALERTS ====================

        /// <summary>
        /// Replace frmAlert.ShowAlert() calls with native notifications
        /// </summary>
        public static void MigrationExamples()
        {
            // Using NotificationHelper
            NotificationHelper.CreateToast("Protection Enabled", "Your device is protected", "success", 5000);

            // Native notification
            NotificationHelper.ShowAlert("Error", "Connection failed", "error");
        }

        // ==================== SHOWING MULTIPLE NOTIFICATIONS ====================

        /// <summary>
        /// Multiple notifications stack vertically with proper spacing
        /// </summary>
        public static void StackedNotifications()
        {
            // Sent back to back with no delay. Each call posts to the WPF dispatcher, so they are
            // shown in call order.
            NotificationHelper.ShowInfo("Scanning...", "Dark web scan started", 5000);
            NotificationHelper.ShowSuccess("Files Protected", "3 files secured", 5000);
            NotificationHelper.ShowWarning("Update Available", "Version 2.0 is ready", 5000);
            // The newest window is last in the active list, and repositioning places the last one
            // lowest. So this one ends up at the bottom and the first call ends up at the top.
            NotificationHelper.ShowInfo("Tip", "Enable auto-scan for better protection", 5000);

            // They appear stacked from bottom-right:
            // 4. Tip notification (bottom)
            // 3. Update Available notification
            // 2. Files Protected notification
            // 1. Scanning notification (top)
        }

        // ==================== ADVANCED: DOMAIN-SPECIFIC NOTIFICATIONS ====================

        /// <summary>
        /// Convenience methods for common PririRex scenarios
        /// </summary>
        public static void DomainSpecificExamples()
        {
            // Shield Protection
            NotificationHelper.ShowProtectionNotification(true);
            // Called straight after the true call, so both toasts appear together rather than one
            // replacing the other.
            NotificationHelper.ShowProtectionNotification(false);

            // Dark Web Scan Results
            NotificationHelper.ShowDarkWebScanResult(0);
            // Both counts are passed in turn, so each result path produces its own toast.
            NotificationHelper.ShowDarkWebScanResult(3);

            // Credential Leaks
            NotificationHelper.ShowCredentialLeakNotification("Your email was found in a data breach");

            // Generic alert
            NotificationHelper.ShowAlert("System Notification", "Your scan is complete", "success");
        }

        // ==================== CLOSING ALL NOTIFICATIONS ====================

        /// <summary>
        /// Close all active notifications (useful on app shutdown)
        /// </summary>
        public static void CloseAllExample()
        {
            // Does nothing if the manager's dispatcher was never started, that is, if no toast has
            // been shown yet.
            NotificationHelper.CloseAll();
        }

        // ==================== INTEGRATION WITH frmMain.cs ====================

        /// <summary>
        /// Integration example for frmMain.cs WinForms application
        /// </summary>
        public static void WinFormsIntegrationExample()
        {
        }

        // ==================== JAVASCRIPT BRIDGE FOR HTML ====================

        /// <summary>
        /// Example of how to call notifications from your page.html JavaScript
        /// </summary>
        public static void JavaScriptBridgeExample()
        {
        }

        // ==================== REPLACING EXISTING METHOD CALLS ====================

        /// <summary>
        /// Examples of how to replace existing notification calls
        /// </summary>
        public static void ReplacementExample()
        {
            // Sets the duration explicitly instead of relying on the helper's default.
            NotificationHelper.ShowError("Threat Blocked", "Malicious site detected", 5000);
        }
    }
}
