// Stand-in for Xceed's Xceed.FileSystem namespace, written for this program from its callers: files and
// folders on disk (over System.IO), the file and folder bases that zip and tar items share, the date
// filter and the exceptions the code catches. A path may use '\' (the code's own separator); it is read
// as the platform's separator.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Xceed.FileSystem
{
    public abstract class FileSystemItem
    {
        public abstract string FullName { get; }
        public abstract bool Exists { get; }
        public abstract FileAttributes Attributes { get; }

        // The last part of FullName. Only a disk file can be renamed.
        public string Name
        {
            get
            {
                string full = FullName.TrimEnd('/', '\\');
                return full.Substring(full.LastIndexOfAny(new[] { '/', '\\' }) + 1);
            }
            set { Rename(value); }
        }

        internal virtual void Rename(string name)
        {
            throw new FileSystemNotSupportedException(FullName + " cannot be renamed.");
        }
    }

    public abstract class AbstractFile : FileSystemItem
    {
        public abstract long Size { get; }
        public abstract DateTime LastWriteDateTime { get; }

        internal abstract void WriteTo(Stream destination);

        // Copies the file into the folder under its own name.
        public void CopyTo(AbstractFolder destinationFolder, bool replaceExistingFiles)
        {
            destinationFolder.Receive(new[] { new FolderItem(Name, this) }, replaceExistingFiles);
        }

        // Copies the contents into another file; here only a file of a zip archive takes a copy.
        public void CopyTo(AbstractFile destinationFile, bool replaceExistingFiles)
        {
            if (!(destinationFile is Zip.ZippedFile target))
                throw new FileSystemNotSupportedException(destinationFile.FullName + " cannot be written to.");
            target.Receive(this, replaceExistingFiles);
        }
    }

    public abstract class AbstractFolder : FileSystemItem
    {
        // The files in the folder (and below it when recursive), with their paths relative to it.
        internal abstract IEnumerable<FolderItem> Items(bool recursive);

        // Writes the files at their relative paths. A tar archive is read-only.
        internal virtual void Receive(IEnumerable<FolderItem> files, bool replaceExistingFiles)
        {
            throw new FileSystemNotSupportedException(FullName + " cannot be written to.");
        }

        // A null filter list, or a null filter, lets every file through.
        public AbstractFile[] GetFiles(bool recursive, params DateTimeFilter[] filters)
        {
            var active = (filters ?? new DateTimeFilter[0]).Where(f => f != null).ToList();
            return Items(recursive).Select(i => i.File).Where(f => active.All(d => d.Matches(f))).ToArray();
        }

        // Copies the files, keeping their relative paths.
        public void CopyFilesTo(AbstractFolder destinationFolder, bool recursive, bool replaceExistingFiles)
        {
            destinationFolder.Receive(Items(recursive).ToList(), replaceExistingFiles);
        }
    }

    // A file with its path inside a folder ('/' separated) and, for a zip, the comment stored with it.
    internal sealed class FolderItem
    {
        public readonly string Path;
        public readonly AbstractFile File;
        public readonly string Comment;

        public FolderItem(string path, AbstractFile file, string comment = null)
        {
            Path = path;
            File = file;
            Comment = comment;
        }
    }

    public class DiskFile : AbstractFile
    {
        private string path;

        public DiskFile(string fullName)
        {
            path = DiskPath(fullName);
        }

        internal static string DiskPath(string name)
        {
            return Path.GetFullPath(name.Replace('\\', Path.DirectorySeparatorChar));
        }

        public override string FullName => path;
        public override bool Exists => File.Exists(path);
        public override FileAttributes Attributes => File.GetAttributes(path);
        public override long Size => new FileInfo(path).Length;
        public override DateTime LastWriteDateTime => File.GetLastWriteTime(path);
        public DateTime CreationDateTime => File.GetCreationTime(path);

        internal override void Rename(string name)
        {
            string renamed = Path.Combine(Path.GetDirectoryName(path), name);
            File.Move(path, renamed);
            path = renamed;
        }

        public void Create()
        {
            File.Create(path).Dispose();
        }

        public void Delete()
        {
            File.Delete(path);
        }

        public Stream CreateWrite()
        {
            return new FileStream(path, FileMode.Create, FileAccess.Write);
        }

        internal override void WriteTo(Stream destination)
        {
            using (var source = File.OpenRead(path))
                source.CopyTo(destination);
        }
    }

    public class DiskFolder : AbstractFolder
    {
        private readonly string path;

        // FullName ends with the separator, so a file name can be appended to it.
        public DiskFolder(string fullName)
        {
            string full = DiskFile.DiskPath(fullName);
            path = full.EndsWith(Path.DirectorySeparatorChar.ToString()) ? full : full + Path.DirectorySeparatorChar;
        }

        public override string FullName => path;
        public override bool Exists => Directory.Exists(path);
        public override FileAttributes Attributes => File.GetAttributes(path);

        public void Create()
        {
            Directory.CreateDirectory(path);
        }

        // Deletes the folder and everything in it.
        public void Delete()
        {
            Directory.Delete(path, true);
        }

        internal override IEnumerable<FolderItem> Items(bool recursive)
        {
            var option = recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;
            return Directory.EnumerateFiles(path, "*", option).Select(f =>
                new FolderItem(f.Substring(path.Length).Replace(Path.DirectorySeparatorChar, '/'), new DiskFile(f)));
        }

        internal override void Receive(IEnumerable<FolderItem> files, bool replaceExistingFiles)
        {
            foreach (var item in files)
            {
                string target = Path.Combine(path, item.Path.Replace('/', Path.DirectorySeparatorChar));
                if (File.Exists(target) && !replaceExistingFiles)
                    throw new FileSystemIOException(target + " already exists.");
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                try
                {
                    using (var stream = new FileStream(target, FileMode.Create, FileAccess.Write))
                        item.File.WriteTo(stream);
                }
                catch
                {
                    File.Delete(target);
                    throw;
                }
                File.SetLastWriteTime(target, item.File.LastWriteDateTime);
            }
        }
    }

    // Lets through the files last written between the two dates, both included.
    public class DateTimeFilter
    {
        private readonly DateTime min;
        private readonly DateTime max;

        public DateTimeFilter(DateTime minDateTime, DateTime maxDateTime)
        {
            min = minDateTime;
            max = maxDateTime;
        }

        internal bool Matches(AbstractFile file)
        {
            DateTime date = file.LastWriteDateTime;
            return date >= min && date <= max;
        }
    }

    public class FileSystemIOException : IOException
    {
        public FileSystemIOException(string message, Exception inner = null) : base(message, inner) { }
    }

    public class FileSystemNotSupportedException : NotSupportedException
    {
        public FileSystemNotSupportedException(string message, Exception inner = null) : base(message, inner) { }
    }

    // Caught by the code; nothing here raises it.
    public class FileSystemInternalException : Exception
    {
    }
}
