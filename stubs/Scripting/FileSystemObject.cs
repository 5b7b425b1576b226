// Stand-in for the Windows Script Runtime's Scripting.FileSystemObject (scrrun.dll, a COM class that
// programs create late-bound with CreateObject("Scripting.FileSystemObject")). Only the members that
// the suite calls are here: CreateTextFile -> TextStream.WriteLine/Close, FileExists, CreateFolder,
// GetAbsolutePathName, GetDriveName, GetDrive(...).SerialNumber. They work on the real file system;
// paths may hold '\' (Mono's MONO_IOMAP=all maps absolute ones).
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Scripting
{
    [ComVisible(true), ProgId("Scripting.FileSystemObject")]
    public class FileSystemObject
    {
        // Creates (or overwrites) the file and returns a stream writing ANSI text, as without the Unicode argument.
        public TextStream CreateTextFile(string FileName)
        {
            return new TextStream(new StreamWriter(File.Create(FileName), Encoding.GetEncoding(1252)));
        }

        public bool FileExists(string FileSpec)
        {
            return File.Exists(FileSpec);
        }

        // Like the original: the folder must not exist yet.
        public Folder CreateFolder(string Path)
        {
            if (Directory.Exists(Path)) throw new IOException("File already exists");
            Directory.CreateDirectory(Path);
            return new Folder();
        }

        public string GetAbsolutePathName(string Path)
        {
            return System.IO.Path.GetFullPath(Unix(Path));
        }

        // Windows gives the drive ("C:"); here the mount point that holds the path stands for it.
        public string GetDriveName(string Path)
        {
            string p = GetAbsolutePathName(Path);
            return File.ReadAllLines("/proc/mounts").Select(l => l.Split(' ')[1].Replace("\\040", " "))
                .Where(m => p == m || p.StartsWith(m.TrimEnd('/') + "/")).OrderBy(m => m.Length).Last();
        }

        public Drive GetDrive(string DriveSpec)
        {
            return new Drive(DriveSpec);
        }

        // '\' to '/' and a drive letter dropped, as MONO_IOMAP=all reads a path.
        static string Unix(string p)
        {
            p = p.Replace('\\', '/');
            return p.Length > 1 && p[1] == ':' ? p.Substring(2) : p;
        }
    }

    public class TextStream
    {
        readonly StreamWriter w;
        internal TextStream(StreamWriter w) { this.w = w; }

        public void WriteLine(string Text = "")
        {
            w.Write(Text + "\r\n");
        }

        public void Close()
        {
            w.Close();
        }
    }

    public class Folder { }

    public class Drive
    {
        readonly string path;
        internal Drive(string path) { this.path = path; }

        // The volume serial number: the file system id that statvfs gives for this volume
        // (ext4 derives it from the file system's UUID), low 32 bits as Windows gives a Long.
        public int SerialNumber
        {
            get
            {
                var buf = new byte[256];
                if (statvfs(path, buf) != 0) throw new IOException("Device unavailable");
                return BitConverter.ToInt32(buf, 64);   // struct statvfs: f_fsid after eight 64-bit fields
            }
        }

        [DllImport("libc", SetLastError = true)]
        static extern int statvfs(string path, byte[] buf);
    }
}
