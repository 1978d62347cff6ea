// Stand-in for RARNET.Decompressor (the unrar library is not to be had): only the members that
// 010_Zendaria's frmUnRAR calls, written over SharpCompress, which reads rar archives.
using System.IO;
using System.Linq;
using SharpCompress.Archives;
using SharpCompress.Archives.Rar;

namespace RARNET
{
    public class Decompressor
    {
        public class RAREntry
        {
            public string FileName { get; internal set; }
            public long UnpackedSize { get; internal set; }
        }

        public enum RarDisposition { Continue, Cancel }

        public delegate void OnUnpackEventHandler(RAREntry r);
        public delegate void UnpackingEventHandler(long fTotalSize, long fUnpackedSize, ref RarDisposition Disposition);

        /// <summary>Raised after an entry (a file or a folder) has been written.</summary>
        public event OnUnpackEventHandler OnUnpack;
        /// <summary>Raised while an entry is being written, with its size and the bytes written so far.</summary>
        public event UnpackingEventHandler Unpacking;

        private readonly string _file;

        public Decompressor(string rarFile)
        {
            _file = rarFile;
            using (var a = RarArchive.OpenArchive(rarFile))
                RARTotalFiles = a.Entries.Count();
        }

        /// <summary>Number of entries in the archive, folders included, as the library counts them (one OnUnpack each).</summary>
        public int RARTotalFiles { get; private set; }

        /// <summary>Writes every file of the archive below folder, keeping the archive's folders.</summary>
        public void UnPackAll(string folder)
        {
            using (var a = RarArchive.OpenArchive(_file))
            {
                foreach (var e in a.Entries)
                {
                    var target = Path.Combine(folder, e.Key.Replace('\\', Path.DirectorySeparatorChar));
                    if (e.IsDirectory) { Directory.CreateDirectory(target); OnUnpack?.Invoke(new RAREntry { FileName = e.Key }); continue; }
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    var d = RarDisposition.Continue;
                    using (var src = e.OpenEntryStream())
                    using (var dst = File.Create(target))
                    {
                        var buf = new byte[81920];
                        long done = 0;
                        int n;
                        while ((n = src.Read(buf, 0, buf.Length)) > 0)
                        {
                            dst.Write(buf, 0, n);
                            done += n;
                            Unpacking?.Invoke(e.Size, done, ref d);
                            if (d == RarDisposition.Cancel) return;
                        }
                    }
                    OnUnpack?.Invoke(new RAREntry { FileName = e.Key, UnpackedSize = e.Size });
                }
            }
        }
    }
}
