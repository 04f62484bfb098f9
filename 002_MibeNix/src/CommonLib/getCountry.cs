using System.Globalization;

namespace MibeNix.CommonLib
{
    public static class getCountry
    {
        /// <summary>
        /// The two-letter country of this machine's regional settings, or "--" when they name
        /// none.
        /// </summary>
        public static string GetCountryFromIP()
        {
            try { return new RegionInfo(CultureInfo.CurrentCulture.Name).TwoLetterISORegionName; }
            catch (System.ArgumentException) { return "--"; }
        }
    }
}
