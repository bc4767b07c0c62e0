// Stand-in for the COM Scripting runtime (scrrun): FileSystemObject, Folder, File, TextStream and
// Dictionary with the members the code calls, doing the file work over System.IO.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace Scripting
{
    [ProgId("Scripting.FileSystemObject")]
    public class FileSystemObject
    {
        // The code builds Windows paths with "\"; on other systems they are turned into local ones.
        internal static string Local(string path)
        {
            return Path.DirectorySeparatorChar == '\\' ? path : path.Replace('\\', Path.DirectorySeparatorChar);
        }

        public bool FileExists(string FileSpec) { return System.IO.File.Exists(Local(FileSpec)); }

        public void DeleteFile(string FileSpec, bool Force = false)
        {
            string path = Local(FileSpec);
            if (!System.IO.File.Exists(path)) throw new FileNotFoundException("File not found", FileSpec);
            if (Force) System.IO.File.SetAttributes(path, FileAttributes.Normal);
            System.IO.File.Delete(path);
        }

        public Folder GetFolder(string FolderPath)
        {
            string path = Local(FolderPath);
            if (!Directory.Exists(path)) throw new DirectoryNotFoundException("Path not found: " + FolderPath);
            return new Folder(path);
        }

        public File GetFile(string FilePath)
        {
            string path = Local(FilePath);
            if (!System.IO.File.Exists(path)) throw new FileNotFoundException("File not found", FilePath);
            return new File(path);
        }
    }

    public class Folder
    {
        public readonly string Path;
        internal Folder(string path) { Path = path; }

        public TextStream CreateTextFile(string FileName, bool Overwrite = true, bool Unicode = false)
        {
            string path = System.IO.Path.Combine(Path, FileSystemObject.Local(FileName));
            var stream = new FileStream(path, Overwrite ? FileMode.Create : FileMode.CreateNew, FileAccess.Write);
            return new TextStream(new StreamWriter(stream, Unicode ? (Encoding)new UnicodeEncoding(false, true) : Encoding.Default));
        }
    }

    public class File
    {
        public readonly string Path;
        internal File(string path) { Path = path; }

        public void Copy(string Destination, bool OverWriteFiles = true)
        {
            System.IO.File.Copy(Path, FileSystemObject.Local(Destination), OverWriteFiles);
        }
    }

    public class TextStream
    {
        private readonly StreamWriter writer;
        internal TextStream(StreamWriter writer) { this.writer = writer; }

        public void Write(string Text) { writer.Write(Text); }
        public void Close() { writer.Close(); }
    }

    [ProgId("Scripting.Dictionary")]
    public class Dictionary
    {
        private readonly Dictionary<object, object> items = new Dictionary<object, object>();

        public void Add(object Key, object Item)
        {
            if (items.ContainsKey(Key)) throw new ArgumentException("This key is already associated with an element of this collection");
            items.Add(Key, Item);
        }

        public bool Exists(object Key) { return items.ContainsKey(Key); }

        public object[] Items() { return new List<object>(items.Values).ToArray(); }
    }
}
