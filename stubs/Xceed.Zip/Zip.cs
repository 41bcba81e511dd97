// Stand-in for Xceed.Zip and Xceed.Compression (Xceed Zip for .NET, not served): a zip archive seen as
// a folder of zipped files, with only the members the workspace part (008) calls. DotNetZip reads and
// writes the archive, including its password encryption.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Ionic.Zip;
using Xceed.FileSystem;

namespace Xceed.Compression
{
    public enum CompressionMethod { Deflated = 8 }
    public enum CompressionLevel { Normal = 6 }
}

namespace Xceed.Zip
{
    using Xceed.Compression;

    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public class InvalidDecryptionPasswordException : Exception
    {
        public InvalidDecryptionPasswordException(string message, Exception inner) : base(message, inner) { }
    }

    public delegate void ByteProgressionEventHandler(object sender, ByteProgressionEventArgs e);
    public delegate void ItemProgressionEventHandler(object sender, ItemProgressionEventArgs e);

    public class ZipEvents : FileSystemEvents
    {
        public event ByteProgressionEventHandler BuildingZipByteProgression;
        public event ItemProgressionEventHandler ReadingZipItemProgression;
        internal void OnBuilding(long total, long processed) => BuildingZipByteProgression?.Invoke(this, new ByteProgressionEventArgs(new Progression(total, processed)));
        internal void OnReading(long total, long processed) => ReadingZipItemProgression?.Invoke(this, new ItemProgressionEventArgs(new Progression(total, processed)));
    }

    public class ZippedFolder : AbstractFolder
    {
        internal readonly ZipArchive Archive;
        internal readonly string Prefix; // entry name prefix, "" or "folder/"

        internal ZippedFolder(ZipArchive archive, string prefix) { Archive = archive ?? (ZipArchive)this; Prefix = prefix; }

        public override string Name => Prefix.Length == 0 ? Archive.File.Name : Prefix.TrimEnd('/').Split('/').Last();
        public override string FullName => Archive.File.FullName + "\\" + Prefix.TrimEnd('/').Replace('/', '\\');
        public override bool Exists => Prefix.Length == 0 || Archive.EntryNames.Any(n => n.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase));
        public override AbstractFolder ParentFolder => Prefix.Length == 0 ? Archive.File.ParentFolder : Archive.Folder(ZipArchive.ParentPrefix(Prefix));
        public override void Create() { if (!Exists) Archive.AddFolder(Prefix); }
        public override void Delete() => Archive.Remove(Prefix);

        public override AbstractFile CreateFile(string name, bool overwrite)
        {
            var file = new ZippedFile(Archive, Prefix + name);
            if (file.Exists && !overwrite) throw new IOException($"'{file.FullName}' already exists.");
            file.Create();
            return file;
        }

        public override AbstractFolder CreateFolder(string name)
        {
            var folder = Archive.Folder(Prefix + name + "/");
            folder.Create();
            return folder;
        }

        protected override IEnumerable<FileSystemItem> Children
        {
            get
            {
                var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                foreach (var entry in Archive.EntryNames.Where(n => n.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase) && n.Length > Prefix.Length))
                {
                    var rest = entry.Substring(Prefix.Length);
                    var slash = rest.IndexOf('/');
                    if (slash < 0) yield return new ZippedFile(Archive, entry);
                    else if (seen.Add(rest.Substring(0, slash))) yield return Archive.Folder(Prefix + rest.Substring(0, slash + 1));
                }
            }
        }
    }

    public class ZippedFile : AbstractFile
    {
        private readonly ZipArchive mArchive;
        private readonly string mEntry;

        internal ZippedFile(ZipArchive archive, string entry) { mArchive = archive; mEntry = entry; }

        public override string Name => mEntry.Split('/').Last();
        public override string FullName => mArchive.File.FullName + "\\" + mEntry.Replace('/', '\\');
        public override bool Exists => mArchive.Zip.ContainsEntry(mEntry);
        public override AbstractFolder ParentFolder => mArchive.Folder(ZipArchive.ParentPrefix(mEntry));
        public bool Encrypted => Exists && mArchive.Zip[mEntry].UsesEncryption;
        public override void Create() => mArchive.Write(mEntry, new byte[0], mArchive.DefaultEncryptionPassword);
        public override void Delete() => mArchive.Remove(mEntry);

        public Stream OpenRead(FileSystemEvents events, object userData, string password) => new MemoryStream(mArchive.Read(mEntry, password), false);

        public Stream OpenWrite(bool overwrite, CompressionMethod method, CompressionLevel level, string password)
        {
            if (Exists && !overwrite) throw new IOException($"'{FullName}' already exists.");
            return new CommitStream(data => mArchive.Write(mEntry, data, password));
        }

        protected override Stream OpenReadCore() => new MemoryStream(mArchive.Read(mEntry, mArchive.DefaultDecryptionPassword), false);
        protected override Stream OpenWriteCore() => new CommitStream(data => mArchive.Write(mEntry, data, mArchive.DefaultEncryptionPassword));
    }

    // The archive held in a file. Changes are written back to the file at once, or at the end of a
    // batch update.
    public class ZipArchive : ZippedFolder, IBatchUpdateable
    {
        public static AbstractFolder DefaultTempFolder { get; set; }

        internal readonly AbstractFile File;
        internal ZipFile Zip;
        private int mUpdates;

        public ZipArchive(AbstractFile zipFile) : this(null, null, zipFile) { }

        public ZipArchive(ZipEvents events, object userData, AbstractFile zipFile) : base(null, "")
        {
            File = zipFile;
            byte[] data = null;
            if (zipFile.Exists)
                using (var input = zipFile.OpenRead(events, userData)) data = AbstractFile.ReadAll(input);
            Zip = data == null || data.Length == 0 ? new ZipFile() : ZipFile.Read(new MemoryStream(data));
            var count = Zip.Count;
            for (var i = 1; i <= count; i++) events?.OnReading(count, i);
        }

        public string DefaultEncryptionPassword { get; set; }
        public string DefaultDecryptionPassword { get; set; }

        internal IEnumerable<string> EntryNames => Zip.EntryFileNames.ToList();

        public void BeginUpdate() => mUpdates++;
        public void EndUpdate() => EndUpdate(null, null);

        public void EndUpdate(ZipEvents events, object userData)
        {
            if (mUpdates > 0) mUpdates--;
            if (mUpdates == 0) Save(events);
        }

        internal ZippedFolder Folder(string prefix) => prefix.Length == 0 ? this : new ZippedFolder(this, prefix);

        internal static string ParentPrefix(string entry)
        {
            var slash = entry.TrimEnd('/').LastIndexOf('/');
            return slash < 0 ? "" : entry.Substring(0, slash + 1);
        }

        internal byte[] Read(string entry, string password)
        {
            var item = Zip[entry] ?? throw new FileNotFoundException(entry);
            var output = new MemoryStream();
            try
            {
                if (item.UsesEncryption) item.ExtractWithPassword(output, password);
                else item.Extract(output);
            }
            catch (BadPasswordException ex) { throw new InvalidDecryptionPasswordException("Invalid decryption Password", ex); }
            return output.ToArray();
        }

        internal void Write(string entry, byte[] data, string password)
        {
            if (Zip.ContainsEntry(entry)) Zip.RemoveEntry(entry);
            var item = Zip.AddEntry(entry, data);
            if (!string.IsNullOrEmpty(password))
            {
                item.Password = password;
                item.Encryption = EncryptionAlgorithm.PkzipWeak;
            }
            Changed();
        }

        internal void AddFolder(string prefix)
        {
            Zip.AddDirectoryByName(prefix.TrimEnd('/'));
            Changed();
        }

        internal void Remove(string entryOrPrefix)
        {
            foreach (var name in EntryNames.Where(n => n.Equals(entryOrPrefix, StringComparison.OrdinalIgnoreCase)
                                                    || (entryOrPrefix.EndsWith("/") && n.StartsWith(entryOrPrefix, StringComparison.OrdinalIgnoreCase))))
                Zip.RemoveEntry(name);
            Changed();
        }

        private void Changed()
        {
            if (mUpdates == 0) Save(null);
        }

        private void Save(ZipEvents events)
        {
            var output = new MemoryStream();
            if (events != null)
                Zip.SaveProgress += (sender, e) => { if (e.EventType == ZipProgressEventType.Saving_EntryBytesRead) events.OnBuilding(e.TotalBytesToTransfer, e.BytesTransferred); };
            Zip.Save(output);
            var data = output.ToArray();
            using (var stream = File.OpenWrite(true)) stream.Write(data, 0, data.Length);
            Zip = ZipFile.Read(new MemoryStream(data));
        }
    }
}
