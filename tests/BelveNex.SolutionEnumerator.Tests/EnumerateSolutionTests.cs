using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using BelveNex.Controls;
using BelveNex.SolutionEnumerator;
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
}
