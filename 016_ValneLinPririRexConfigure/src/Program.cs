/*
 * Starts the Windows Forms application by enabling visual styles and GDI text rendering before any
 * form is created, then runs frmStart as the main form until it closes.
 */
using System;
using System.Windows.Forms;
using Newtonsoft.Json;
using System.Security.Cryptography;
using System.Management;
using System.Security.Principal;


namespace ValneLin.PririRex.Configure
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new ValneLin.PririRex.Configure.frmStart());
        }
    }
}
