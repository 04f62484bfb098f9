using System;
using System.IO;
using MibeNix.Handles;

namespace MibeNix.Service
{
    /// <summary>
    /// Probes whether PririRex.exe is locked before any library assembly loads, then loads the
    /// libraries. Every probe outcome is swallowed, so loading always proceeds.
    /// </summary>
    class Handles
    {
        public static void CreateHandles()
        {

            var baseDir = AppContext.BaseDirectory;
            var target = Path.Combine(baseDir, "PririRex.exe");

            //  Detect locks BEFORE loading any assemblies (if the assembly is loaded, we can't replace it!):
            //    - ERROR_SHARING_VIOLATION = 32, ERROR_LOCK_VIOLATION = 33
            try
            {
                // Opening with FileShare.None fails with IOException if any other handle has the
                // file open.
                using (var fs = File.Open(target, FileMode.Open, FileAccess.Read, FileShare.None)) { /* simple existence/lock probe */ }
            }
            catch (FileNotFoundException)
            {
                // not running; nothing to skip
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (IOException)
            {
                // <-- will be IOException with HResult 0x80070020 (sharing violation) or 0x80070021 (lock violation)
            }

            // Load lib handles AFTER replacements
            CipherHandle.CipherLib();
            CommonHandle.CommonLib();
            CustomHandle.CustomLib();
            DataHandle.DataLib();
            DebugHandle.DebugConsole();
            HttpHandle.httpLib();
            LogHandle.LogManager();
            SessionHandle.SessionManager();
        }
    }
}
