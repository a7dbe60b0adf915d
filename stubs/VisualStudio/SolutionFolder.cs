// A stand-in for the Visual Studio host that gives the package only what it asks for.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using EnvDTE;

namespace VisualStudio.Host
{
    /// <summary>
    /// Answers EnvDTE.Solution over a folder of real files: one project per project file found under the
    /// folder (*.vbproj, *.csproj, *.vcxproj), each holding the files under its own folder that no deeper
    /// project holds. Folders named bin or obj and folders whose name starts with a dot are left out, as
    /// SDK-style projects leave them out. The active document, when given, is the one open document, and
    /// its project item is the one selected item.
    /// </summary>
    internal sealed class SolutionFolder
    {
        private static readonly string[] ProjectExtensions = { ".vbproj", ".csproj", ".vcxproj" };
        private readonly string _folder;

        internal SolutionFolder(string folder, string activeDocumentPath)
        {
            ProjectList = new List<ProjectFolder>();
            if (folder != null)
            {
                _folder = Path.GetFullPath(folder);
                List<string> files = FilesUnder(_folder).ToList();
                List<string> projectFiles = files.Where(f => ProjectExtensions.Contains(Path.GetExtension(f).ToLowerInvariant())).ToList();
                List<string> projectFolders = projectFiles.Select(Path.GetDirectoryName).Distinct().ToList();
                foreach (string projectFile in projectFiles)
                {
                    string projectFolder = Path.GetDirectoryName(projectFile);
                    IEnumerable<string> own = files.Where(f => !projectFiles.Contains(f) &&
                        projectFolders.Where(d => f.StartsWith(d + Path.DirectorySeparatorChar, StringComparison.Ordinal))
                                      .OrderByDescending(d => d.Length).FirstOrDefault() == projectFolder);
                    ProjectList.Add(new ProjectFolder(this, projectFile, own));
                }
            }
            Face = StandIn.Make<Solution>(this);
            Projects = StandIn.Make<Projects>(new ItemList(ProjectList.Select(p => (object)p.Face)));

            if (activeDocumentPath != null)
            {
                string path = Path.GetFullPath(activeDocumentPath);
                ActiveItem = ProjectList.SelectMany(p => p.Items).FirstOrDefault(i => i.Path == path);
                ActiveDocument = new OpenDocument(path, ActiveItem);
            }
            var selected = new List<object>();
            if (ActiveItem != null)
            {
                selected.Add(StandIn.Make<SelectedItem>(new SelectedFile(ActiveItem)));
            }
            Selection = StandIn.Make<SelectedItems>(new ItemList(selected));
        }

        internal Solution Face { get; }
        internal List<ProjectFolder> ProjectList { get; }
        internal OpenDocument ActiveDocument { get; }
        internal FileItem ActiveItem { get; }
        internal SelectedItems Selection { get; }

        /// <summary>The solution file in the folder, else the folder itself; "" without a folder.</summary>
        public string FullName =>
            _folder == null ? "" : Directory.GetFiles(_folder, "*.sln").OrderBy(f => f, StringComparer.Ordinal).FirstOrDefault() ?? _folder;

        public Projects Projects { get; }

        private static IEnumerable<string> FilesUnder(string folder)
        {
            foreach (string file in Directory.GetFiles(folder).OrderBy(f => f, StringComparer.Ordinal))
            {
                yield return file;
            }
            foreach (string sub in Directory.GetDirectories(folder).OrderBy(d => d, StringComparer.Ordinal))
            {
                string name = Path.GetFileName(sub);
                if (name == "bin" || name == "obj" || name.StartsWith(".", StringComparison.Ordinal))
                {
                    continue;
                }
                foreach (string file in FilesUnder(sub))
                {
                    yield return file;
                }
            }
        }
    }

    /// <summary>Answers EnvDTE.Project: a project file and the files it holds.</summary>
    internal sealed class ProjectFolder
    {
        internal ProjectFolder(SolutionFolder solution, string projectFile, IEnumerable<string> files)
        {
            FullName = projectFile;
            Face = StandIn.Make<Project>(this);
            Items = files.Select(f => new FileItem(solution, f)).ToList();
            ProjectItems = StandIn.Make<ProjectItems>(new ItemList(Items.Select(i => (object)i.Face)));
        }

        internal Project Face { get; }
        internal List<FileItem> Items { get; }

        public string Name => Path.GetFileNameWithoutExtension(FullName);

        public string FullName { get; }

        public ProjectItems ProjectItems { get; }
    }

    /// <summary>Answers EnvDTE.ProjectItem: one file of a project.</summary>
    internal sealed class FileItem
    {
        private readonly SolutionFolder _solution;

        internal FileItem(SolutionFolder solution, string path)
        {
            _solution = solution;
            Path = path;
            Face = StandIn.Make<ProjectItem>(this);
            ProjectItems = StandIn.Make<ProjectItems>(new ItemList(Enumerable.Empty<object>()));
        }

        internal ProjectItem Face { get; }
        internal string Path { get; }

        public string Name => System.IO.Path.GetFileName(Path);

        public string get_FileNames(short index) => Path;

        public short FileCount => 1;

        /// <summary>A file has no items below it.</summary>
        public ProjectItems ProjectItems { get; }

        /// <summary>The open document of this file: only the active document is open.</summary>
        public Document Document => _solution.ActiveItem == this ? _solution.ActiveDocument.Face : null;

        public string Kind => Constants.vsProjectItemKindPhysicalFile;

        /// <summary>Only the active document is open, in any view.</summary>
        public bool get_IsOpen(string ViewKind) => _solution.ActiveItem == this;

        /// <summary>A file holds no project and, without a code model, no code elements.</summary>
        public Project SubProject => null;

        public FileCodeModel FileCodeModel => null;
    }

    /// <summary>Answers Projects, ProjectItems and SelectedItems: Count, Item(1-based index), enumeration.</summary>
    internal sealed class ItemList
    {
        private readonly List<object> _items;

        internal ItemList(IEnumerable<object> items)
        {
            _items = items.ToList();
        }

        public int Count => _items.Count;

        public object Item(object index) => _items[Convert.ToInt32(index) - 1];

        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    /// <summary>Answers EnvDTE.SelectedItem: the selected file's project item.</summary>
    internal sealed class SelectedFile
    {
        private readonly FileItem _item;

        internal SelectedFile(FileItem item)
        {
            _item = item;
        }

        public ProjectItem ProjectItem => _item.Face;
    }

    /// <summary>Answers EnvDTE.Document for the active document: its full name, item and text.</summary>
    internal sealed class OpenDocument
    {
        private readonly FileItem _item;

        internal OpenDocument(string path, FileItem item)
        {
            FullName = path;
            _item = item;
            Face = StandIn.Make<Document>(this);
        }

        internal Document Face { get; }

        public string FullName { get; }

        /// <summary>The project item of the file; null when no project holds it.</summary>
        public ProjectItem ProjectItem => _item?.Face;

        /// <summary>"TextDocument" gives the file's text as it is now; no other model is given.</summary>
        public object Object(string ModelKind)
        {
            return ModelKind == "TextDocument" ? StandIn.Make<TextDocument>(new DocumentText(File.ReadAllText(FullName))) : null;
        }
    }

    /// <summary>Answers EnvDTE.TextDocument: points at the start and the end of the text.</summary>
    internal sealed class DocumentText
    {
        private readonly string _text;

        internal DocumentText(string text)
        {
            _text = text;
        }

        public TextPoint StartPoint => StandIn.Make<EditPoint>(new TextPosition(_text, 0));

        public TextPoint EndPoint => StandIn.Make<EditPoint>(new TextPosition(_text, _text.Length));
    }

    /// <summary>Answers EnvDTE.TextPoint and EditPoint: a character offset into the text.</summary>
    internal sealed class TextPosition
    {
        private readonly string _text;
        private readonly int _offset;

        internal TextPosition(string text, int offset)
        {
            _text = text;
            _offset = offset;
        }

        public EditPoint CreateEditPoint() => StandIn.Make<EditPoint>(new TextPosition(_text, _offset));

        /// <summary>The text between this point and the given point.</summary>
        public string GetText(object PointOrCount)
        {
            int other = ((TextPosition)StandIn.TargetOf(PointOrCount))._offset;
            return _text.Substring(Math.Min(_offset, other), Math.Abs(other - _offset));
        }
    }
}
