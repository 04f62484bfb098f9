using System;
using System.Windows;

namespace InstallerApp
{
    /// <summary>
    /// The installer's start. MainWindow reads the command line itself: in silent mode it keeps
    /// itself hidden and runs the installation from the dispatcher, so it is shown only otherwise.
    /// </summary>
    public class App : Application
    {
        [STAThread]
        public static void Main()
        {
            var app = new App();
            var window = new MainWindow();
            if (window.Visibility != Visibility.Hidden) window.Show();
            app.Run();
        }
    }
}
