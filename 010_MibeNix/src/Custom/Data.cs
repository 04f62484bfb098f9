namespace MibeNix.Custom
{
    public static class Data
    {
        /// <summary>
        /// The client code this build is made for: sent with licence and account requests and
        /// shown in the installed program's name.
        /// </summary>
        public static string Client { get; set; } = "ATC";
    }
}
