using System;
using System.Windows.Forms;
using MibeNix.GUI.Classes;

namespace MibeNix.GUI
{
    /// <summary>
    /// Example integration code for showing native notifications in frmMain.cs
    /// Add these examples where appropriate in your existing frmMain.cs
    /// </summary>
    public class frmMainIntegrationExample
    {
        // ==================== SHIELD PROTECTION NOTIFICATIONS ====================

        /// <summary>
        /// Example: Show notification when shields are enabled
        /// </summary>
        private void ShieldsToggleWithNotification()
        {
            // The 5000 ms duration matches the manager's default. The error and warning examples
            // below pass longer values so they stay on screen longer.
            NotificationHelper.ShowSuccess("Protection Enabled", 
                "Your device is now protected against threats", 
                5000);
        }

        /// <summary>
        /// Example: Show notification when a threat is detected
        /// </summary>
        private void OnThreatDetectedWithNotification(string threatType, string details)
        {
            // The title is built by plain concatenation, so a null threatType gives the title "
            // Blocked".
            NotificationHelper.ShowError(threatType + " Blocked", 
                details, 
                8000); // Show longer for important alerts
        }

        /// <summary>
        /// Example: Show notification when dark web scan completes
        /// </summary>
        private void OnDarkWebScanCompleteWithNotification(int breachCount, string scanType)
        {
            // Zero breaches, and any negative count, take the success branch.
            if (breachCount > 0)
            {
                NotificationHelper.ShowWarning("Dark Web Scan Complete", 
                    $"Found {breachCount} potential breach(es) for {scanType}. Click to view details.", 
                    10000);
            }
            else
            {
                NotificationHelper.ShowSuccess("Dark Web Scan Complete", 
                    $"No breaches detected for {scanType}. Your data appears safe.", 
                    5000);
            }
        }

        /// <summary>
        /// Example: Show notification on application start
        /// </summary>
        private void OnApplicationStartWithNotification()
        {
            // Four seconds is shorter than the usual 5000 ms, since this only confirms the
            // start-up state.
            NotificationHelper.ShowSuccess("PririRex Protection Active", 
                "Your device is protected", 
                4000);
        }

        /// <summary>
        /// Example: Show notification when update is available
        /// </summary>
        private void OnUpdateAvailableWithNotification(string version)
        {
            NotificationHelper.ShowInfo("Update Available", 
                $"Version {version} is ready to install. Click to update now.", 
                10000);
        }

        /// <summary>
        /// Example: Show notification when license is expiring
        /// </summary>
        private void OnLicenseExpiringWithNotification(int daysRemaining)
        {
            // Checked first so that 7 days or fewer get the warning. From 8 to 30 days the info
            // toast is shown, and above 30 nothing is shown at all.
            if (daysRemaining <= 7)
            {
                NotificationHelper.ShowWarning("License Expiring Soon", 
                    $"Your license expires in {daysRemaining} day(s). Renew now to avoid service interruption.", 
                    8000);
            }
            else if (daysRemaining <= 30)
            {
                NotificationHelper.ShowInfo("License Renewal", 
                    $"Your license expires in {daysRemaining} days. Consider renewing soon.", 
                    6000);
            }
        }

        // ==================== REPLACING SHOWALERT ====================

        /// <summary>
        /// Example: Replace your ShowAlert method with native notifications
        /// </summary>
        private void ShowAlertReplacement(string message, string details, string type)
        {
            // The type string is handed on unchanged, so the caller's values must match whatever
            // names CreateToast recognises.
            NotificationHelper.CreateToast(message, details, type, 5000);
        }

        /// <summary>
        /// Example: Replace notification iframes with native notifications
        /// </summary>
        private void OnConnectionStatusChangedWithNotification(bool isConnected)
        {
            if (isConnected)
            {
                NotificationHelper.ShowSuccess("Connected", 
                    "Successfully connected to PririRex servers", 
                    3000);
            }
            else
            {
                // Keeps the 5000 ms default, so this toast closes on its own while retrying goes
                // on elsewhere.
                NotificationHelper.ShowError("Connection Lost", 
                    "Unable to reach PririRex servers. Retrying...", 
                    5000);
            }
        }

        // ==================== EXAMPLE USAGE IN EXISTING METHODS ====================

        /// <summary>
        /// Example: Add notification to existing vulnerability check
        /// </summary>
        private void OnPasswordVulnerabilityDetectedWithNotification(int vulnerableCount)
        {
            // In your existing code where you check password vulnerabilities:
            if (vulnerableCount > 0)
            {
                // Only a positive count raises a toast. Zero or negative counts stay silent.
                NotificationHelper.ShowWarning("Weak Passwords Detected", 
                    $"Found {vulnerableCount} vulnerable password(s). Update them for better security.", 
                    8000);
            }
        }

        /// <summary>
        /// Example: Test notification button (add to your UI)
        /// </summary>
        private void btnTestNotification_Click(object sender, EventArgs e)
        {
            // Goes through NotificationHelper, so it takes the same queue and five-window limit as
            // every other toast.
            NotificationHelper.ShowInfo("Test Notification", 
                "This is a test of the native WPF notification system", 
                5000);
        }

        /// <summary>
        /// Example: Show different notification types in sequence
        /// </summary>
        private void ShowMultipleNotifications()
        {
            // These will stack vertically at bottom-right
            NotificationHelper.ShowInfo("Scan Started", "Performing system scan...", 5000);
            // Blocks the calling thread for half a second between calls, so on the UI thread the
            // form stops responding for about 1.5 seconds in total across the three waits.
            System.Threading.Tasks.Task.Delay(500).Wait();
            
            NotificationHelper.ShowSuccess("3 Threats Blocked", "Malicious websites prevented", 5000);
            System.Threading.Tasks.Task.Delay(500).Wait();
            
            NotificationHelper.ShowWarning("Update Available", "New version ready to install", 5000);
            System.Threading.Tasks.Task.Delay(500).Wait();
            
            NotificationHelper.ShowInfo("Tip", "Enable auto-scan for continuous protection", 5000);
        }

        /// <summary>
        /// Example: Register notification bridge in frmMain initialization
        /// </summary>
        private void RegisterNotificationBridge()
        {
        }

        /// <summary>
        /// Example: Close all notifications when form closes
        /// </summary>
        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Clean up notifications before closing
            NotificationHelper.CloseAll();
        }

        // ==================== JAVASCRIPT BRIDGE CLASS ====================

        /// <summary>
        /// Use this class if you need to enable notifications from the HTML UI
        /// </summary>
        public class NotificationJavaScriptBridge
        {
            /// <summary>
            /// Called from JavaScript: window.notificationManager.ShowNotification('message', 'subMessage', 'success')
            /// </summary>
            public void ShowNotification(string message, string subMessage, string type)
            {
                // No duration is passed here, so the helper's own default applies. The bridge
                // methods below do the same.
                NotificationHelper.CreateToast(message, subMessage, type);
            }

            /// <summary>
            /// Called from JavaScript: window.notificationManager.ShowSuccess('message', 'subMessage')
            /// </summary>
            public void ShowSuccess(string message, string subMessage)
            {
                NotificationHelper.ShowSuccess(message, subMessage);
            }

            /// <summary>
            /// Called from JavaScript: window.notificationManager.ShowError('message', 'subMessage')
            /// </summary>
            public void ShowError(string message, string subMessage)
            {
                NotificationHelper.ShowError(message, subMessage);
            }

            /// <summary>
            /// Called from JavaScript: window.notificationManager.ShowWarning('message', 'subMessage')
            /// </summary>
            public void ShowWarning(string message, string subMessage)
            {
                NotificationHelper.ShowWarning(message, subMessage);
            }

            /// <summary>
            /// Called from JavaScript: window.notificationManager.ShowInfo('message', 'subMessage')
            /// </summary>
            public void ShowInfo(string message, string subMessage)
            {
                NotificationHelper.ShowInfo(message, subMessage);
            }
        }
    }
}
