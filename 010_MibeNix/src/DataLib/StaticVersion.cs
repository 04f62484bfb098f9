/*
 * A compile-time version string that referencing assemblies copy in when they are built.
 */
namespace MibeNix.DataLib
{
    public static class StaticVersion
    {
        public const string Version = "2.25.342.1625";
    }
}
