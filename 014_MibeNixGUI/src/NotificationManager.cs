using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Threading;

namespace MibeNix.GUI
{
    /// <summary>
    /// Global notification manager singleton for showing native WPF notifications from winforms applications.
    /// Supports multiple simultaneous notifications with automatic positioning and queueing.
    /// </summary>
    public class NotificationManager
    {
        /// <summary>
        /// Created lazily under lockObject. The same lock also guards creation of the dispatcher.
        /// </summary>
        private static NotificationManager instance;
        private static readonly object lockObject = new object();
        
        private readonly List<NotificationWindow> activeNotifications;
        private readonly Queue<NotificationQueueItem> notificationQueue;
        private Dispatcher wpfDispatcher;
        private Thread wpfThread;
        private bool isInitialized;
        /// <summary>
        /// At most this many windows are on screen. Any further ones wait in notificationQueue
        /// until a window closes.
        /// </summary>
        private readonly int maxVisibleNotifications = 5;
        private readonly int notificationSpacing = 10;

        // Private constructor for singleton
        private NotificationManager()
        {
            activeNotifications = new List<NotificationWindow>();
            notificationQueue = new Queue<NotificationQueueItem>();
        }

        /// <summary>
        /// Get the singleton instance of NotificationManager
        /// </summary>
        public static NotificationManager Instance
        {
            get
            {
                lock (lockObject)
                {
                    if (instance == null)
                    {
                        instance = new NotificationManager();
                    }

                    return instance;
                }
            }
        }

        /// <summary>
        /// Initialize the WPF dispatcher on a dedicated thread
        /// </summary>
        private void EnsureWpfDispatcher()
        {
            // Unlocked fast path. After initialisation, calls skip the lock completely.
            if (isInitialized && wpfDispatcher != null)
                return;

            lock (lockObject)
            {
                // Checked again inside the lock, so two threads racing on the first call start
                // only one WPF thread.
                if (isInitialized && wpfDispatcher != null)
                    return;

                // If the current thread already has a WPF Application (e.g., WPF host UI thread),
                // bind to that dispatcher directly so notifications are dispatched on the real UI thread.
                if (Application.Current != null)
                {
                    // Reuses the host WPF application's dispatcher, so that isInitialized is set
                    // and no extra thread or Application is created.
                    wpfDispatcher = Application.Current.Dispatcher;
                    isInitialized = true;
                    return;
                }

                // Fallback: run a dedicated STA WPF thread for notifications when used in winforms/console scenarios.
                var resetEvent = new ManualResetEvent(false);
                Exception threadException = null;

                wpfThread = new Thread(() =>
                {
                    try
                    {
                        // The lambda fails early, and signals the waiter, if the apartment was not
                        // set to STA before Start.
                        if (Thread.CurrentThread.GetApartmentState() != ApartmentState.STA)
                        {
                            threadException = new InvalidOperationException("Thread must be STA");
                            resetEvent.Set();
                            return;
                        }

                        // OnExplicitShutdown keeps the loop running after the last toast window
                        // closes. Otherwise WPF would end the app once no windows remain.
                        var app = new Application
                        {
                            ShutdownMode = ShutdownMode.OnExplicitShutdown
                        };
                        // Published before Set so that the waiting thread sees a non-null
                        // dispatcher once it wakes.
                        wpfDispatcher = Dispatcher.CurrentDispatcher;
                        resetEvent.Set();

                        // Run the WPF message loop
                        Dispatcher.Run();
                    }
                    catch (Exception ex)
                    {
                        threadException = ex;
                        resetEvent.Set();
                    }
                });

                wpfThread.SetApartmentState(ApartmentState.STA);
                // A background thread, so this loop never keeps the process alive after the main
                // thread exits.
                wpfThread.IsBackground = true;
                wpfThread.Name = "WPF Notification Thread";
                wpfThread.Start();

                // Wait for dispatcher to be initialized
                resetEvent.WaitOne(TimeSpan.FromSeconds(5));

                // The wait is limited to 5 seconds. A thread error surfaces here, and otherwise a
                // missing dispatcher means a timeout.
                if (threadException != null)
                    throw new InvalidOperationException("Failed to initialize WPF dispatcher", threadException);

                if (wpfDispatcher == null)
                    throw new InvalidOperationException("WPF dispatcher initialization timeout");

                isInitialized = true;
            }
        }

        /// <summary>
        /// Show a notification with specified type and auto-close duration
        /// </summary>
        public void ShowNotification(string message, string subMessage, NotificationWindow.NotificationType type, int autoCloseDurationMs = 5000)
        {
            try
            {
                EnsureWpfDispatcher();

                // Every exception from EnsureWpfDispatcher is swallowed below, so a failed start
                // only means no toast is shown.
                if (wpfDispatcher == null)
                    return;

                // Invoke on WPF thread
                if (wpfDispatcher.CheckAccess())
                {
                    ShowNotificationInternal(message, subMessage, type, autoCloseDurationMs);
                }
                else
                {
                    // Posted asynchronously, so the caller returns before the window exists. All
                    // list and queue state is touched only on the dispatcher thread.
                    wpfDispatcher.BeginInvoke(new Action(() =>
                    {
                        ShowNotificationInternal(message, subMessage, type, autoCloseDurationMs);
                    }));
                }
            }
            catch (Exception)
            {
                // Silently ignore notification errors to prevent application disruption
            }
        }

        /// <summary>
        /// Internal method to show notification on WPF thread
        /// </summary>
        private void ShowNotificationInternal(string message, string subMessage, NotificationWindow.NotificationType type, int autoCloseDurationMs)
        {
            // Overflow items keep their duration. The timer only starts once the item is dequeued
            // and shown.
            if (activeNotifications.Count >= maxVisibleNotifications)
            {
                // Queue the notification until space is available
                notificationQueue.Enqueue(new NotificationQueueItem
                {
                    Message = message,
                    SubMessage = subMessage,
                    Type = type,
                    AutoCloseDuration = autoCloseDurationMs
                });
                return;
            }

            var notification = new NotificationWindow(message, subMessage, type, autoCloseDurationMs);
            // Subscribed before Show so that a window closing straight away still frees its slot.
            notification.NotificationClosed += Notification_Closed;

            activeNotifications.Add(notification);
            // Called before Show. The new window is not yet loaded, so its Top is set directly
            // instead of animated.
            RepositionNotifications();

            notification.Show();
        }

        /// <summary>
        /// Show a success notification
        /// </summary>
        public void ShowSuccess(string message, string subMessage = "", int autoCloseDurationMs = 5000)
        {
            ShowNotification(message, subMessage, NotificationWindow.NotificationType.Success, autoCloseDurationMs);
        }

        /// <summary>
        /// Show an error notification
        /// </summary>
        public void ShowError(string message, string subMessage = "", int autoCloseDurationMs = 5000)
        {
            ShowNotification(message, subMessage, NotificationWindow.NotificationType.Error, autoCloseDurationMs);
        }

        /// <summary>
        /// Show a warning notification
        /// </summary>
        public void ShowWarning(string message, string subMessage = "", int autoCloseDurationMs = 5000)
        {
            ShowNotification(message, subMessage, NotificationWindow.NotificationType.Warning, autoCloseDurationMs);
        }

        /// <summary>
        /// Show an info notification
        /// </summary>
        public void ShowInfo(string message, string subMessage = "", int autoCloseDurationMs = 5000)
        {
            ShowNotification(message, subMessage, NotificationWindow.NotificationType.Info, autoCloseDurationMs);
        }

        /// <summary>
        /// Show a block alert notification for firewall/security events
        /// </summary>
        public void ShowBlockAlert(NotificationWindow.BlockAlertData alertData, int autoCloseDurationMs = 8000)
        {
            try
            {
                EnsureWpfDispatcher();

                if (wpfDispatcher == null)
                    return;

                if (wpfDispatcher.CheckAccess())
                {
                    ShowBlockAlertInternal(alertData, autoCloseDurationMs);
                }
                else
                {
                    wpfDispatcher.BeginInvoke(new Action(() =>
                    {
                        ShowBlockAlertInternal(alertData, autoCloseDurationMs);
                    }));
                }
            }
            catch (Exception)
            {
                // Silently ignore notification errors to prevent application disruption
            }
        }

        /// <summary>
        /// Internal method to show block alert notification on WPF thread
        /// </summary>
        private void ShowBlockAlertInternal(NotificationWindow.BlockAlertData alertData, int autoCloseDurationMs)
        {
            // Shares the same slot count and queue with ordinary notifications. ProgramName and
            // RuleName are copied only for uniformity, since BlockAlertData drives the replay.
            if (activeNotifications.Count >= maxVisibleNotifications)
            {
                // Queue the notification until space is available
                notificationQueue.Enqueue(new NotificationQueueItem
                {
                    Message = alertData.ProgramName,
                    SubMessage = alertData.RuleName,
                    Type = NotificationWindow.NotificationType.BlockAlert,
                    AutoCloseDuration = autoCloseDurationMs,
                    BlockAlertData = alertData
                });
                return;
            }

            var notification = new NotificationWindow(alertData, autoCloseDurationMs);
            notification.NotificationClosed += Notification_Closed;

            activeNotifications.Add(notification);
            RepositionNotifications();

            notification.Show();
        }

        /// <summary>
        /// Handle notification closed event
        /// </summary>
        private void Notification_Closed(object sender, EventArgs e)
        {
            var notification = sender as NotificationWindow;
            if (notification != null)
            {
                // Unsubscribed so that a second close event from the same window cannot reposition
                // the stack or dequeue again.
                notification.NotificationClosed -= Notification_Closed;

                if (activeNotifications.Contains(notification))
                {
                    activeNotifications.Remove(notification);
                }

                RepositionNotifications();
                // Reposition runs first, so the remaining windows move down before a queued item
                // is added at the bottom.
                ProcessQueue();
            }
        }

        /// <summary>
        /// Process queued notifications when space becomes available
        /// </summary>
        private void ProcessQueue()
        {
            // Only one item is dequeued per close, matching the one slot that was freed.
            if (notificationQueue.Count > 0 && activeNotifications.Count < maxVisibleNotifications)
            {
                var nextItem = notificationQueue.Dequeue();
                
                // Queued block alerts are recognised by BlockAlertData being non-null, not by
                // Type.
                if (nextItem.BlockAlertData != null)
                {
                    ShowBlockAlertInternal(nextItem.BlockAlertData, nextItem.AutoCloseDuration);
                }
                else
                {
                    ShowNotificationInternal(nextItem.Message, nextItem.SubMessage, nextItem.Type, nextItem.AutoCloseDuration);
                }
            }
        }

        /// <summary>
        /// Reposition all active notifications from bottom-right upward with spacing
        /// </summary>
        private void RepositionNotifications()
        {
            if (activeNotifications.Count == 0)
                return;

            // Get screen dimensions
            var screenArea = SystemParameters.WorkArea;
            // Example: with a work-area bottom of 1040 and 100-pixel windows, the newest window's
            // top is 920, the next is 810, then 700.
            double currentBottomY = screenArea.Bottom - 20; // 20px margin from bottom

            // Walks from the newest entry to the oldest, so the latest toast sits lowest and the
            // older ones are pushed upward.
            for (int i = activeNotifications.Count - 1; i >= 0; i--)
            {
                var notification = activeNotifications[i];
                double targetY = currentBottomY - notification.Height;

                // Animate reposition if notification is already loaded, otherwise set immediately
                if (notification.IsLoaded)
                {
                    notification.AnimateToPosition(targetY);
                }
                else
                {
                    notification.Top = targetY;
                }

                // Each step moves up by the window height plus notificationSpacing, which is 10
                // pixels.
                currentBottomY = targetY - notificationSpacing;
            }
        }

        /// <summary>
        /// Close all active notifications
        /// </summary>
        public void CloseAll()
        {
            try
            {
                // No dispatcher means nothing has ever been shown, so there is nothing to close.
                if (wpfDispatcher == null || !isInitialized)
                    return;

                if (wpfDispatcher.CheckAccess())
                {
                    CloseAllInternal();
                }
                else
                {
                    wpfDispatcher.BeginInvoke(new Action(CloseAllInternal));
                }
            }
            catch (Exception)
            {
                // Silently ignore notification errors to prevent application disruption
            }
        }

        /// <summary>
        /// Internal method to close all notifications on WPF thread
        /// </summary>
        private void CloseAllInternal()
        {
            // Emptied first, so closing the windows does not let queued items take their place.
            notificationQueue.Clear();
            // Iterates over a copy because closing a window raises NotificationClosed, which
            // removes it from activeNotifications during the loop.
            foreach (var notification in activeNotifications.ToList())
            {
                try
                {
                    notification.Close();
                }
                catch { }
            }

            activeNotifications.Clear();
        }

        /// <summary>
        /// Shutdown the notification manager and stop WPF thread
        /// </summary>
        public void Shutdown()
        {
            try
            {
                // CloseAll may only post its work. InvokeShutdown then processes it before the
                // dispatcher stops.
                CloseAll();

                // Only the manager's own WPF thread is stopped; a host WPF application's dispatcher
                // (wpfThread is then null) is left running.
                if (wpfDispatcher != null && isInitialized && wpfThread != null)
                {
                    wpfDispatcher.InvokeShutdown();
                }
            }
            catch { }
        }

        /// <summary>
        /// Notification queue item for managing overflow
        /// </summary>
        private class NotificationQueueItem
        {
            public string Message { get; set; }
            public string SubMessage { get; set; }
            public NotificationWindow.NotificationType Type { get; set; }
            public int AutoCloseDuration { get; set; }
            public NotificationWindow.BlockAlertData BlockAlertData { get; set; }
        }
    }
}
