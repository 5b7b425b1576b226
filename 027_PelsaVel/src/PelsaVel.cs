/*
 * Extracts zip archives into a folder and rewrites password-protected PDFs to a new file. Both
 * methods report the outcome as a string: "OK" on success, otherwise the caught exception's
 * message.
 */
using System;
using System.IO;
using System.Text;
using ICSharpCode.SharpZipLib.Zip;
using iTextSharp.text.pdf;
namespace PelsaVel
{
	public class PelsaVel
	{
        public string UnZipFiles(string zipPathAndFile, string outputFolder, string password, bool deleteZipFile)
        {
            try
            {
                // Lettura dello zip
                ZipInputStream zipInputStream = new ZipInputStream(File.OpenRead(zipPathAndFile));
                // A null or empty password leaves the stream without one, so only unencrypted
                // entries can be read.
                if (password != null && String.Empty != password)
                    zipInputStream.Password = password;
                ZipEntry zipEntry;
                // Each entry is read in turn. Read calls below return that entry's bytes until it
                // ends.
                while ((zipEntry = zipInputStream.GetNextEntry()) != null)
                {
                    String DestinationFoldername = outputFolder;
                    String filenameFile = System.IO.Path.GetFileName(zipEntry.Name);

                    if (DestinationFoldername != "")
                    {
                        // create directory
                        Directory.CreateDirectory(DestinationFoldername);
                    }

                    // Directory entries have no file name after GetFileName, so only file entries
                    // are written.
                    if (filenameFile != String.Empty)
                    {
                        // Entries whose name contains ".ini" anywhere, including in a folder part,
                        // are not extracted.
                        if (zipEntry.Name.IndexOf(".ini") < 0)
                        {
                            string fullPath = DestinationFoldername + @"\" + zipEntry.Name;
                            // Removes a space right after any backslash, so "out\ a.txt" becomes
                            // "out\a.txt".
                            fullPath = fullPath.Replace(@"\ ", @"\");
                            string basePath = Path.GetFullPath(DestinationFoldername + @"\");
                            // The trailing separator keeps a sibling such as "C:\out2\x" from
                            // matching the base "C:\out".
                            if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
                                basePath += Path.DirectorySeparatorChar;
                            fullPath = Path.GetFullPath(fullPath);
                            // Entries whose resolved path falls outside the output folder, e.g.
                            // "..\x.txt", are skipped without error.
                            if (!fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
                                continue;
                            string fullDirPath = Path.GetDirectoryName(fullPath);
                            if (!Directory.Exists(fullDirPath)) Directory.CreateDirectory(fullDirPath);
                            FileStream streamWriter = File.Create(fullPath);

                            int size = 2048;
                            byte[] data = new byte[2048];
                            while (true)
                            {
                                // Copies in 2048-byte chunks. A read of zero marks the end of the
                                // current entry.
                                size = zipInputStream.Read(data, 0, data.Length);
                                if (size > 0)
                                {
                                    streamWriter.Write(data, 0, size);
                                }
                                else
                                {
                                    break;
                                }
                            }
                            // Pulizia dei buffer
                            streamWriter.Flush();
                            streamWriter.Close();
                        }
                    }
                }

                zipInputStream.Close();
                // The archive is deleted only after every entry has been processed without an
                // exception.
                if (deleteZipFile) System.IO.File.Delete(zipPathAndFile);
                return "OK";
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }
        public string DecryptFile(string inputFile, string outputFile, string PWD)
        {
            string pwd = PWD.Trim();
            try
            {
                // The trimmed password is ASCII-encoded, so non-ASCII characters become '?'.
                PdfReader pdfReader = new PdfReader(inputFile, new ASCIIEncoding().GetBytes(pwd));
                using (MemoryStream memoryStream = new MemoryStream())
                {
                    // The stamper is closed with no encryption set on it, so the document is
                    // rewritten into memory.
                    PdfStamper pdfStamper = new PdfStamper(pdfReader, memoryStream);
                    pdfStamper.Close();
                    pdfReader.Close();

                    File.WriteAllBytes(outputFile, memoryStream.ToArray());
                    // The input is deleted only once the output has been written.
                    File.Delete(inputFile);

                }
                return "OK";

            }
            catch (Exception ex)
            {

                return ex.Message;

            }
        }
    }
}
