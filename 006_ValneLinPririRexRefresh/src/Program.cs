/*
 * Ends the first running process named pririrex.service and logs the outcome through clog, writing
 * either a success line or the message of any caught exception.
 */
using ValneLin.PririRex.Refresh.RefreshHandle;
using System;
using System.Diagnostics;
using ValneLin.PririRex.Common.logfunctions;

namespace ValneLin.PririRex.Refresh
{
    static class Program
    {
        /// <summary>
        /// 应用程序的主入口点。
        /// </summary>
        static void Main(string[] args)
        {
            try
            {
                Process[] processes = Process.GetProcessesByName("pririrex.service");
                // Only the first match is ended; with no match the array is empty, so indexing
                // throws and the catch logs it.
                processes[0].Kill();
                clog.Log_Write("Refresh Success");
            }
            catch (Exception ex)
            {
                clog.Log_Err(ex.Message);
            }

        }
      
    }
}
