/*
 * Reads another process's command line. It opens the process with query and memory-read rights,
 * then calls NtQueryInformationProcess with class 60, which writes a UNICODE_STRING header plus
 * its text into a local 8 KB buffer. The text is decoded as UTF-16. It returns null on any failure
 * and an empty string when the command line is empty.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;

namespace MibeNix.Service{
    
    internal static class NativeCommandLine
    {
        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern IntPtr OpenProcess(ProcessAccessFlags dwDesiredAccess, bool bInheritHandle, int dwProcessId);

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool ReadProcessMemory(IntPtr hProcess, IntPtr lpBaseAddress, [Out] byte[] lpBuffer, int dwSize, out IntPtr lpNumberOfBytesRead);

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool CloseHandle(IntPtr hObject);

        [DllImport("ntdll.dll")]
        private static extern int NtQueryInformationProcess(IntPtr ProcessHandle, int ProcessInformationClass, IntPtr ProcessInformation, int ProcessInformationLength, out int ReturnLength);

        /// <summary>
        /// VMRead and VirtualMemoryRead share one value, so either name yields the same access
        /// mask.
        /// </summary>
        [Flags]
        private enum ProcessAccessFlags : uint
        {
            QueryInformation = 0x00000400,
            VMRead = 0x00000010,
            VirtualMemoryRead = 0x00000010
        }

        /// <summary>
        /// The layout mirrors the native UNICODE_STRING; Length counts bytes, not characters, and
        /// includes no terminating null.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct UNICODE_STRING
        {
            public ushort Length;
            public ushort MaximumLength;
            public IntPtr Buffer;
        }

        public static string GetCommandLine(Process process)
        {
            if (process == null) return null;

            IntPtr ph = IntPtr.Zero;
            try
            {
                ph = OpenProcess(ProcessAccessFlags.QueryInformation | ProcessAccessFlags.VMRead, false, process.Id);
                if (ph == IntPtr.Zero) return null;

                // When header plus text exceed 8192 bytes, the call returns a non-zero status and
                // the method returns null.
                const int bufSize = 8192;
                IntPtr buf = Marshal.AllocHGlobal(bufSize);
                try
                {
                    int retLen;
                    // 60 = ProcessCommandLineInformation
                    int status = NtQueryInformationProcess(ph, 60, buf, bufSize, out retLen);
                    // A non-zero NTSTATUS is treated as a failure.
                    if (status != 0) return null; // STATUS not SUCCESS (0)

                    var usObj = (UNICODE_STRING)Marshal.PtrToStructure(buf, typeof(UNICODE_STRING));
                    if (usObj.Length <= 0 || usObj.Buffer == IntPtr.Zero) return string.Empty;

                    // The string data is returned inside our own buffer, not in the target process
                    byte[] data = new byte[usObj.Length];
                    // Length bytes are copied from the pointer; e.g. Length 20 gives 10 UTF-16
                    // characters.
                    Marshal.Copy(usObj.Buffer, data, 0, data.Length);

                    return Encoding.Unicode.GetString(data);
                }
                finally
                {
                    Marshal.FreeHGlobal(buf);
                }
            }
            catch
            {
                // Any exception, such as reading Id of a process that was never started, becomes
                // null.
                return null;
            }
            finally
            {
                // The handle is closed on every path once OpenProcess succeeded.
                if (ph != IntPtr.Zero) CloseHandle(ph);
            }
        }
    }
}
