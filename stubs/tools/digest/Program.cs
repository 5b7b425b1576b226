// Stand-in for the maker's digest program iTAX_ZALVERIX.exe, started by the return generators (029-042) as
//   iTAX_ZALVERIX.exe "<software id>^<return file>^<software key>"
// It computes the SHA-256 digest (Base64) of the return file and writes it beside itself into
// TempZALVERIX.ini, section [ZALVERIX], key = the file path without spaces, with every "=" of the value
// written as "###1234###" (the generators turn it back). The id and key are passed through unread.
using System;
using System.IO;
using System.Security.Cryptography;

static class Program
{
    static int Main(string[] args)
    {
        // The callers pass one argument string; a path with spaces arrives split into several.
        string[] parts = string.Join(" ", args).Split('^');
        if (parts.Length < 3) return 1;
        string file = parts[1];
        string digest;
        using (var sha = SHA256.Create())
            digest = Convert.ToBase64String(sha.ComputeHash(File.ReadAllBytes(file)));
        // Beside this exe (under Mono a caller's "\" in the exe path is no separator).
        string dir = Path.GetDirectoryName(typeof(Program).Assembly.Location.Replace('\\', '/'));
        File.WriteAllText(Path.Combine(dir, "TempZALVERIX.ini"),
            "[ZALVERIX]\r\n" + file.Replace(" ", "") + "=" + digest.Replace("=", "###1234###") + "\r\n");
        return 0;
    }
}
