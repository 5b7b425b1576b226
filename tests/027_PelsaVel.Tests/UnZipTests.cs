using System;
using System.IO;
using System.Text;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;

public class UnZipTests
{
    static string NewFolder()
    {
        var d = Path.Combine(Path.GetTempPath(), "pelsavel-" + Guid.NewGuid().ToString("N").Substring(0, 8));
        Directory.CreateDirectory(d);
        return d;
    }

    // A 26AS-style archive locked with a password: a text file, an ini, and a file in a sub-folder.
    static string MakeZip(string folder, string password)
    {
        var zip = Path.Combine(folder, "26as.zip");
        using (var zs = new ZipOutputStream(File.Create(zip)) { Password = password })
        {
            foreach (var name in new[] { "AAAPA1234A-2019.txt", "setup.ini", "sub/more.txt" })
            {
                zs.PutNextEntry(new ZipEntry(name));
                var bytes = Encoding.ASCII.GetBytes("content of " + name);
                zs.Write(bytes, 0, bytes.Length);
            }
        }
        return zip;
    }

    [Fact]
    public void UnzipsAPasswordZipSkippingIniEntriesAndDeletesIt()
    {
        var dir = NewFolder();
        var zip = MakeZip(dir, "01011990");
        var outDir = Path.Combine(dir, "out");
        Assert.Equal("OK", new PelsaVel.PelsaVel().UnZipFiles(zip, outDir, "01011990", true));
        Assert.Equal("content of AAAPA1234A-2019.txt", File.ReadAllText(Path.Combine(outDir, "AAAPA1234A-2019.txt")));
        Assert.True(File.Exists(Path.Combine(outDir, "sub", "more.txt")));
        Assert.False(File.Exists(Path.Combine(outDir, "setup.ini")));
        Assert.False(File.Exists(zip));
    }

    [Fact]
    public void AWrongPasswordGivesTheMessageAndKeepsTheZip()
    {
        var dir = NewFolder();
        var zip = MakeZip(dir, "01011990");
        var result = new PelsaVel.PelsaVel().UnZipFiles(zip, Path.Combine(dir, "out"), "12345678", true);
        Assert.NotEqual("OK", result);
        Assert.False(string.IsNullOrEmpty(result));
        Assert.True(File.Exists(zip));
    }
}
