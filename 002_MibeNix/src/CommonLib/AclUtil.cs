/*
 * Grants the local Users group modify access to a directory and reports whether the current
 * Windows identity is an administrator.
 */
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;

namespace MibeNix.CommonLib
{
    public static class AclUtil
    {
        public static void EnsureWritableForUsers(string path)
        {
            // Creates the directory if it is missing and does nothing if it already exists, so the
            // ACL read below has a directory to act on.
            Directory.CreateDirectory(path);

            var dirInfo = new DirectoryInfo(path);
            var dirSec = dirInfo.GetAccessControl(AccessControlSections.Access);

            // BUILTIN\Users (locale independent)
            var users = new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null);

            // Modify plus Synchronize, inherited by subfolders and files, so content created later
            // gets the same access.
            var rule = new FileSystemAccessRule(
                users,
                FileSystemRights.Modify | FileSystemRights.Synchronize,
                InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit,
                PropagationFlags.None,
                AccessControlType.Allow
            );

            // Add merges this grant into the rules read above; nothing reaches the disk until
            // SetAccessControl applies it.
            dirSec.ModifyAccessRule(AccessControlModification.Add, rule, out bool modified);
            dirInfo.SetAccessControl(dirSec);
        }

        public static bool IsAdmin()
        {
            // Any failure while getting the identity yields false rather than an exception.
            try
            {
                var wi = WindowsIdentity.GetCurrent();
                var wp = new WindowsPrincipal(wi);
                return wp.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch { return false; }
        }
    }


}
