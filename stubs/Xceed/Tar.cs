// Stand-in for Xceed's Xceed.Tar namespace, written for this program from its callers: a tar file seen as
// a read-only folder. The reading goes to SharpZipLib's TarInputStream.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using ICSharpCode.SharpZipLib.Tar;
using Xceed.FileSystem;

namespace Xceed.Tar
{
    public class TarArchive : AbstractFolder
    {
        private readonly string path;

        public TarArchive(AbstractFile tarFile)
        {
            path = tarFile.FullName;
        }

        public override string FullName => path;
        public override bool Exists => File.Exists(path);
        public override FileAttributes Attributes => File.GetAttributes(path);

        internal override IEnumerable<FolderItem> Items(bool recursive)
        {
            var items = new List<FolderItem>();
            Read((name, entry, tar) =>
            {
                if (!entry.IsDirectory && (recursive || !name.Contains("/")))
                    items.Add(new FolderItem(name, new TarredFile(this, name, entry.Size, entry.ModTime.ToLocalTime())));
                return false;
            });
            return items;
        }

        internal void Extract(string entryName, Stream destination)
        {
            Read((name, entry, tar) =>
            {
                if (name != entryName)
                    return false;
                tar.CopyEntryContents(destination);
                return true;
            });
        }

        // Walks the entries until visit returns true. A file that is no tar is not supported.
        private void Read(Func<string, TarEntry, TarInputStream, bool> visit)
        {
            try
            {
                using (var tar = new TarInputStream(File.OpenRead(path), Encoding.UTF8))
                {
                    TarEntry entry;
                    while ((entry = tar.GetNextEntry()) != null)
                    {
                        string name = entry.Name.StartsWith("./") ? entry.Name.Substring(2) : entry.Name;
                        if (visit(name, entry, tar))
                            return;
                    }
                }
            }
            catch (TarException e)
            {
                throw new FileSystemNotSupportedException(path + " is not a tar archive: " + e.Message, e);
            }
            catch (IOException e) when (!(e is FileSystemIOException))
            {
                throw new FileSystemIOException(path + ": " + e.Message, e);
            }
        }
    }

    // A file in a tar archive, as it was when listed.
    internal sealed class TarredFile : AbstractFile
    {
        private readonly TarArchive archive;
        private readonly string path;
        private readonly long size;
        private readonly DateTime lastWrite;

        public TarredFile(TarArchive archive, string path, long size, DateTime lastWrite)
        {
            this.archive = archive;
            this.path = path;
            this.size = size;
            this.lastWrite = lastWrite;
        }

        public override string FullName => path;
        public override bool Exists => true;
        public override FileAttributes Attributes => FileAttributes.Normal;
        public override long Size => size;
        public override DateTime LastWriteDateTime => lastWrite;

        internal override void WriteTo(Stream destination)
        {
            archive.Extract(path, destination);
        }
    }
}
