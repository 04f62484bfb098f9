using System.IO;

namespace MibeNix.CommonLib
{
    public static class FileWriteRead
    {
        public static string ReadFromFile(string path) => File.ReadAllText(path);

        /// <summary>
        /// Replaces the file's content, creating the file when it is missing.
        /// </summary>
        public static void WriteToFile(string path, string content) => File.WriteAllText(path, content);
    }

    public static class IOChecks
    {
        public static bool FileExists(string path) => File.Exists(path);
    }
}
