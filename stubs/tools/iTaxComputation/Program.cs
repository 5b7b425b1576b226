// Stand-in for the maker's computation program iTaxComputation.exe, started by 018 (AutoiTaxSync) as
//   iTaxComputation.exe iTax.Comp@04052019#C<CustID>
// It writes the arguments it got, one line, into iTaxComputation.txt beside itself, and ends.
using System.IO;

static class Program
{
    static void Main(string[] args)
    {
        // Under Mono a caller's "\" in the exe path is no separator.
        string dir = Path.GetDirectoryName(typeof(Program).Assembly.Location.Replace('\\', '/'));
        File.WriteAllText(Path.Combine(dir, "iTaxComputation.txt"), string.Join(" ", args) + "\n");
    }
}
