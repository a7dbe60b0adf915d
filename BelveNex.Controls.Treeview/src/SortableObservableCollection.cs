using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace BelveNex.Controls
{
    /// <summary>A list of tree nodes that can be put in a new order; items are moved, so a bound tree keeps its items.</summary>
    public class SortableObservableCollection : ObservableCollection<TreeNode>
    {
        public void Sort(Comparison<TreeNode> comparison)
        {
            List<TreeNode> sorted = new List<TreeNode>(this);
            sorted.Sort(comparison);
            for (int i = 0; i < sorted.Count; i++)
            {
                int oldIndex = IndexOf(sorted[i]);
                if (oldIndex != i)
                {
                    Move(oldIndex, i);
                }
            }
        }
    }
}
