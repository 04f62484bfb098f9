namespace MibeNix.CommonLib
{
    public static class ElevatedPrivileges
    {
        public static bool IsUserAdmin() => AclUtil.IsAdmin();

        /// <summary>
        /// Logs whether this process runs with administrator rights and returns that.
        /// </summary>
        public static bool GotAdminPermissions()
        {
            bool admin = IsUserAdmin();
            LogManager.LogFunctions.Log("DEBUG", "Admin permissions: " + admin);
            return admin;
        }
    }
}
