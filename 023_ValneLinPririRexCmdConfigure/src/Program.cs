using System;
using System.Diagnostics;
using System.IO;
using System.Security;

using ValneLin.PririRex.Common.logfunctions;
using ValneLin.PririRex.Common.webfunctions;
using ValneLin.PririRex.Common.DeviceIDFunctions;

namespace ValneLin.PririRex.CmdConfigure
{
    /// <summary>
    /// Silently registers the device with an email ID and then runs the pririrex installer.
    /// </summary>
    static class Program
    {
        
        static void Main(string[] args)
        {
            bool bypass = false;
        
            // Take in any arguments and see if they wish to override
            foreach(string arg in args)
            {
                // Any argument with "bypass" sets the flag, wherever it stands. Contains also
                // matches longer words that include "bypass".
                if(arg.Contains("bypass"))
                {
                    bypass = true;

                }

            }
            // EMAIL ADDRESS MUST BE SET!
            string emailAdd = CheckEmailFromFile();

            // if the email address was not set in this file then we return a reason why.
            if(emailAdd != null)
            {
                try
                {
                    // Any exception from registration or the retry ends here, so the process never
                    // exits with an unhandled error.
                    SilentConfigure(emailAdd, bypass);
                }
                catch (Exception e)
                {
                    // There was an issue with silent configure
                    // log the issue and show it to the user
                    clog.Log_Err("Failed to launch Silent Install.");
                    Console.WriteLine("Failed to launch Silent Install.");
                    Console.WriteLine(e.Message);
                }
                
            }
            


        }

        private static string CheckEmailFromFile()
        {
            try
            {
                // Check for existance of "email.txt" file. Return the content. If it doesn't exist return NULL
                string fullPath = Environment.GetFolderPath(Environment.SpecialFolder.Windows) + "\\Temp\\email.txt";

                if (File.Exists(fullPath))
                {
                    // Trimmed, so a trailing newline does not stay in the address. An empty file
                    // gives an empty string, not null, and registration still runs.
                    return File.ReadAllText(fullPath).Trim();
                }
                else
                {
                    // Missing file which contains our email_username which we need to register.
                    clog.Log_Write("Email.txt file does not exist.");
                    Console.WriteLine("Email.txt file does not exist.");
                    // Returning null makes Main skip registration, and the process still exits
                    // normally.
                    return null;
                }

                
            }
            catch(Exception e)
            {
                // Logging of exception
                clog.Log_Err("Error reading email file: " +  e.Message);
                Console.WriteLine("Error reading email file: " + e.Message);
                return null;
            }
        }

        private static void SilentConfigure(string email, bool bypass)
        {
            // Register with the API
            string deviceId = cDeviceID.ReadDeviceID();
            string registerResult = httpWebRequest.getRESTApi(deviceId, "register", email,"","");

            // The conflict is recognised only by this text in the service response.
            if (registerResult.Contains("Device already exists"))
            {

                // device already exists
                if (bypass)
                {
                    clog.Log_Write("SilentConfigure: Will configure with old type of device_id as there seems to be a conflict.");
                    // This overwrites the first result, so the check below applies to the retry
                    // alone. If the retry also conflicts, it falls through to the failure branch.
                    registerResult = httpWebRequest.getRESTApi(cDeviceID.OLD_GenerateDeviceID(), "register", email, "", "");
                } else
                {
                    Console.WriteLine("Device already exists.");
 
                    // Without bypass a conflict stops here, before the installer and without a log
                    // entry.
                    return;
                }
                
                 

            }
            // Success is recognised only by "blocklist" appearing in the response.
            if (registerResult.Contains("blocklist"))
            {

                try
                {
                    // successful
                    // Call installer next
                    Process.Start(AppDomain.CurrentDomain.BaseDirectory + @"pririrex.installer.exe");

                    // Log registration success
                    clog.Log_Write("SilentConfigure: Device Succesfully Registered");
                    Console.WriteLine("success");

                }
                catch(Exception ex)
                {
                    clog.Log_Err("Error while trying to run the installer from silent configure tool, please run manually");
                    clog.Log_Err("SilentConfigure: " + ex.Message);
                    Console.WriteLine("Error running pririrex.installer.exe after configuring. Run Manually.");
                    Console.WriteLine(ex.Message);
                }

            }
            else
            {
                // The raw service response is logged and printed as the reason.
                clog.Log_Err("SilentConfigure: " + registerResult);
                Console.WriteLine("Failed to configure: " + registerResult);
                        
            }

            
        }

    }


}
