using System.Collections.Generic;
using System.Linq;
using WPSMaker.Domain;
using WPSMaker.ViewModel;

namespace WPSMaker.Util
{
    /// <summary>
    /// Name lookups over parameter groups and parameters. Find* methods return null or an empty
    /// list when nothing matches, while Get* methods throw KeyNotFoundException instead. Names
    /// compare with ordinal, case-sensitive string equality.
    /// </summary>
    public static class ModelTreeHelper
    {
        /// <summary>
        /// Returns every group VM whose Name matches, in input order. The result is empty, never
        /// null, when none match, so callers must check Count themselves.
        /// </summary>
        public static List<ParameterGroupVM> FindAllParameterGroupVMsByName(string name,
            IEnumerable<ParameterGroupVM> parameterGroups)
        {
            List<ParameterGroupVM> list = new List<ParameterGroupVM>();
            foreach (var groupVMInTree in parameterGroups)
            {
                if (groupVMInTree.Name == name)
                {
                    list.Add(groupVMInTree);
                }
            }
            return list;
        }

        /// <summary>
        /// Find a Parameter from the given list by the property's Name.
        /// </summary>
        /// <param name="name">Searching Parameter's Name</param>
        /// <param name="parameters">Searching Parameter List</param>
        /// <returns>
        /// Parameter or 
        /// null if name is not found.
        /// </returns>
        public static Parameter FindParameterForName(string name, IEnumerable<Parameter> parameters)
        {
            // Reads Metadata.Name on each element, so a parameter with null Metadata throws rather
            // than being skipped.
            return parameters.FirstOrDefault(e => e.Metadata.Name == name);
        }

        /// <summary>
        /// Returns the first match only, so later groups sharing the same name are ignored. Returns
        /// null when no group matches.
        /// </summary>
        public static ParameterGroup FindParameterGroupByName(string name,
            IEnumerable<ParameterGroup> parameterGroups)
        {
            foreach (var groupInModel in parameterGroups)
            {
                if (groupInModel.Metadata.Name == name)
                {
                    return groupInModel;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first match or null. Duplicate names resolve to the earliest entry in the
        /// sequence.
        /// </summary>
        public static ParameterGroupVM FindParameterGroupVMByName(string name, IEnumerable<ParameterGroupVM> parameterGroupVMs)
        {
            foreach (var groupVM in parameterGroupVMs)
            {
                if (groupVM.Name == name)
                {
                    return groupVM;
                }
            }
            return null;
        }

        /// <summary>
        /// Find a ParameterVM from the given list by the property's NativeName.
        /// </summary>
        /// <param name="name">Searching ParameterVM's NativeName</param>
        /// <param name="parameterVMs">Searching ParameterVM List</param>
        /// <returns>
        /// ParameterVM or 
        /// null if name is not found.
        /// </returns>
        public static ParameterVM FindParameterVMForName(string name, IEnumerable<ParameterVM> parameterVMs)
        {
            // Matches on NativeName, not Name, so a display name passed in here will not be found.
            return parameterVMs.FirstOrDefault(e => e.NativeName == name);
        }

        /// <summary>
        /// Find the all Parameter Groups in the Model with given name.
        /// </summary>
        /// <param name="name">The Name of Parameter Groups to find.</param>
        /// <param name="parameterGroups">The list of Groups to search in.</param>
        /// <returns>The list of Groups with given Name</returns>
        /// <exception cref="KeyNotFoundException">Thrown when the name is not found in the given parameterGroups list.</exception>
        public static List<ParameterGroup> GetAllParameterGroupsByName(string name, IEnumerable<ParameterGroup> parameterGroups)
        {
            List<ParameterGroup> list = new List<ParameterGroup>();
            foreach (var groupInModel in parameterGroups)
            {
                if (groupInModel.Metadata.Name == name)
                {
                    list.Add(groupInModel);
                }
            }
            // An empty result is treated as a missing key rather than returned, unlike
            // FindAllParameterGroupVMsByName.
            if (list.Count == 0)
            {
                throw new KeyNotFoundException("ParameterGroup for name = " + name + " not found in model.");
            }
            return list;
        }

        /// <summary>
        /// Find the all Parameter Group VMs in the viewModel with given name.
        /// </summary>
        /// <param name="name">The Name of Parameter Groups to find.</param>
        /// <param name="parameterGroups">The list of Group VM's to search in.</param>
        /// <returns>The list of Groups with given Name</returns>
        /// <exception cref="KeyNotFoundException">Thrown when the name is not found in the given parameterGroups list.</exception>
        public static List<ParameterGroupVM> GetAllParameterGroupVMsByName(string name,
            IEnumerable<ParameterGroupVM> parameterGroups)
        {
            // Reuses the Find variant and adds only the empty-result check.
            List<ParameterGroupVM> list = FindAllParameterGroupVMsByName(name, parameterGroups);
            if (list.Count == 0)
            {
                throw new KeyNotFoundException("ParameterGroupVM for name = " + name + " not found in model.");
            }
            return list;
        }
        /// <summary>
        /// Find a Parameter from the given list by the property's Name.
        /// </summary>
        /// <param name="name">Searching Parameter's Name</param>
        /// <param name="parameters">Searching Parameter List</param>
        /// <returns>
        /// Parameter
        /// </returns>
        /// <exception cref="KeyNotFoundException">Thrown when the name is not found in the given parameters list.</exception>
        public static Parameter GetParameterForName(string name, IEnumerable<Parameter> parameters)
        {
            Parameter parameterInModel = FindParameterForName(name, parameters);
            if (parameterInModel == null)
            {
                throw new KeyNotFoundException("Parameter for Name " + name + " not found in model.");
            }

            return parameterInModel;
        }

        /// <summary>
        /// Find the first Parameter Group in the Model with given name.
        /// </summary>
        /// <param name="name">The Name of the Parameter Group to find.</param>
        /// <param name="parameterGroups">The list of Groups to search in.</param>
        /// <returns>The found Parameter Group with given Name</returns>
        /// <exception cref="KeyNotFoundException">Thrown when the name is not found in the given parameterGroups list.</exception>
        public static ParameterGroup GetParameterGroupByName(string name, IEnumerable<ParameterGroup> parameterGroups)
        {
            var groupInModel = FindParameterGroupByName(name, parameterGroups);
            if (groupInModel == null)
            {
                throw new KeyNotFoundException("ParameterGroup for name = " + name + " not found in configuration.");
            }

            return groupInModel;
        }

        /// <summary>
        /// Throws KeyNotFoundException when no metadata matches. The message has no space before
        /// "not found".
        /// </summary>
        public static ParameterGroupMetadata GetParameterGroupMetadataForName(string name, IEnumerable<ParameterGroupMetadata> parameters)
        {
            var metadataForName = parameters.FirstOrDefault(e => e.Name == name);
            if (metadataForName == null)
            {
                throw new KeyNotFoundException("ParameterGroupMetadata for Name = " + name + "not found in configuration.");
            }

            return metadataForName;
        }

        public static ParameterGroupVM GetParameterGroupVMByName(string name, IEnumerable<ParameterGroupVM> parameterGroupVMs)
        {
            var groupVMInTree = FindParameterGroupVMByName(name, parameterGroupVMs);
            if (groupVMInTree == null)
            {
                throw new KeyNotFoundException("ParameterGroup for name = " + name + " not found in configuration.");
            }

            return groupVMInTree;
        }

        /// <summary>
        /// Find a ParameterMetadata from the given enumerable by the property's Name.
        /// </summary>
        /// <param name="name">Searching Parameter's Name</param>
        /// <param name="metadatas">Searching Parameter Metadata Enumerable.</param>
        /// <returns>
        /// ParameterMetadata
        /// </returns>
        /// <exception cref="KeyNotFoundException">Thrown when the name is not found in the given metadatas.</exception>
        public static ParameterMetadata GetParameterMetadataForName(string name, IEnumerable<ParameterMetadata> metadatas)
        {
            var metadataForName = metadatas.FirstOrDefault(e => e.Name == name);
            if (metadataForName == null)
            {
                throw new KeyNotFoundException("ParameterMetadata for Name " + name + " not found in configuration.");
            }

            return metadataForName;
        }

        /// <summary>
        /// Both lookups throw KeyNotFoundException, so a missing group and a missing parameter
        /// surface the same exception type. Only the message tells them apart.
        /// </summary>
        public static ParameterVM GetParameterVMbyParameterGroupNameAndParameterName(string parameterGroupName,
            string parameterName, IEnumerable<ParameterGroupVM> parameterGroupVMs)
        {
            var group = GetParameterGroupVMByName(parameterGroupName, parameterGroupVMs);
            // Matches on NativeName within the group, via FindParameterVMForName.
            return GetParameterVMForName(parameterName, group.ParameterVMs);
        }

        public static ParameterVM GetParameterVMForName(string name, IEnumerable<ParameterVM> parameterVMs)
        {
            var vm = FindParameterVMForName(name, parameterVMs);

            if (vm == null)
            {
                throw new KeyNotFoundException("ParameterVM for name = " + name + " not found in viewModel.");
            }
            return vm;
        }

        /// <summary>
        /// Same two-step lookup as GetParameterVMbyParameterGroupNameAndParameterName, but scoped
        /// to the style settings groups.
        /// </summary>
        public static ParameterVM GetStyleSettingParameterVMForName(string groupName, string parameterName, StyleSettingsVM styleSettingsVM)
        {
            var group = GetParameterGroupVMByName(groupName, styleSettingsVM.ParameterGroupVMs);
            return GetParameterVMForName(parameterName, group.ParameterVMs);
        }
    }
}
