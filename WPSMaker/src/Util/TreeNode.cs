using System.Collections.Generic;

namespace WPSMaker.Util
{
    /// <summary>
    /// One node of a grouping tree: the items it holds and its texts. The root has no father and
    /// no texts.
    /// </summary>
    public class TreeNode<T>
    {
        public TreeNode()
        {
            Children = new List<TreeNode<T>>();
            MatchingItems = new List<T>();
        }

        public List<TreeNode<T>> Children { get; private set; }

        public string Description { get; set; }

        public TreeNode<T> Father { get; set; }

        public IEnumerable<T> MatchingItems { get; set; }

        public string NodeName { get; set; }

        public string ResultName { get; set; }

        public string SearchText { get; set; }
    }
}
