/*
 * Strips every DXF dimension entity from a model, including those inside blocks reached through
 * insert entities, by recursing into each block.
 */
using System.Linq;
using WW.Cad.Model;
using WW.Cad.Model.Entities;

namespace WPSMaker.Domain.JointDesign.Dimension
{
    internal static class DimensionFilter
    {
        internal static void RemoveDimensions(DxfModel dxfModel)
        {
            RemoveDimensionsInternal(dxfModel.Entities);
        }

        private static void RemoveDimensionsInternal(DxfEntityCollection entities)
        {
            // Takes a snapshot with ToArray because the collection is modified while being looped
            // over.
            foreach (var dimension in entities.OfType<DxfDimension>().ToArray())
            {
                entities.Remove(dimension);
            }

            foreach (var insert in entities.OfType<DxfInsert>())
            {
                RemoveDimensionsInternal(insert.Block.Entities);
            }
        }
    }
}
