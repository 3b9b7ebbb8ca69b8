/*
 * Holds the joint design and weld buildup drawings of a joint. A DesignBase object produces both
 * DXF models through UpdateDrawingDxf, except for drawings marked external. UpdateBoundsDxf then
 * measures the weld buildup model, and Clear resets everything for a new document. DXF models and
 * bitmaps are not written to XML; their relative URIs, the design, the corners, the preview values
 * and the segments are.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Drawing;
using WPSMaker.Util;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Domain.JointDesign;
using WW.Cad.Drawing;
using WW.Cad.Model;
using WW;
using WW.Cad.Model.Entities;
using WW.Cad.Base;
using WW.Math.Geometry;
using WW.Collections;
using WW.Cad.Model.Tables;
using System.Xml.Serialization;
namespace WPSMaker.Domain
{
    [Serializable()]
    public class JointDrawing
    {
        public JointDrawing()
        {
            DrawingJDDxfUri = "media/jointdesign.dxf";
            DrawingJDBmpUri = "media/jointdesign.png";
            DrawingWBDxfUri = "media/weldbuildup.dxf";
            DrawingWBBmpUri = "media/weldbuildup.png";
        }

        public Point3 Corner1 { get; set; }

        public Point3 Corner2 { get; set; }

        /// <summary>
        /// Lists each concrete design type so XmlSerializer can write and read Design, whose
        /// declared type is DesignBase. A design of an unlisted type cannot be serialized.
        /// </summary>
        [XmlElement(Type = typeof(ButtWeldDesign))]
        [XmlElement(Type = typeof(FilletWeldDesign))]
        [XmlElement(Type = typeof(CornerWeldDesign))]
        [XmlElement(Type = typeof(OverlapWeldDesign))]
        [XmlElement(Type = typeof(FlangedWeldDesign))]
        public DesignBase Design { get; set; }

        [XmlIgnore]
        public System.Drawing.Bitmap DrawingJDBmp { get; set; }

        public string DrawingJDBmpUri { get; set; }

        [XmlIgnore]
        public DxfModel DrawingJDDxf { get; set; }

        public string DrawingJDDxfUri { get; set; }

        [XmlIgnore]
        public System.Drawing.Bitmap DrawingWBBmp { get; set; }

        public string DrawingWBBmpUri { get; set; }

        [XmlIgnore]
        public DxfModel DrawingWBDxf { get; set; }

        public string DrawingWBDxfUri { get; set; }

        /// <summary>
        /// When true, UpdateDrawingDxf leaves DrawingJDDxf as it is instead of regenerating it from
        /// Design. IsExternalWBDxf does the same for DrawingWBDxf.
        /// </summary>
        public bool IsExternalJDDxf { get; set; }

        public bool IsExternalWBDxf { get; set; }

        public double PreviewRotationAngle { get; set; }

        public double PreviewScaleFactor { get; set; }

        /// <summary>
        /// Null on a new instance until Clear assigns an empty list.
        /// </summary>
        public List<WeldBuildupSegment> WBSegments { get; set; }
        public void Clear()
        {
            // Resets the design, flags, models, bitmaps, segments, preview values and corners, but
            // keeps the four URIs set by the constructor. A freshly constructed instance has
            // PreviewScaleFactor 0 until this sets it to 0.85.
            Design = null;
            IsExternalJDDxf = false;
            IsExternalWBDxf = false;
            DrawingJDDxf = null;
            DrawingJDBmp = null;
            DrawingWBDxf = null;
            DrawingWBBmp = null;
            WBSegments = new List<WeldBuildupSegment>();
            PreviewRotationAngle = 0;
            PreviewScaleFactor = 0.85;
            Corner1 = null;
            Corner2 = null;
        }
        public void UpdateBoundsDxf()
        {
            // Only the weld buildup model is measured; the joint design model does not affect the
            // corners. Call this after UpdateDrawingDxf, or the corners still describe the
            // previous model.
            if (DrawingWBDxf != null)
            {
                var boundsCalculator = new BoundsCalculator();
                boundsCalculator.GetBounds(DrawingWBDxf);
                Corner1 = new Point3(boundsCalculator.Bounds.Corner1.X, boundsCalculator.Bounds.Corner1.Y, boundsCalculator.Bounds.Corner1.Z);
                Corner2 = new Point3(boundsCalculator.Bounds.Corner2.X, boundsCalculator.Bounds.Corner2.Y, boundsCalculator.Bounds.Corner2.Z);
            }
            else
            {
                Corner1 = null;
                Corner2 = null;
            }
        }
        public void UpdateDrawingDxf()
        {
            // GetDxf(true) builds the joint design model and GetDxf(false) builds the weld buildup
            // model. Without a design, generated models are dropped while external ones stay.
            if (Design != null)
            {
                if (!IsExternalJDDxf)
                {
                    DrawingJDDxf = Design.GetDxf(true);
                }
                if (!IsExternalWBDxf)
                {
                    DrawingWBDxf = Design.GetDxf(false);
                }
            }
            else
            {
                if (!IsExternalJDDxf)
                {
                    DrawingJDDxf = null;
                }
                if (!IsExternalWBDxf)
                {
                    DrawingWBDxf = null;
                }
            }
        }
    }
}
