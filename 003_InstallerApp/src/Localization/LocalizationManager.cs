/*
 * Keeps one shared localization object that picks a language at first use, hands out translated
 * strings by key, and tells data bindings when the language changes. On construction it starts
 * from the OS UI language, lets a code saved in lang.info under the roaming application data
 * folder override it, and loads the matching ILanguageStrings table. Lookups go through the
 * indexer, GetLocalizedString or the prefixing helpers, and all of them end in the current table.
 * ChangeLanguage loads a new table, raises change notifications and writes the code back to
 * lang.info so the next start reads it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;

namespace InstallerApp.Localization
{
    /// <summary>
    /// Implements INotifyPropertyChanged so bindings to the indexer and to CurrentLanguageCode
    /// refresh when the table is swapped.
    /// </summary>
    public class LocalizationManager : INotifyPropertyChanged
    {
        /// <summary>
        /// Created on the first read of Instance and reused after that.
        /// </summary>
        private static LocalizationManager _instance;
        /// <summary>
        /// Table used by every lookup; it is null only before the first successful LoadLanguage,
        /// and lookups then return the key in brackets.
        /// </summary>
        private ILanguageStrings _currentLanguage;
        /// <summary>
        /// May hold a code absent from SupportedLanguages, because LoadLanguage stores whatever
        /// code it was given.
        /// </summary>
        private string _currentLanguageCode;

        // Supported languages mapping of internal code -> language names
        public static readonly Dictionary<string, LanguageInfo> SupportedLanguages = new Dictionary<string, LanguageInfo>
        {
            { "en", new LanguageInfo("English", "English") },
            { "es", new LanguageInfo("Spanish", "Español") },
            { "fr", new LanguageInfo("French", "Français") },
            { "de", new LanguageInfo("German", "Deutsch") },
            { "it", new LanguageInfo("Italian", "Italiano") },
            { "nl", new LanguageInfo("Dutch", "Nederlands") },
            { "pt", new LanguageInfo("Portuguese", "Português") },
            { "da", new LanguageInfo("Danish", "Dansk") },
            { "sv", new LanguageInfo("Swedish", "Svenska") },
            { "no", new LanguageInfo("Norwegian", "Norsk") },
            { "pl", new LanguageInfo("Polish", "Polski") }
        };

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Immutable pair of names for one supported code; the constructor takes the English name
        /// first, then the native one.
        /// </summary>
        public class LanguageInfo
        {
            public string NativeName { get; }
            public string EnglishName { get; }
            
            public LanguageInfo(string englishName, string nativeName)
            {
                EnglishName = englishName;
                NativeName = nativeName;
            }
        }

        /// <summary>
        /// The first access runs the private constructor, which detects and loads a language, so
        /// the returned object can translate at once.
        /// </summary>
        public static LocalizationManager Instance => _instance ?? (_instance = new LocalizationManager());

        public string CurrentLanguageCode
        {
            get => _currentLanguageCode;
            // Private so the code only changes through LoadLanguage, which keeps it in step with
            // _currentLanguage.
            private set
            {
                _currentLanguageCode = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(CurrentLanguageCode)));
                // "Item[]" is the property name bindings use for the indexer, so every binding of
                // the form this[key] re-reads its string in the new language.
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Item[]"));
            }
        }

        /// <summary>
        /// Indexer for bindings; it passes no format arguments, so the params array is empty and
        /// the plain GetString path is taken.
        /// </summary>
        public string this[string key] => GetLocalizedString(key);

        private LocalizationManager()
        {
            InitializeLanguage();
        }

        /// <summary>
        /// Order matters: the OS code is the default and a valid saved code replaces it; the
        /// English load at the end runs only when LoadLanguage reports false.
        /// </summary>
        private void InitializeLanguage()
        {
            // First check OS language
            string osLanguage = GetOSLanguageCode();
            string savedLanguage = null;

            // Check if there's a saved language preference
            string langInfoPath = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                "ValneLin PririRex",
                "lang.info");

            // A missing file leaves the OS language in place; read errors are swallowed by the
            // catch below.
            if (File.Exists(langInfoPath))
            {
                try
                {
                    // Trim drops surrounding whitespace such as a trailing newline; the check that
                    // follows is case sensitive, so "NO" is ignored while "no" is accepted.
                    savedLanguage = File.ReadAllText(langInfoPath).Trim();
                    if (SupportedLanguages.ContainsKey(savedLanguage))
                    {
                        osLanguage = savedLanguage;
                    }
                }
                catch (Exception)
                {
                    // If we can't read the language file, ignore and use OS language
                }
            }

            // Try to load the detected/saved language
            if (!LoadLanguage(osLanguage))
            {
                // If that fails, fallback to English
                LoadLanguage("en");
            }
        }

        /// <summary>
        /// Reduces the UI culture to one of the supported codes. Example: culture nb-NO gives "nb",
        /// which maps to "no"; ja-JP gives "ja", which falls to the default "en".
        /// </summary>
        private string GetOSLanguageCode()
        {
            try
            {
                string osLang = CultureInfo.CurrentUICulture.TwoLetterISOLanguageName.ToLower();
                
                // Map common variations
                switch (osLang)
                {
                    case "en": return "en";
                    case "es": return "es";
                    case "fr": return "fr";
                    case "de": return "de";
                    case "it": return "it";
                    case "nl": return "nl";
                    case "pt": return "pt";
                    case "da": return "da";
                    case "sv": return "sv";
                    case "nb":
                    case "nn":
                    case "no": return "no";
                    case "pl": return "pl";
                    default: return "en";
                }
            }
            catch
            {
                // Any exception while reading the culture also yields English.
                return "en";
            }
        }

        /// <summary>
        /// Returns false only when creating a table or raising the change notifications throws;
        /// unknown codes do not fail. Example: "xx" loads EnglishStrings, sets CurrentLanguageCode
        /// to "xx" and returns true.
        /// </summary>
        public bool LoadLanguage(string languageCode)
        {
            try
            {
                ILanguageStrings language;
                switch (languageCode)
                {
                    case "en": language = new EnglishStrings(); break;
                    case "es": language = new SpanishStrings(); break;
                    case "fr": language = new FrenchStrings(); break;
                    case "de": language = new GermanStrings(); break;
                    case "it": language = new ItalianStrings(); break;
                    case "nl": language = new DutchStrings(); break;
                    case "pt": language = new PortugueseStrings(); break;
                    case "da": language = new DanishStrings(); break;
                    case "sv": language = new SwedishStrings(); break;
                    case "no": language = new NorwegianStrings(); break;
                    case "pl": language = new PolishStrings(); break;
                    default: language = new EnglishStrings(); break; // Default fallback
                }

                // The table is assigned before the code so that handlers reacting to the setter's
                // notifications already read from the new table; if a handler throws, the new
                // table stays but false is returned.
                _currentLanguage = language;
                CurrentLanguageCode = languageCode;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Brackets the key as a visible placeholder whenever no table is loaded or the lookup
        /// throws. An explicit null args array makes args.Length throw, which lands in the catch
        /// and also gives "[key]".
        /// </summary>
        public string GetLocalizedString(string key, params object[] args)
        {
            try
            {
                if (_currentLanguage == null)
                {
                    return $"[{key}]";  // Return key in brackets as fallback
                }

                // Only calls with at least one argument go through string.Format; the others get
                // the template as stored, braces included.
                if (args.Length > 0)
                {
                    return _currentLanguage.GetFormattedString(key, args);
                }

                return _currentLanguage.GetString(key);
            }
            catch
            {
                return $"[{key}]";  // Return key in brackets as fallback
            }
        }

        // Helper methods for common string patterns
        public string GetWindowString(string key, params object[] args) =>
            GetLocalizedString($"window.{key}", args);

        /// <summary>
        /// Each helper only prepends a section prefix and forwards the arguments. Example:
        /// GetInstallString("tagline") looks up "install.tagline".
        /// </summary>
        public string GetInstallString(string key, params object[] args) =>
            GetLocalizedString($"install.{key}", args);

        /// <summary>
        /// Builds a two-level key. Example: GetFeatureString("network_defense", "title") looks up
        /// "features.network_defense.title".
        /// </summary>
        public string GetFeatureString(string feature, string key, params object[] args) =>
            GetLocalizedString($"features.{feature}.{key}", args);

        public string GetInstallationString(string key, params object[] args) =>
            GetLocalizedString($"installation.{key}", args);

        public string GetErrorString(string key, params object[] args) =>
            GetLocalizedString($"errors.{key}", args);

        public string GetDialogString(string key, params object[] args) =>
            GetLocalizedString($"dialogs.{key}", args);

        public string GetLanguageString(string key, params object[] args) =>
            GetLocalizedString($"languages.{key}", args);

        /// <summary>
        /// Builds one item per entry of SupportedLanguages and shows the native name; at most one
        /// item is selected, and none when CurrentLanguageCode is not a supported key.
        /// </summary>
        public List<LanguageSelectionItem> GetAvailableLanguages()
        {
            var languages = new List<LanguageSelectionItem>();
            
            foreach (var kvp in SupportedLanguages)
            {
                languages.Add(new LanguageSelectionItem
                {
                    Code = kvp.Key,
                    DisplayName = kvp.Value.NativeName,
                    IsSelected = kvp.Key == CurrentLanguageCode
                });
            }
            
            return languages;
        }

        /// <summary>
        /// A failed load leaves the previous table, code and saved preference untouched. After a
        /// successful load the setter has already raised "Item[]", so indexer bindings are notified
        /// twice.
        /// </summary>
        public void ChangeLanguage(string languageCode)
        {
            if (LoadLanguage(languageCode))
            {
                // Notify all bindings that might use the localized strings
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Item[]"));
                
                // Saved after the switch so the next run's InitializeLanguage starts in this
                // language; the code is not checked against SupportedLanguages here, but an
                // unsupported saved code is ignored when it is read back.
                SaveLanguagePreference(languageCode);
            }
        }

        private void SaveLanguagePreference(string languageCode)
        {
            try
            {
                string langInfoPath = Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                    "ValneLin PririRex",
                    "lang.info");

                // CreateDirectory is only reached when the file is absent, and it also succeeds
                // when the folder already exists.
                if (!File.Exists(langInfoPath))
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(langInfoPath));
                }

                // Overwrites the whole file with the bare code, the format InitializeLanguage
                // trims and reads back.
                File.WriteAllText(langInfoPath, languageCode);
            }
            catch (Exception ex)
            {
                // If we can't save the language preference, it's not critical
                // Just log it
                Console.WriteLine($"Failed to save language preference: {ex.Message}");
            }
        }

        /// <summary>
        /// Plain settable item for a language picker, filled by GetAvailableLanguages.
        /// </summary>
        public class LanguageSelectionItem
        {
            public string Code { get; set; }
            public string DisplayName { get; set; }
            public bool IsSelected { get; set; }
        }
    }
}
