namespace InstallerApp.Localization
{
    /// <summary>
    /// One language's setup texts, looked up by key ("install.button_install"); a missing key
    /// comes back as "[key]".
    /// </summary>
    public interface ILanguageStrings
    {
        string GetString(string key);
        string GetFormattedString(string key, params object[] args);
    }
}
