// A stand-in for the Visual Studio host that gives the package only what it asks for.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell.Interop;

namespace VisualStudio.Host
{
    /// <summary>
    /// Answers the IVsHierarchy members BelveNex.SolutionEnumerator calls (GetProperty for the child and
    /// sibling chain, Name and ExtObject; GetNestedHierarchy; GetCanonicalName) for the solution node and for
    /// each project: the solution's children are its projects, each a nested hierarchy whose children are
    /// the project's files. ExtObject is the EnvDTE object of the node. Other properties are not given.
    /// </summary>
    internal sealed class SolutionHierarchy
    {
        private const uint Root = VSConstants.VSITEMID_ROOT;
        private const uint Nil = VSConstants.VSITEMID_NIL;

        private readonly Node _root;
        private readonly List<Node> _children;

        private SolutionHierarchy(Node root, IEnumerable<Node> children)
        {
            _root = root;
            _children = children.ToList();
        }

        /// <summary>The SVsSolution service: the solution node, an IVsSolution and an IVsHierarchy.</summary>
        internal static IVsSolution Make(SolutionFolder solution)
        {
            IEnumerable<Node> projects = solution.ProjectList.Select(project => new Node(
                project.Name, project.FullName, project.Face,
                StandIn.Make<IVsHierarchy>(new SolutionHierarchy(
                    new Node(project.Name, project.FullName, project.Face, null),
                    project.Items.Select(item => new Node(item.Name, item.Path, item.Face, null))))));
            string fullName = solution.FullName;
            var root = new Node(System.IO.Path.GetFileNameWithoutExtension(fullName), fullName, solution.Face, null);
            return StandIn.Make<IVsSolution>(new SolutionHierarchy(root, projects), typeof(IVsHierarchy));
        }

        public int GetProperty(uint itemid, int propid, out object pvar)
        {
            switch ((__VSHPROPID)propid)
            {
                case __VSHPROPID.VSHPROPID_FirstChild:
                case __VSHPROPID.VSHPROPID_FirstVisibleChild:
                    pvar = itemid == Root && _children.Count > 0 ? 1u : Nil;
                    return VSConstants.S_OK;
                case __VSHPROPID.VSHPROPID_NextSibling:
                case __VSHPROPID.VSHPROPID_NextVisibleSibling:
                    pvar = itemid != Root && itemid < _children.Count ? itemid + 1 : Nil;
                    return VSConstants.S_OK;
                case __VSHPROPID.VSHPROPID_Name:
                    pvar = NodeOf(itemid).Name;
                    return VSConstants.S_OK;
                case __VSHPROPID.VSHPROPID_ExtObject:
                    pvar = NodeOf(itemid).ExtObject;
                    return VSConstants.S_OK;
                default:
                    pvar = null;
                    return VSConstants.DISP_E_MEMBERNOTFOUND;
            }
        }

        public int GetNestedHierarchy(uint itemid, ref Guid iidHierarchyNested, out IntPtr ppHierarchyNested, out uint pitemidNested)
        {
            IVsHierarchy nested = NodeOf(itemid).Nested;
            if (nested == null)
            {
                ppHierarchyNested = IntPtr.Zero;
                pitemidNested = Nil;
                return VSConstants.E_FAIL;
            }
            ppHierarchyNested = Marshal.GetIUnknownForObject(nested);
            pitemidNested = Root;
            return VSConstants.S_OK;
        }

        public int GetCanonicalName(uint itemid, out string pbstrName)
        {
            pbstrName = NodeOf(itemid).Path;
            return VSConstants.S_OK;
        }

        private Node NodeOf(uint itemid) => itemid == Root ? _root : _children[(int)itemid - 1];

        private sealed class Node
        {
            internal Node(string name, string path, object extObject, IVsHierarchy nested)
            {
                Name = name;
                Path = path;
                ExtObject = extObject;
                Nested = nested;
            }

            internal string Name { get; }
            internal string Path { get; }
            internal object ExtObject { get; }
            internal IVsHierarchy Nested { get; }
        }
    }
}
