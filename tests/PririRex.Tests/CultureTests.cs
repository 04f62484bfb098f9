/*
 * Checks that CultureInformation picks its string table and two-letter geo code from the current
 * thread's UI culture. It also checks that every table keeps a register error at index 1 that
 * differs from the caption at index 3. WithUICulture swaps the culture around one call and
 * restores it afterwards.
 */
using System.Globalization;
using System.Threading;
using ValneLin.PririRex.Culture;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>017: the string table follows the UI culture.</summary>
    public class CultureTests
    {
        static T WithUICulture<T>(string name, System.Func<T> f)
        {
            var before = Thread.CurrentThread.CurrentUICulture;
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(name);
            // finally restores the previous culture even when f throws, so later tests on this
            // thread keep theirs.
            try { return f(); }
            finally { Thread.CurrentThread.CurrentUICulture = before; }
        }

        [Fact]
        public void TableAndGeoCodeFollowTheUICulture()
        {
            Assert.Equal(CultureInformation.GermanLang(), WithUICulture("de-DE", CultureInformation.LoadStrings));
            Assert.Equal(CultureInformation.PortugueseLang(), WithUICulture("pt-BR", CultureInformation.LoadStrings));
            // The geo code is the culture's two-letter region, uppercase: de-DE gives DE.
            Assert.Equal("DE", WithUICulture("de-DE", CultureInformation.CultureUITwoLetter));
        }

        [Fact]
        public void EveryTableHasTheRegisterErrorAtIndexOne()
        {
            foreach (var table in new[] { CultureInformation.DefaultLang(), CultureInformation.EnglishLang(), CultureInformation.DanishLang(),
                CultureInformation.DutchLang(), CultureInformation.FrenchLang(), CultureInformation.GermanLang(), CultureInformation.ItalianLang(),
                CultureInformation.NorwegianLang(), CultureInformation.PortugueseLang(), CultureInformation.SpanishLang(), CultureInformation.SwedishLang() })
                Assert.NotEqual(table[3], table[1]);   // 3 is the "register device" caption
        }

        [Fact]
        public void UnknownOrNeutralCultureGetsTheDefaultTable()
        {
            Assert.Equal(CultureInformation.DefaultLang(), WithUICulture("ja-JP", CultureInformation.LoadStrings));
            // A neutral culture such as fr is not matched to the French table; it and ja-JP both
            // fall back to the default.
            Assert.Equal(CultureInformation.DefaultLang(), WithUICulture("fr", CultureInformation.LoadStrings));
        }
    }
}
