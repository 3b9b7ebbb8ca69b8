/*
 * Keeps the footer's parameter list. CreateNew rebuilds the list from the footer metadata in
 * MetadataManager, creating one parameter for each metadata entry, in the same order.
 * SetDefaultValues then stamps the created, approved and released dates, so it relies on those
 * named parameters being in the list, as they are after CreateNew.
 */
using System;
using System.Collections.Generic;
using WPSMaker.Model;
using WPSMaker.Util;

namespace WPSMaker.Domain
{
    [Serializable]
    public class FootData
    {
        private List<Parameter> _parameters;

        public FootData()
        {
            Parameters = new List<Parameter>();
        }


        public List<Parameter> Parameters
        {
            get { return _parameters; }
            set
            {
                if (_parameters != value)
                {
                    _parameters = value;
                }
            }
        }

        public void CreateNew()
        {
            FootDataMetadata metadata = MetadataManager.Instance.Data.FootDataMetadata;
            // Clearing first keeps a repeated call from adding a second copy of every parameter;
            // the list object itself is kept.
            Parameters.Clear();
            metadata.ParameterMetadatas.ForEach(e => Parameters.Add(ParameterGeneratorHelper.CreateNewParameterFromMetadata(e)));
        }

        public void SetDefaultValues()
        {
            // One snapshot, so created, approved and released dates match exactly; it replaces
            // the dates a template brought along.
            DateTime now = DateTime.Now;
            Parameter footerCreatedDateParameter = ModelTreeHelper.FindParameterForName("FooterCreatedDate", Parameters);
            // Each date parameter gets a new single-element list instead of having its old list
            // edited.
            footerCreatedDateParameter.Values = new List<object> { now };

            Parameter footerApprovedDateParameter = ModelTreeHelper.FindParameterForName("FooterApprovedDate", Parameters);
            footerApprovedDateParameter.Values = new List<object> { now };

            Parameter footerReleasedDateParameter = ModelTreeHelper.FindParameterForName("FooterReleasedDate", Parameters);
            footerReleasedDateParameter.Values = new List<object> { now };

        }
    }
}
