using System;
using System.Collections.Generic;
using System.Linq;

namespace WPSMaker.Util
{
    /// <summary>
    /// Groups items into a tree, one level per property path.
    /// </summary>
    public static class TreeGenerator
    {
        /// <summary>
        /// How the items are grouped on one level of the tree. The texts of a node are made from
        /// the first item of its group.
        /// </summary>
        public class TreeLevel<T>
        {
            public Func<T, string> DescriptionGenerator { get; set; }

            /// <summary>
            /// A dotted property path, e.g. "BaseMetalGroup.GroupID". Items whose value is null stay
            /// in the node above.
            /// </summary>
            public string PropertyName { get; set; }

            public Func<T, string> ResultNameGenerator { get; set; }

            public Func<T, string> SearchTextGenerator { get; set; }
        }

        /// <summary>
        /// Returns the root of the tree. Each level makes one child node per distinct value of its
        /// property path, in the order the values first appear. With includeChildItems a node's
        /// MatchingItems also hold the items of all nodes below it; otherwise only the items that
        /// go no deeper.
        /// </summary>
        public static TreeNode<T> GenerateTree<T>(IEnumerable<T> items, TreeLevel<T>[] levels, bool includeChildItems)
        {
            var root = new TreeNode<T>();
            FillNode(root, items.ToList(), levels, 0, includeChildItems);
            return root;
        }

        private static void FillNode<T>(TreeNode<T> node, List<T> items, TreeLevel<T>[] levels, int levelIndex, bool includeChildItems)
        {
            if (levelIndex >= levels.Length)
            {
                node.MatchingItems = items;
                return;
            }

            TreeLevel<T> level = levels[levelIndex];
            var ownItems = new List<T>();
            foreach (var group in items.GroupBy(item => GetPropertyValue(item, level.PropertyName)))
            {
                if (group.Key == null)
                {
                    ownItems.AddRange(group);
                    continue;
                }

                T first = group.First();
                var child = new TreeNode<T>
                {
                    Father = node,
                    NodeName = group.Key.ToString(),
                    Description = level.DescriptionGenerator(first),
                    ResultName = level.ResultNameGenerator(first),
                    SearchText = level.SearchTextGenerator(first)
                };
                FillNode(child, group.ToList(), levels, levelIndex + 1, includeChildItems);
                node.Children.Add(child);
            }

            node.MatchingItems = includeChildItems ? items : ownItems;
        }

        /// <summary>
        /// Follows the dotted path; a null on the way gives null.
        /// </summary>
        private static object GetPropertyValue(object item, string propertyPath)
        {
            object value = item;
            foreach (string propertyName in propertyPath.Split('.'))
            {
                if (value == null)
                {
                    return null;
                }
                value = value.GetType().GetProperty(propertyName).GetValue(value, null);
            }
            return value;
        }
    }
}
