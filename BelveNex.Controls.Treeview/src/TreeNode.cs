using System;
using System.Collections.Specialized;

namespace BelveNex.Controls
{
    /// <summary>A node of the solution tree: a plain class, so that the solution enumerator fills it without a window.</summary>
    public class TreeNode
    {
        public TreeNode()
        {
            Nodes = new SortableObservableCollection();
            Nodes.CollectionChanged += Nodes_CollectionChanged;
        }

        public string Text { get; set; }
        public object Tag { get; set; }
        public string ImageFilename { get; set; } = "";
        public bool hasChildren { get; set; }
        public bool isPopulated { get; set; }
        public bool IsSorted { get; set; }
        public bool IsRendered { get; set; }
        public bool IsChecked { get; set; }
        public int SortSequence { get; set; }
        public TreeNode Parent { get; set; }
        public SortableObservableCollection Nodes { get; private set; }

        // Depth in the tree: 0 for a root node
        public int Level
        {
            get
            {
                return Parent == null ? 0 : Parent.Level + 1;
            }
        }

        // Folders (nodes with children) first, then by name ignoring case
        public void SortChildrenByFolderThenByName()
        {
            Nodes.Sort(CompareFolderThenName);
            for (int i = 0; i < Nodes.Count; i++)
            {
                Nodes[i].SortSequence = i;
            }
            IsSorted = true;
        }

        private static int CompareFolderThenName(TreeNode x, TreeNode y)
        {
            bool xIsFolder = x.hasChildren || x.Nodes.Count > 0;
            bool yIsFolder = y.hasChildren || y.Nodes.Count > 0;
            if (xIsFolder != yIsFolder)
            {
                return xIsFolder ? -1 : 1;
            }
            return string.Compare(x.Text, y.Text, StringComparison.CurrentCultureIgnoreCase);
        }

        // A node added to Nodes gets this node as its parent
        private void Nodes_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null)
            {
                foreach (TreeNode node in e.NewItems)
                {
                    node.Parent = this;
                }
            }
        }
    }
}
