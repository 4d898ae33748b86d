// Stand-in for Xceed's Xceed.Zip namespace, written for this program from its callers: a zip file seen as
// a folder, the files in it, QuickZip and the wrong-password exception. The zip work goes to DotNetZip
// (Ionic.Zip); every change is saved to the zip file at once.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Ionic.Zip;
using CompressionMethod = Xceed.Compression.CompressionMethod;
using Xceed.FileSystem;

namespace Xceed.Zip
{
    public enum EncryptionMethod
    {
        Compatible,
        WinZipAes
    }

    // The zip file stands as a folder. An empty or missing zip file is an empty archive; it is written
    // when a file is first copied in.
    public class ZipArchive : AbstractFolder
    {
        private readonly string path;

        public ZipArchive(AbstractFile zipFile)
        {
            path = zipFile.FullName;
        }

        public CompressionMethod DefaultCompressionMethod { get; set; } = CompressionMethod.Deflated;
        public string DefaultEncryptionPassword { get; set; } = "";
        public string DefaultDecryptionPassword { get; set; } = "";
        public EncryptionMethod DefaultEncryptionMethod { get; set; } = EncryptionMethod.Compatible;
        // An archive here is always one file, so spanning never happens.
        public bool AllowSpanning { get; set; }

        public override string FullName => path;
        public override bool Exists => File.Exists(path);
        public override FileAttributes Attributes => File.GetAttributes(path);

        // The named file; it need not exist yet, and then it can take a copy.
        public ZippedFile GetFile(string name)
        {
            string entryName = name.Replace('\\', '/');
            using (var zip = Open())
                return new ZippedFile(this, entryName, zip?[entryName]);
        }

        private ZipFile Open()
        {
            return File.Exists(path) && new FileInfo(path).Length > 0 ? ZipFile.Read(path) : null;
        }

        internal override IEnumerable<FolderItem> Items(bool recursive)
        {
            using (var zip = Open())
            {
                if (zip == null)
                    return new FolderItem[0];
                return zip.Entries
                    .Where(e => !e.IsDirectory && (recursive || !e.FileName.Contains('/')))
                    .Select(e => new FolderItem(e.FileName, new ZippedFile(this, e.FileName, e)))
                    .ToList();
            }
        }

        // Adds the files with the default compression and encryption, replacing files of the same path
        // only when told to.
        internal override void Receive(IEnumerable<FolderItem> files, bool replaceExistingFiles)
        {
            using (var zip = Open() ?? new ZipFile())
            {
                zip.UseZip64WhenSaving = Zip64Option.AsNecessary;
                foreach (var item in files)
                {
                    if (zip[item.Path] != null)
                    {
                        if (!replaceExistingFiles)
                            throw new FileSystemIOException(item.Path + " already exists in " + path + ".");
                        zip.RemoveEntry(item.Path);
                    }
                    AbstractFile source = item.File;
                    ZipEntry entry = zip.AddEntry(item.Path, (name, stream) => source.WriteTo(stream));
                    entry.CompressionMethod = (Ionic.Zip.CompressionMethod)(int)DefaultCompressionMethod;
                    entry.LastModified = source.LastWriteDateTime;
                    entry.Attributes = source.Attributes;
                    entry.Comment = item.Comment;
                    if (!string.IsNullOrEmpty(DefaultEncryptionPassword))
                    {
                        entry.Password = DefaultEncryptionPassword;
                        entry.Encryption = DefaultEncryptionMethod == EncryptionMethod.WinZipAes
                            ? EncryptionAlgorithm.WinZipAes256
                            : EncryptionAlgorithm.PkzipWeak;
                    }
                }
                zip.Save(path);
            }
        }

        // Writes out one file's contents, decrypted with DefaultDecryptionPassword.
        internal void Extract(string entryName, Stream destination)
        {
            using (var zip = ZipFile.Read(path))
            {
                try
                {
                    zip[entryName].ExtractWithPassword(destination, DefaultDecryptionPassword);
                }
                catch (BadPasswordException e)
                {
                    throw new InvalidDecryptionPasswordException(entryName + " in " + path + ": " + e.Message, e);
                }
            }
        }
    }

    // A file in a zip archive, as it was when listed.
    public class ZippedFile : AbstractFile
    {
        private readonly ZipArchive archive;
        private readonly string path;
        private readonly ZipEntry entry;

        internal ZippedFile(ZipArchive archive, string path, ZipEntry entry)
        {
            this.archive = archive;
            this.path = path;
            this.entry = entry;
            Comment = entry?.Comment ?? "";
        }

        // The path inside the archive.
        public override string FullName => path;
        public override bool Exists => entry != null;
        public override FileAttributes Attributes => entry?.Attributes ?? 0;
        public override long Size => entry?.UncompressedSize ?? 0;
        public long CompressedSize => entry?.CompressedSize ?? 0;
        public override DateTime LastWriteDateTime => entry?.LastModified ?? DateTime.MinValue;

        // A comment set here is stored with the contents next copied into this file.
        public string Comment { get; set; }

        internal override void WriteTo(Stream destination)
        {
            archive.Extract(path, destination);
        }

        internal void Receive(AbstractFile source, bool replaceExistingFiles)
        {
            archive.Receive(new[] { new FolderItem(path, source, Comment) }, replaceExistingFiles);
        }
    }

    public static class QuickZip
    {
        // Zips files, and the files in folders (below them too when recursive), into the zip file, which
        // is created when missing. With preservePaths an entry keeps the file's full path less its root
        // (so unzipping into the root puts the file back); without, only the file name.
        public static void Zip(string zipFileName, bool replaceExistingFiles, bool recursive, bool preservePaths, params string[] filesToZip)
        {
            var items = new List<FolderItem>();
            var option = recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;
            foreach (string name in filesToZip)
            {
                string full = DiskFile.DiskPath(name);
                var files = Directory.Exists(full) ? Directory.EnumerateFiles(full, "*", option) : new[] { full };
                foreach (string file in files)
                {
                    string entryName = preservePaths ? file.Substring(Path.GetPathRoot(file).Length) : Path.GetFileName(file);
                    items.Add(new FolderItem(entryName.Replace(Path.DirectorySeparatorChar, '/'), new DiskFile(file)));
                }
            }
            new ZipArchive(new DiskFile(zipFileName)).Receive(items, replaceExistingFiles);
        }
    }

    public class InvalidDecryptionPasswordException : FileSystemIOException
    {
        public InvalidDecryptionPasswordException(string message, Exception inner) : base(message, inner) { }
    }
}
