using System.Linq;
using Xunit;

namespace BelveNex.Controls.Tests
{
    public class TreeNodeTests
    {
        private static TreeNode Add(TreeNode parent, string text, bool hasChildren = false)
        {
            TreeNode node = new TreeNode { Text = text, hasChildren = hasChildren };
            parent.Nodes.Add(node);
            return node;
        }

        [Fact]
        public void SortPutsFoldersFirstThenNamesIgnoringCase()
        {
            TreeNode project = new TreeNode { Text = "App" };
            Add(project, "zeta.vb");
            Add(project, "Properties", true);
            Add(project, "Alpha.vb");
            TreeNode models = Add(project, "models", true);
            Add(models, "Order.vb");

            project.SortChildrenByFolderThenByName();

            Assert.Equal(new[] { "models", "Properties", "Alpha.vb", "zeta.vb" }, project.Nodes.Select(n => n.Text));
            Assert.Equal(new[] { 0, 1, 2, 3 }, project.Nodes.Select(n => n.SortSequence));
            Assert.True(project.IsSorted);
            Assert.False(models.IsSorted);
            Assert.Same(project, models.Parent);
            Assert.Equal(new[] { 0, 1, 2 }, new[] { project.Level, models.Level, models.Nodes[0].Level });
        }
    }
}
