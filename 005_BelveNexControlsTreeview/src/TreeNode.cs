namespace BelveNex.Controls
{
    /// <summary>A node of the solution tree: a plain class, so that the solution enumerator fills it without a window.</summary>
    public class TreeNode
    {
        public string ImageFilename { get; set; }
    }
}
