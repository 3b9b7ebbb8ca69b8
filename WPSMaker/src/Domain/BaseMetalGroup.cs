/*
 * Tree node for base metal groups. Each group holds its parent and its children, and derives a
 * dotted identifier by walking up to the root.
 */
using System.Collections.Generic;
using System.Text;
using WPSMaker.Model;
namespace WPSMaker.Domain
{
    public class BaseMetalGroup
    {
        public BaseMetalGroup()
        {
            SubGroups = new List<BaseMetalGroup>();
        }
        public string Description { get; set; }
        public BaseMetalGroup FatherGroup { get; set; }
        /// <summary>
        /// Each ancestor's GroupID and a dot are put in front of the text. For example, group 3
        /// under 2 under 1 gives "1.2.3", and a root gives only its own id. The FatherGroup chain
        /// must end in null.
        /// </summary>
        public string FullGroupID
        {
            get
            {
                BaseMetalGroup father = FatherGroup;
                StringBuilder sb = new StringBuilder(GroupID.ToString());
                while (father != null)
                {
                    sb.Insert(0, string.Format("{0}.", father.GroupID));
                    father = father.FatherGroup;
                }
                return sb.ToString();
            }
        }
        public int GroupID { get; set; }
        /// <summary>
        /// Created empty in the constructor. Adding a child here does not set that child's
        /// FatherGroup.
        /// </summary>
        public List<BaseMetalGroup> SubGroups { get; private set; }
    }
}
