// STAND-IN for the blocklist download (not in this repository), which leaves bds.dat for
// pririrex.dns.exe: encrypts the rules JSON it is given ({category: [patterns]}) with the
// library's own PasswordSecurity (ForJSONStructure) and writes it to the common data folder.
// Usage: mono RulesWriter.exe <rules.json>
using System;
using System.IO;
using MibeNix.CipherLib;
using MibeNix.DataLib;

static class Program
{
    static int Main(string[] args)
    {
        string encrypted = PasswordSecurity.EncryptPassword(File.ReadAllText(args[0]), PasswordSecurity.EntropyOption.ForJSONStructure);
        if (encrypted == null) return 1;
        Directory.CreateDirectory(PririRexData.ASCommonDataFolder);
        string target = Path.Combine(PririRexData.ASCommonDataFolder, "bds.dat");
        File.WriteAllText(target, encrypted);
        Console.WriteLine("Wrote " + target);
        return 0;
    }
}
