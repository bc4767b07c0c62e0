// Stand-in for the Word host program as the code drives it through its interop assemblies
// (Microsoft.Office.Interop.Word, Microsoft.Office.Core, Microsoft.Vbe.Interop). There is no Word
// here: documents are opened from disk and kept as they are, so the code that drives Word runs.
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Office.Core;
using Microsoft.Vbe.Interop;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveOptions { wdDoNotSaveChanges = 0, wdSaveChanges = -1, wdPromptToSaveChanges = -2 }

    public class _Application
    {
        public readonly Documents Documents;
        public bool Visible = true;
        public readonly Selection Selection = new Selection();

        public _Application() { Documents = new Documents(this); }

        public Document ActiveDocument { get; internal set; }

        public void Quit(object SaveChanges = null)
        {
            foreach (var d in Documents.Open_.ToArray()) d.Close(SaveChanges);
        }
    }

    public class Application : _Application { }

    public class Documents
    {
        private readonly _Application app;
        internal readonly List<Document> Open_ = new List<Document>();
        internal Documents(_Application app) { this.app = app; }

        public int Count { get { return Open_.Count; } }

        public Document Open(object FileName)
        {
            string path = Convert.ToString(FileName);
            if (!System.IO.File.Exists(path)) throw new FileNotFoundException("Word could not find the document", path);
            var d = new Document { App = app, FullName = path };
            Open_.Add(d);
            app.ActiveDocument = d;
            return d;
        }
    }

    public class _Document
    {
        internal _Application App;
        public string FullName;
        public readonly CommandBars CommandBars = new CommandBars();
        public readonly VBProject VBProject = new VBProject();

        // The whole (textless) document becomes the selection.
        public void Select() { App.Selection.Text = ""; }

        public void Save() { }

        public void Close(object SaveChanges = null)
        {
            App.Documents.Open_.Remove((Document)this);
            if (App.ActiveDocument == this) App.ActiveDocument = App.Documents.Open_.Count > 0 ? App.Documents.Open_[App.Documents.Open_.Count - 1] : null;
        }
    }

    public class Document : _Document { }

    public class Selection
    {
        public string Text = "";
    }

    public class Range
    {
        public string Text = "";
    }

    public class FormField
    {
        public readonly Range Range = new Range();
        public string Result { get { return Range.Text; } }
    }
}

namespace Microsoft.Office.Core
{
    public class CommandBar
    {
        public string Name;
        internal CommandBars Owner;
        public void Delete() { Owner.Bars.Remove(this); }
    }

    public class CommandBars
    {
        internal readonly List<CommandBar> Bars = new List<CommandBar>();

        public CommandBar this[object Index]
        {
            get
            {
                var bar = Index is string ? Bars.Find(b => b.Name == (string)Index) : Bars[Convert.ToInt32(Index) - 1];
                if (bar == null) throw new ArgumentException("Value out of range: no command bar " + Index);
                return bar;
            }
        }
    }
}

namespace Microsoft.Vbe.Interop
{
    public class CodeModule
    {
        private readonly List<string> lines = new List<string>();

        public int CountOfLines { get { return lines.Count; } }

        public string Lines(int StartLine, int Count)
        {
            return string.Join("\r\n", lines.GetRange(StartLine - 1, Math.Max(0, Math.Min(Count, lines.Count - StartLine + 1))));
        }

        public void DeleteLines(int StartLine, int Count = 1) { lines.RemoveRange(StartLine - 1, Count); }

        public void AddFromFile(string FileName) { lines.AddRange(System.IO.File.ReadAllLines(FileName)); }
    }

    public class VBComponent
    {
        public string Name;
        public readonly CodeModule CodeModule = new CodeModule();
    }

    public class VBComponents
    {
        internal readonly List<VBComponent> List = new List<VBComponent> { new VBComponent { Name = "ThisDocument" } };

        public int Count { get { return List.Count; } }

        public VBComponent Item(object Index)
        {
            return Index is string ? List.Find(c => c.Name == (string)Index) : List[Convert.ToInt32(Index) - 1];
        }
    }

    public class VBProject
    {
        public readonly VBComponents VBComponents = new VBComponents();
    }
}
