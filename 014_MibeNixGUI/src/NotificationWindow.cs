using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Threading;

namespace MibeNix.GUI
{
    /// <summary>
    /// One toast at the bottom right of the work area, built in code: a coloured bar, the message and
    /// its sub-message, and for a block alert the program, the rule and the support button. It closes
    /// itself after the given time (none when the time is zero or less) and raises NotificationClosed;
    /// NotificationManager places it and moves it with AnimateToPosition.
    /// </summary>
    public class NotificationWindow : Window
    {
        public enum NotificationType { Success, Error, Warning, Info, BlockAlert }

        /// <summary>
        /// What a block alert shows: the blocked program, the rule that blocked it, and a button that
        /// runs OnButtonClick, enabled only with PRO access (otherwise greyed, with a PRO badge).
        /// </summary>
        public class BlockAlertData
        {
            public string ProgramName { get; set; }
            public string RuleName { get; set; }
            public string ButtonText { get; set; }
            public Action OnButtonClick { get; set; }
            public bool ProAccess { get; set; }
        }

        public event EventHandler NotificationClosed;

        public NotificationWindow(string message, string subMessage, NotificationType type, int autoCloseDurationMs)
        {
            var text = new StackPanel { Margin = new Thickness(12) };
            text.Children.Add(new TextBlock { Text = message, FontWeight = FontWeights.Bold, FontSize = 14, TextTrimming = TextTrimming.CharacterEllipsis });
            text.Children.Add(new TextBlock { Text = subMessage, TextWrapping = TextWrapping.Wrap, Foreground = Brushes.DimGray });
            Build(type, text, 100, autoCloseDurationMs);
        }

        public NotificationWindow(BlockAlertData alertData, int autoCloseDurationMs)
        {
            var text = new StackPanel { Margin = new Thickness(12) };
            text.Children.Add(new TextBlock { Text = alertData.ProgramName + " blocked", FontWeight = FontWeights.Bold, FontSize = 14 });
            text.Children.Add(new TextBlock { Text = alertData.RuleName, Foreground = Brushes.DimGray });
            var row = new StackPanel { Orientation = Orientation.Horizontal, Margin = new Thickness(0, 8, 0, 0) };
            var button = new Button { Content = alertData.ButtonText, Padding = new Thickness(10, 2, 10, 2), IsEnabled = alertData.ProAccess };
            button.Click += (s, e) => { alertData.OnButtonClick?.Invoke(); Close(); };
            row.Children.Add(button);
            if (!alertData.ProAccess)
                row.Children.Add(new Border { Background = Brushes.Goldenrod, CornerRadius = new CornerRadius(3), Margin = new Thickness(8, 0, 0, 0), Padding = new Thickness(4, 0, 4, 0), Child = new TextBlock { Text = "PRO", Foreground = Brushes.White } });
            text.Children.Add(row);
            Build(NotificationType.BlockAlert, text, 130, autoCloseDurationMs);
        }

        void Build(NotificationType type, UIElement text, double height, int autoCloseDurationMs)
        {
            WindowStyle = WindowStyle.None;
            ResizeMode = ResizeMode.NoResize;
            ShowInTaskbar = false;
            ShowActivated = false;
            Topmost = true;
            Width = 360;
            Height = height;
            Left = SystemParameters.WorkArea.Right - Width - 20;
            Background = Brushes.White;
            BorderBrush = Brushes.LightGray;
            BorderThickness = new Thickness(1);

            var layout = new DockPanel();
            var bar = new Border { Width = 6, Background = new SolidColorBrush(Accent(type)) };
            DockPanel.SetDock(bar, Dock.Left);
            layout.Children.Add(bar);
            var close = new Button { Content = "✕", Width = 24, Height = 24, VerticalAlignment = VerticalAlignment.Top, Background = Brushes.Transparent, BorderThickness = new Thickness(0) };
            close.Click += (s, e) => Close();
            DockPanel.SetDock(close, Dock.Right);
            layout.Children.Add(close);
            layout.Children.Add(text);
            Content = layout;

            if (autoCloseDurationMs > 0)
            {
                var timer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(autoCloseDurationMs) };
                timer.Tick += (s, e) => { timer.Stop(); Close(); };
                Loaded += (s, e) => timer.Start();
            }
            Closed += (s, e) => NotificationClosed?.Invoke(this, EventArgs.Empty);
        }

        static Color Accent(NotificationType type)
        {
            switch (type)
            {
                case NotificationType.Success: return Color.FromRgb(0x2E, 0x7D, 0x32);
                case NotificationType.Error:
                case NotificationType.BlockAlert: return Color.FromRgb(0xD3, 0x2F, 0x2F);
                case NotificationType.Warning: return Color.FromRgb(0xF9, 0xA8, 0x25);
                default: return Color.FromRgb(0x19, 0x76, 0xD2);
            }
        }

        /// <summary>Slides the window to a new top edge.</summary>
        public void AnimateToPosition(double targetY)
        {
            BeginAnimation(TopProperty, new DoubleAnimation(Top, targetY, TimeSpan.FromMilliseconds(250)) { EasingFunction = new QuadraticEase() });
        }
    }
}
