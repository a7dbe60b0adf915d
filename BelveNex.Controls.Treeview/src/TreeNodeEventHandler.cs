using System.Windows;

namespace BelveNex.Controls
{
    public delegate void TreeNodeEventHandler(TreeNode node, RoutedEventArgs e);
}
