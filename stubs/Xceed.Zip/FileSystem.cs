// Stand-in for Xceed.FileSystem (part of Xceed Zip for .NET, not served): disk and memory files and
// folders with only the members the workspace part (008) calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Xceed.FileSystem
{
    public enum ItemExceptionAction { Abort, Ignore }

    public class ItemExceptionEventArgs : EventArgs
    {
        internal ItemExceptionEventArgs(FileSystemItem item) { CurrentItem = item; }
        public FileSystemItem CurrentItem { get; }
        public ItemExceptionAction Action { get; set; } = ItemExceptionAction.Abort;
    }

    public delegate void ItemExceptionEventHandler(object sender, ItemExceptionEventArgs e);

    public class FileSystemEvents
    {
        public event ItemExceptionEventHandler ItemException;

        // True when a handler chose to go on past the failing item.
        internal static bool Ignore(FileSystemEvents events, FileSystemItem item)
        {
            var args = new ItemExceptionEventArgs(item);
            events?.ItemException?.Invoke(events, args);
            return args.Action == ItemExceptionAction.Ignore;
        }
    }

    public class FileSystemInternalException : Exception
    {
        public FileSystemInternalException(string message, Exception inner) : base(message, inner) { }
    }

    public interface IBatchUpdateable
    {
        void BeginUpdate();
        void EndUpdate();
    }

    public class Progression
    {
        internal Progression(long total, long processed) { Total = total; Processed = processed; }
        public long Total { get; }
        public long Processed { get; }
        public byte Percent => Total <= 0 ? (byte)100 : (byte)(Processed * 100 / Total);
    }

    public class ByteProgressionEventArgs : EventArgs
    {
        internal ByteProgressionEventArgs(Progression bytes) { AllFilesBytes = bytes; }
        public Progression AllFilesBytes { get; }
    }

    public class ItemProgressionEventArgs : EventArgs
    {
        internal ItemProgressionEventArgs(Progression items) { AllItems = items; }
        public Progression AllItems { get; }
    }

    public abstract class FileSystemItem
    {
        public abstract string Name { get; }
        public abstract string FullName { get; }
        public abstract bool Exists { get; }
        public abstract AbstractFolder ParentFolder { get; }
        public abstract void Create();
        public abstract void Delete();
    }

    public abstract class AbstractFile : FileSystemItem
    {
        public Stream OpenRead(FileSystemEvents events, object userData)
        {
            try { return OpenReadCore(); }
            catch (Exception ex) when (!(ex is Zip.InvalidDecryptionPasswordException) && FileSystemEvents.Ignore(events, this)) { return new MemoryStream(new byte[0], false); }
        }

        public Stream OpenWrite(bool overwrite)
        {
            if (Exists && !overwrite) throw new IOException($"'{FullName}' already exists.");
            return OpenWriteCore();
        }

        public void CopyTo(AbstractFile destination, bool replaceExistingFiles)
        {
            byte[] data;
            using (var input = OpenRead(null, null)) data = ReadAll(input);
            using (var output = destination.OpenWrite(replaceExistingFiles)) output.Write(data, 0, data.Length);
        }

        protected abstract Stream OpenReadCore();
        protected abstract Stream OpenWriteCore();

        internal static byte[] ReadAll(Stream stream)
        {
            var buffer = new MemoryStream();
            stream.CopyTo(buffer);
            return buffer.ToArray();
        }
    }

    public abstract class AbstractFolder : FileSystemItem
    {
        public abstract AbstractFile CreateFile(string name, bool overwrite);
        public abstract AbstractFolder CreateFolder(string name);
        protected abstract IEnumerable<FileSystemItem> Children { get; }

        public FileSystemItem[] GetItems(FileSystemEvents events, object userData, bool recursive)
        {
            var items = new List<FileSystemItem>();
            try
            {
                foreach (var item in Children.ToList())
                {
                    items.Add(item);
                    if (recursive && item is AbstractFolder folder) items.AddRange(folder.GetItems(events, userData, true));
                }
            }
            catch (Exception) when (FileSystemEvents.Ignore(events, this)) { }
            return items.ToArray();
        }

        public void CopyFilesTo(AbstractFolder destination, bool recursive, bool replaceExistingFiles)
        {
            foreach (var item in Children.ToList())
            {
                if (item is AbstractFile file) file.CopyTo(destination.CreateFile(file.Name, replaceExistingFiles), replaceExistingFiles);
                else if (recursive && item is AbstractFolder folder) folder.CopyFilesTo(destination.CreateFolder(folder.Name), true, replaceExistingFiles);
            }
        }
    }

    public class DiskFile : AbstractFile
    {
        private readonly string mPath;
        public DiskFile(string fullName) { mPath = Path.GetFullPath(fullName); }
        public override string Name => Path.GetFileName(mPath);
        public override string FullName => mPath;
        public override bool Exists => File.Exists(mPath);
        public override AbstractFolder ParentFolder => new DiskFolder(Path.GetDirectoryName(mPath));
        public override void Create() { Directory.CreateDirectory(Path.GetDirectoryName(mPath)); File.Create(mPath).Dispose(); }
        public override void Delete() { if (Exists) File.Delete(mPath); }
        protected override Stream OpenReadCore() => File.OpenRead(mPath);
        protected override Stream OpenWriteCore() { Directory.CreateDirectory(Path.GetDirectoryName(mPath)); return new FileStream(mPath, FileMode.Create); }
    }

    public class DiskFolder : AbstractFolder
    {
        private readonly string mPath;
        public DiskFolder(string fullName) { mPath = Path.GetFullPath(fullName).TrimEnd(Path.DirectorySeparatorChar); }
        public override string Name => Path.GetFileName(mPath);
        public override string FullName => mPath;
        public override bool Exists => Directory.Exists(mPath);
        public override AbstractFolder ParentFolder => Path.GetDirectoryName(mPath) is string parent ? new DiskFolder(parent) : null;
        public override void Create() => Directory.CreateDirectory(mPath);
        public override void Delete() { if (Exists) Directory.Delete(mPath, true); }

        public override AbstractFile CreateFile(string name, bool overwrite)
        {
            var file = new DiskFile(Path.Combine(mPath, name));
            if (file.Exists && !overwrite) throw new IOException($"'{file.FullName}' already exists.");
            file.Create();
            return file;
        }

        public override AbstractFolder CreateFolder(string name)
        {
            var folder = new DiskFolder(Path.Combine(mPath, name));
            folder.Create();
            return folder;
        }

        protected override IEnumerable<FileSystemItem> Children =>
            Directory.GetDirectories(mPath).Select(d => (FileSystemItem)new DiskFolder(d))
                .Concat(Directory.GetFiles(mPath).Select(f => new DiskFile(f)));
    }

    public class MemoryFile : AbstractFile
    {
        private byte[] mData;
        private readonly string mName;
        private MemoryFolder mParent;

        public MemoryFile() : this(null, Guid.NewGuid().ToString("N")) { }
        internal MemoryFile(MemoryFolder parent, string name) { mParent = parent; mName = name; }

        public override string Name => mName;
        public override string FullName => mParent == null ? mName : mParent.FullName + "\\" + mName;
        public override bool Exists => mData != null;
        public override AbstractFolder ParentFolder => mParent;
        public override void Create() => mData = new byte[0];
        public override void Delete() { mData = null; mParent?.Remove(this); mParent = null; }
        protected override Stream OpenReadCore() => new MemoryStream(mData ?? throw new FileNotFoundException(FullName), false);
        protected override Stream OpenWriteCore() => new CommitStream(data => mData = data);
    }

    public class MemoryFolder : AbstractFolder
    {
        private readonly Dictionary<string, FileSystemItem> mItems = new Dictionary<string, FileSystemItem>(StringComparer.OrdinalIgnoreCase);
        private readonly string mName;
        private MemoryFolder mParent;

        public MemoryFolder() : this(null, Guid.NewGuid().ToString("N")) { }
        private MemoryFolder(MemoryFolder parent, string name) { mParent = parent; mName = name; }

        public override string Name => mName;
        public override string FullName => mParent == null ? "memory:\\" + mName : mParent.FullName + "\\" + mName;
        public override bool Exists => true;
        public override AbstractFolder ParentFolder => mParent;
        public override void Create() { }
        public override void Delete() { mItems.Clear(); mParent?.Remove(this); mParent = null; }
        internal void Remove(FileSystemItem item) => mItems.Remove(item.Name);
        protected override IEnumerable<FileSystemItem> Children => mItems.Values;

        public override AbstractFile CreateFile(string name, bool overwrite)
        {
            if (mItems.ContainsKey(name) && !overwrite) throw new IOException($"'{name}' already exists.");
            var file = new MemoryFile(this, name);
            file.Create();
            mItems[name] = file;
            return file;
        }

        public override AbstractFolder CreateFolder(string name)
        {
            if (mItems.TryGetValue(name, out var existing) && existing is AbstractFolder folder) return folder;
            var created = new MemoryFolder(this, name);
            mItems[name] = created;
            return created;
        }
    }

    // A write stream whose bytes are handed on once, when it is closed.
    internal class CommitStream : MemoryStream
    {
        private Action<byte[]> mCommit;
        public CommitStream(Action<byte[]> commit) { mCommit = commit; }
        protected override void Dispose(bool disposing)
        {
            var commit = mCommit;
            mCommit = null;
            if (disposing && commit != null) commit(ToArray());
            base.Dispose(disposing);
        }
    }
}
