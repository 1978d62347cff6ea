// Stand-in for ComponentAce.Compression.ZipForge (the library is not to be had): only the members that
// 005's quadeVia.mUpdate calls to unpack a downloaded .zip, written over System.IO.Compression.
using System.IO;
using System.IO.Compression;

namespace ComponentAce.Compression.Archiver
{
    // mUpdate imports this namespace; the members it uses all sit in ZipForge.
    internal static class NamespaceHolder { }
}

namespace ComponentAce.Compression.ZipForge
{
    public class ZipForge
    {
        private ZipArchive _zip;
        public string FileName { get; set; }
        public string BaseDir { get; set; }

        public void OpenArchive(FileMode mode)
        {
            _zip = new ZipArchive(File.Open(FileName, mode, FileAccess.Read), ZipArchiveMode.Read);
        }

        // Extracts the entries whose name fits the mask (*.* is every file) under BaseDir, overwriting.
        public void ExtractFiles(string fileMask)
        {
            string baseDir = Path.GetFullPath(string.IsNullOrEmpty(BaseDir) ? "." : BaseDir);
            string pattern = "^" + System.Text.RegularExpressions.Regex.Escape(fileMask).Replace(@"\*\.\*", ".*").Replace(@"\*", ".*").Replace(@"\?", ".") + "$";
            foreach (ZipArchiveEntry e in _zip.Entries)
            {
                if (e.Name == "" || !System.Text.RegularExpressions.Regex.IsMatch(e.Name, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)) continue;
                string target = Path.GetFullPath(Path.Combine(baseDir, e.FullName.Replace('\\', '/')));
                if (!target.StartsWith(baseDir)) continue;
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                e.ExtractToFile(target, true);
            }
        }

        public void CloseArchive()
        {
            if (_zip != null) _zip.Dispose();
            _zip = null;
        }
    }
}
