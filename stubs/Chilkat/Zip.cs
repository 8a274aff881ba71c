// Stand-in for Chilkat.Zip / Chilkat.ZipEntry (the Chilkat Zip component): open a zip file and
// extract its entries (renamed when asked), or build a new zip from files and folders; the
// archive work is handed to SharpZipLib. The component's unlock call accepts the code it is
// given, like the component during its evaluation, and does nothing else with it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ICSharpCode.SharpZipLib.Zip;

namespace Chilkat
{
    /// <summary>A zip archive being read or built.</summary>
    public class Zip : IDisposable
    {
        private readonly List<ZipEntry> _entries = new List<ZipEntry>();
        private string _fileName;
        private string _password;

        public string TempDir { get; set; } = Path.GetTempPath();
        public string LastErrorText { get; private set; } = "";
        public string DecryptPassword { get; set; }
        public string AppendFromDir { get; set; } = "";
        /// <summary>0 none, 4 AES (any value above 0 encrypts with AES when a password is set).</summary>
        public int Encryption { get; set; }
        public int EncryptKeyLength { get; set; } = 128;
        public int NumEntries => _entries.Count;
        public string FileName => _fileName;

        public bool UnlockComponent(string unlockCode) => true;

        public void SetPassword(string password) => _password = password;

        /// <summary>Reads the list of entries of an existing zip file.</summary>
        public bool OpenZip(string zipPath)
        {
            _entries.Clear();
            try
            {
                using (var zf = new ZipFile(zipPath))
                {
                    if (!string.IsNullOrEmpty(DecryptPassword)) zf.Password = DecryptPassword;
                    foreach (ICSharpCode.SharpZipLib.Zip.ZipEntry e in zf)
                        if (e.IsFile) _entries.Add(new ZipEntry(this, e.Name));
                }
                _fileName = zipPath;
                return true;
            }
            catch (Exception ex)
            {
                LastErrorText = "Failed to open zip " + zipPath + ": " + ex.Message;
                return false;
            }
        }

        public ZipEntry GetEntryByIndex(int index) => index >= 0 && index < _entries.Count ? _entries[index] : null;

        /// <summary>Extracts every entry under the folder; returns the number of files written, or -1.</summary>
        public int Unzip(string dirPath)
        {
            int count = 0;
            foreach (var e in _entries)
            {
                if (!e.Extract(dirPath)) return -1;
                count++;
            }
            return count;
        }

        internal bool ExtractEntry(ZipEntry entry, string dirPath)
        {
            try
            {
                using (var zf = new ZipFile(_fileName))
                {
                    if (!string.IsNullOrEmpty(DecryptPassword)) zf.Password = DecryptPassword;
                    var e = zf.GetEntry(entry.OriginalName);
                    if (e == null) { LastErrorText = "No entry " + entry.OriginalName; return false; }
                    string target = Path.Combine(dirPath, entry.FileName.Replace('\\', '/').TrimStart('/'));
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    using (var input = zf.GetInputStream(e))
                    using (var output = File.Create(target))
                        input.CopyTo(output);
                }
                return true;
            }
            catch (Exception ex)
            {
                LastErrorText = "Failed to extract " + entry.FileName + ": " + ex.Message;
                return false;
            }
        }

        /// <summary>Starts a new (empty) zip that WriteZipAndClose writes to zipPath.</summary>
        public bool NewZip(string zipPath)
        {
            _entries.Clear();
            _fileName = zipPath;
            return true;
        }

        /// <summary>Adds a file, a folder (recursively when asked) or a wildcard pattern, relative to AppendFromDir.</summary>
        public bool AppendFiles(string filePattern, bool recurse)
        {
            string baseDir = string.IsNullOrEmpty(AppendFromDir) ? "" : AppendFromDir;
            string full = Path.IsPathRooted(filePattern) || baseDir == "" ? filePattern : Path.Combine(baseDir, filePattern);
            var found = new List<string>();
            if (File.Exists(full)) found.Add(full);
            else if (Directory.Exists(full)) found.AddRange(Directory.GetFiles(full, "*", SearchOption.AllDirectories));
            else
            {
                string dir = Path.GetDirectoryName(full);
                if (string.IsNullOrEmpty(dir)) dir = ".";
                if (Directory.Exists(dir)) found.AddRange(Directory.GetFiles(dir, Path.GetFileName(full), recurse ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly));
            }
            if (found.Count == 0) { LastErrorText = "Nothing to append for " + filePattern; return false; }
            foreach (var f in found)
            {
                string name = baseDir != "" && Path.GetFullPath(f).StartsWith(Path.GetFullPath(baseDir))
                    ? Path.GetFullPath(f).Substring(Path.GetFullPath(baseDir).Length).TrimStart('/', '\\')
                    : Path.GetFileName(f);
                _entries.Add(new ZipEntry(this, name) { SourcePath = f });
            }
            return true;
        }

        /// <summary>Writes the new zip with its appended files.</summary>
        public bool WriteZipAndClose()
        {
            try
            {
                using (var fs = File.Create(_fileName))
                using (var zip = new ZipOutputStream(fs))
                {
                    zip.SetLevel(6);
                    bool encrypt = !string.IsNullOrEmpty(_password);
                    if (encrypt) zip.Password = _password;
                    foreach (var e in _entries.Where(x => x.SourcePath != null))
                    {
                        var ze = new ICSharpCode.SharpZipLib.Zip.ZipEntry(e.FileName.Replace('\\', '/')) { DateTime = File.GetLastWriteTime(e.SourcePath) };
                        if (encrypt && Encryption > 0) ze.AESKeySize = EncryptKeyLength >= 256 ? 256 : 128;
                        zip.PutNextEntry(ze);
                        using (var input = File.OpenRead(e.SourcePath)) input.CopyTo(zip);
                        zip.CloseEntry();
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                LastErrorText = "Failed to write zip " + _fileName + ": " + ex.Message;
                return false;
            }
        }

        public void CloseZip() => _entries.Clear();
        public void Dispose() => _entries.Clear();
    }

    /// <summary>An entry of a zip archive.</summary>
    public class ZipEntry
    {
        private readonly Zip _zip;
        internal ZipEntry(Zip zip, string name) { _zip = zip; OriginalName = name; FileName = name; }
        internal string OriginalName { get; }
        internal string SourcePath { get; set; }
        /// <summary>The name (path inside the archive) the entry is extracted or stored under.</summary>
        public string FileName { get; set; }
        public bool Extract(string dirPath) => _zip.ExtractEntry(this, dirPath);
    }
}
