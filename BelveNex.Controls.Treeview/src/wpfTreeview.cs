using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace BelveNex.Controls
{
    /// <summary>A tree view showing TreeNodes; its events hand on the node whose item was expanded, collapsed or selected.</summary>
    public class wpfTreeview : UserControl
    {
        public wpfTreeview()
        {
            Nodes = new SortableObservableCollection();
            NodesImageList = new SortedList();

            HierarchicalDataTemplate template = new HierarchicalDataTemplate(typeof(TreeNode));
            template.ItemsSource = new Binding("Nodes");
            FrameworkElementFactory text = new FrameworkElementFactory(typeof(TextBlock));
            text.SetBinding(TextBlock.TextProperty, new Binding("Text"));
            template.VisualTree = text;

            Tree = new TreeView();
            Tree.ItemTemplate = template;
            Tree.ItemsSource = Nodes;
            Tree.AddHandler(TreeViewItem.ExpandedEvent, new RoutedEventHandler(Item_Expanded));
            Tree.AddHandler(TreeViewItem.CollapsedEvent, new RoutedEventHandler(Item_Collapsed));
            Tree.AddHandler(TreeViewItem.SelectedEvent, new RoutedEventHandler(Item_Selected));
            Content = Tree;
        }

        public event TreeNodeEventHandler Expanded;
        public event TreeNodeEventHandler Collapsed;
        public event TreeNodeEventHandler Selected;

        public TreeView Tree { get; private set; }
        public SortableObservableCollection Nodes { get; private set; }
        public SortedList NodesImageList { get; private set; }

        private static TreeNode NodeOf(RoutedEventArgs e)
        {
            return ((TreeViewItem)e.OriginalSource).DataContext as TreeNode;
        }

        private void Item_Expanded(object sender, RoutedEventArgs e)
        {
            if (Expanded != null) Expanded(NodeOf(e), e);
        }

        private void Item_Collapsed(object sender, RoutedEventArgs e)
        {
            if (Collapsed != null) Collapsed(NodeOf(e), e);
        }

        private void Item_Selected(object sender, RoutedEventArgs e)
        {
            if (Selected != null) Selected(NodeOf(e), e);
        }
    }
}
