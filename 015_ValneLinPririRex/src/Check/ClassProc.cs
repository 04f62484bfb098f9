/*
 * Resumes every thread of a process given by id. ResumeProcess opens each thread with
 * suspend/resume rights only, resumes it until its suspend count reaches zero and closes the
 * handle; threads that cannot be opened are skipped.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace ValneLin.PririRex.Check
{
    class ClassProc
    {
        [Flags]
        public enum ThreadAccess : int
        {
            TERMINATE = (0x0001),
            SUSPEND_RESUME = (0x0002),
            GET_CONTEXT = (0x0008),
            SET_CONTEXT = (0x0010),
            SET_INFORMATION = (0x0020),
            QUERY_INFORMATION = (0x0040),
            SET_THREAD_TOKEN = (0x0080),
            IMPERSONATE = (0x0100),
            DIRECT_IMPERSONATION = (0x0200)
        }
        [DllImport("kernel32.dll")]
        static extern IntPtr OpenThread(ThreadAccess dwDesiredAccess, bool bInheritHandle, uint dwThreadId);

        [DllImport("kernel32.dll")]
        static extern int ResumeThread(IntPtr hThread);

        [DllImport("kernel32", CharSet = CharSet.Auto, SetLastError = true)]
        static extern bool CloseHandle(IntPtr handle);

        public static void ResumeProcess(int pid)
        {
            using var process = Process.GetProcessById(pid);

            // An empty process name means there is nothing to resume, so the method returns.
            if (process.ProcessName == string.Empty)
                return;
            foreach (ProcessThread thread in process.Threads)
            {


                IntPtr threadHandle = OpenThread(ThreadAccess.SUSPEND_RESUME, false, (uint)thread.Id);

                if (threadHandle == IntPtr.Zero)
                {
                    continue;
                }

                // ResumeThread returns the suspend count from before the call, so a thread
                // suspended twice yields 2, 1, then 0 over three calls; a failure returns -1,
                // which also ends the loop.
                var suspendCount = 0;
                do
                {
                    suspendCount = ResumeThread(threadHandle);
                } while (suspendCount > 0);

                CloseHandle(threadHandle);
            }
        }
    }
}
