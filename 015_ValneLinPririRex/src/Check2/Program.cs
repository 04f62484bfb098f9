/*
 * Keeps two service processes running and checks that the module is installed. For
 * pririrex.service and pririrex.dns, if the first thread of the first match is waiting because it
 * is suspended, the whole process is resumed through ClassProc. The module's service entry is then
 * read from the registry. Unless it is set to start automatically in its own process, the
 * installer in this program's folder is launched.
 */
using ValneLin.PririRex.Common;
using System;
using System.Diagnostics;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;


namespace ValneLin.PririRex.Check2
{
    static class Program
    {
        static void Main(string[] args)
        {
            try
            {

                try
                {
                    // When no process matches, indexing [0] throws and the empty catch below moves
                    // on to the next check.
                    var processesByName = Process.GetProcessesByName("pririrex.service");



                    if (processesByName != null)
                    {

                        var suspended = processesByName[0].Threads[0].ThreadState == System.Diagnostics.ThreadState.Wait;
                        if (suspended)
                        {


                            var waitReason = processesByName[0].Threads[0].WaitReason;
                            if (waitReason == ThreadWaitReason.Suspended)
                            {

                                ValneLin.PririRex.Check.ClassProc.ResumeProcess(processesByName[0].Id);

                            }
                        }
                    }
                }
                catch
                {

                }



                try
                {


                    var processesByName = Process.GetProcessesByName("pririrex.dns");
                    if (processesByName != null)
                    {

                        var suspended = processesByName[0].Threads[0].ThreadState == System.Diagnostics.ThreadState.Wait;
                        if (suspended)
                        {


                            var waitReason = processesByName[0].Threads[0].WaitReason;
                            if (waitReason == ThreadWaitReason.Suspended)
                            {

                                ValneLin.PririRex.Check.ClassProc.ResumeProcess(processesByName[0].Id);

                            }
                        }
                    }
                }
                catch
                {

                }



                // OpenSubKey returns null when the key is absent, so the GetValue call throws
                // NullReferenceException. The same happens when Start or Type is missing and null
                // is cast to int.
                var key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\\CurrentControlSet\\Services\\ValneLin PririRex Module");

                var start = (int)key.GetValue("Start");




                var type = (int)key.GetValue("Type");



                // Start 2 means automatic start and Type 16 means a service in its own process;
                // only that pair counts as installed.
                if (start == 2 && type == 16)
                {
                    return;
                }

                Console.WriteLine("Starting Installer...");
                Console.WriteLine(AppDomain.CurrentDomain.BaseDirectory + "pririrex.installer.exe");
                Process.Start(AppDomain.CurrentDomain.BaseDirectory + "pririrex.installer.exe");
                Console.WriteLine("Installer Started...");
            }
            catch (Exception ex)
            {
                // A null reference here means the service entry or its values are missing, so the
                // installer is started; any other exception is only logged.
                if (ex.GetType().ToString() == "System.NullReferenceException")
                {
                    Process.Start(AppDomain.CurrentDomain.BaseDirectory + "pririrex.installer.exe");
                    return;
                }
                Common.logfunctions.clog.Log_Err("pririrex.check: Failed to get Service registy path " + ex.GetBaseException().Message + "(" + ex.GetBaseException().StackTrace + ")");
            }
        }

     

    }

}
