/*
 * Keeps runtime switches and three candidate addresses each for the web UI and the API, plus
 * Active slots for the one in use. The Active URL and key properties start empty. Nothing here
 * chooses between the local, dev and prod entries, so readers get an empty string until one is
 * copied in.
 */
namespace MibeNix.DataLib
{
    public static class Env
    {
        public static bool debugConsole { get; set; } = false;
        public static bool checkValidation { get; set; } = false;
        public static string LocalWebUIUrl { get; set; } = "https://webui-local.example:5000/";
        public static string MainDevWebUIUrl { get; set; } = "https://ast.dev-portal.example:88/";
        public static string ProdWebUIUrl { get; set; } = "https://ast.prod-portal.example:88/";
        public static string ActiveWebUIUrl { get; set; } ="";

        public static string LocalApiUrl { get; set; } = "https://ast.dev-portal.example/api/v1/";
        public static string MainDevAPIUrl { get; set; } = "https://ast.dev-portal.example/api/v1/";
        public static string ProdAPIUrl { get; set; } = "https://ast.prod-portal.example/api/v1/";
        public static string ActiveAPIUrl { get; set; } = "";

        /// <summary>
        /// ActiveApiKey below is a separate slot and does not follow either of these values by
        /// itself.
        /// </summary>
        public static string nonExposedDevApiKey { get; set; } = "YOUR_DEV_API_KEY";
        public static string nonExposedProdApiKey { get; set; } = "YOUR_PROD_API_KEY";
        public static string ActiveApiKey { get; set; } = "";

        /// <summary>
        /// Unlike the other members this is readonly, so it cannot be changed at run time.
        /// </summary>
        public static readonly bool makeTopMost = false;
    }
}
