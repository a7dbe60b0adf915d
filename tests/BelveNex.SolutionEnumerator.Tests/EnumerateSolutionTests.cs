using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using BelveNex.Controls;
using BelveNex.SolutionEnumerator;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.Shell.Interop;
using Xunit;

public class EnumerateSolutionTests
{
    [Fact]
    public void LoadSolutionHandsEachHierarchyNodeToChangedUnderItsParent()
    {
        string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(Path.Combine(folder, "App"));
        File.WriteAllText(Path.Combine(folder, "Demo.sln"), "");
        File.WriteAllText(Path.Combine(folder, "App", "App.vbproj"), "<Project />");
        File.WriteAllText(Path.Combine(folder, "App", "Module1.vb"), "Module Module1\nEnd Module\n");
        File.WriteAllText(Path.Combine(folder, "App", "Form1.vb"), "Class Form1\nEnd Class\n");

        var host = new VisualStudio.Host.HostServiceProvider(folder);
        var roots = new List<TreeNode>();
        var enumerator = new EnumerateSolution(host.Dte, new SortedList(), Path.GetTempPath(), false);
        enumerator.Changed += (TreeNode parent, out TreeNode node, object item, string name) =>
        {
            node = new TreeNode { Text = name, Tag = item };
            if (parent == null) roots.Add(node); else parent.Nodes.Add(node);
        };
        enumerator.LoadSolution(false, true);

        TreeNode project = Assert.Single(Assert.Single(roots).Nodes);
        Assert.Equal("App", project.Text);
        Assert.Equal(new[] { "Form1.vb", "Module1.vb" }, project.Nodes.Select(n => n.Text).OrderBy(t => t));
        Assert.All(project.Nodes, n => Assert.Equal(2, n.Level));
    }

    [Fact]
    public void LoadSolutionTakesTheBlankImageForAFileWithoutExtensionInAFolderWithADot()
    {
        string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "My.App");
        Directory.CreateDirectory(folder);
        File.WriteAllText(Path.Combine(folder, "My.App.vbproj"), "<Project />");
        File.WriteAllText(Path.Combine(folder, "README"), "");

        var host = new VisualStudio.Host.HostServiceProvider(Path.GetDirectoryName(folder));
        var nodes = new List<TreeNode>();
        var images = new SortedList { { "_blank__Closed", "blank.gif" } };
        var enumerator = new EnumerateSolution(host.Dte, images, Path.GetTempPath(), false);
        enumerator.Changed += (TreeNode parent, out TreeNode node, object item, string name) =>
        {
            node = new TreeNode { Text = name };
            nodes.Add(node);
        };
        enumerator.LoadSolution(false, true);

        Assert.Equal("blank.gif", nodes.Single(n => n.Text == "README").ImageFilename);
    }

    [Fact]
    public void LoadSolutionTakesChildItemIdsBoxedAsNegativeInts()
    {
        string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "App");
        Directory.CreateDirectory(folder);
        File.WriteAllText(Path.Combine(folder, "App.vbproj"), "<Project />");

        var host = new VisualStudio.Host.HostServiceProvider(Path.GetDirectoryName(folder));
        var solution = (IVsHierarchy)new HighItemIds((IVsHierarchy)host.GetService(typeof(SVsSolution))).GetTransparentProxy();
        var names = new List<string>();
        var enumerator = new EnumerateSolution(host.Dte, new SortedList(), Path.GetTempPath(), false);
        enumerator.Changed += (TreeNode parent, out TreeNode node, object item, string name) =>
        {
            node = new TreeNode { Text = name };
            names.Add(name);
        };
        typeof(EnumerateSolution).GetMethod("ProcessHierarchy", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(enumerator, new object[] { solution, null, false, true });

        Assert.Contains("App", names);
    }

    // The solution's hierarchy handing its child item ids boxed as ints with the high bit set, as ids that are addresses are.
    private sealed class HighItemIds : RealProxy
    {
        private readonly IVsHierarchy _hierarchy;

        internal HighItemIds(IVsHierarchy hierarchy) : base(typeof(IVsHierarchy))
        {
            _hierarchy = hierarchy;
        }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            object[] args = call.Args;
            if (args[0] is uint id && id > 0x80000000u && id < VSConstants.VSITEMID_ROOT) args[0] = id - 0x80000000u;
            object result = call.MethodBase.Invoke(_hierarchy, args);
            if (call.MethodName == "GetProperty" && args[2] is uint child && child != VSConstants.VSITEMID_NIL) args[2] = (int)(child + 0x80000000u);
            return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
        }
    }
}
