using System.Collections.Generic;
using System.Linq;
using WPSMaker.Util;

namespace WPSMaker.Domain
{
    /// <summary>
    /// The base metal catalogue: groups ("1", "1.1", ...) with their descriptions, and the metals
    /// in them.
    /// </summary>
    public class BaseMetalManager
    {
        static BaseMetalManager _instance = null;
        public static BaseMetalManager Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new BaseMetalManager();
                return _instance;
            }
        }

        public List<BaseMetal> BaseMetals { get; private set; }

        /// <summary>
        /// The top-level groups; their subgroups hang below them.
        /// </summary>
        public List<BaseMetalGroup> BaseMetalGroups { get; private set; }

        public void ReadBaseMetalFiles()
        {
            BaseMetals = new List<BaseMetal>();
            BaseMetalGroups = new List<BaseMetalGroup>();
            var files = CatalogueFiles.Read("BaseMetals");

            // "Group;Type of base material"
            foreach (var row in files.Where(f => f.Item1 == "Group;Type of base material").SelectMany(f => f.Item2).Where(r => r.Count == 2))
            {
                var group = GetGroup(row[0]);
                if (group != null)
                {
                    group.Description = row[1];
                }
            }

            // "Group;Reference;Name;Number;Material"
            foreach (var row in files.Where(f => f.Item1 == "Group;Reference;Name;Number;Material").SelectMany(f => f.Item2).Where(r => r.Count == 5))
            {
                var group = GetGroup(row[0]);
                if (group != null)
                {
                    BaseMetals.Add(new BaseMetal { BaseMetalGroup = group, Reference = row[1], Name = row[2], Number = row[3], Material = row[4] });
                }
            }
        }

        /// <summary>
        /// Finds the group of a dotted ID such as "1.1", creating it and its father groups when
        /// they are new. An ID that is not a dotted number gives null.
        /// </summary>
        private BaseMetalGroup GetGroup(string fullGroupID)
        {
            BaseMetalGroup group = null;
            List<BaseMetalGroup> level = BaseMetalGroups;
            foreach (string part in fullGroupID.Split('.'))
            {
                int id;
                if (!int.TryParse(part, out id))
                {
                    return null;
                }
                var next = level.FirstOrDefault(g => g.GroupID == id);
                if (next == null)
                {
                    next = new BaseMetalGroup { GroupID = id, FatherGroup = group };
                    level.Add(next);
                }
                group = next;
                level = group.SubGroups;
            }
            return group;
        }
    }
}
