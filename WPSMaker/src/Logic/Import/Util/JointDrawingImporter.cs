/*
 * Builds a JointDrawing from a legacy WPS XML document: the children of "Nahtparameter" become a
 * key/value dictionary that selects and fills a parametric joint design, "Nahtaufbau" supplies the
 * weld buildup spline segments, and base64 images in "Bild_links" and "Bild_rechts" can replace
 * the joint design or the buildup. The public methods write straight into the shared jointDrawing
 * and report problems to the logging writer. Call order matters: SetJointDrawingJDBmp clears any
 * design set earlier, and SetJointDrawingWBBmp clears the segment list that a SetJointDrawingWB
 * overload creates, so the bitmap methods go after the parametric ones.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows;
using System.Xml.Linq;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Util;

namespace WPSMaker.Logic.Import.Util
{
    public class JointDrawingImporter
    {
        private StreamWriter logging;
        private JointDrawing jointDrawing;
        /// <summary>
        /// Root element of the legacy document; each public method reads its child elements by
        /// name.
        /// </summary>
        private XElement wpsDocumentXml;

        public JointDrawingImporter(JointDrawing jointDrawing, XElement wpsDocumentXml, StreamWriter logging)
        {
            this.jointDrawing = jointDrawing;
            this.wpsDocumentXml = wpsDocumentXml;
            this.logging = logging;
        }

        /// <summary>
        /// Fills jointDrawing.Design from the "Nahtart" entry, then resets both external-DXF flags
        /// and sets the preview rotation. Everything runs in one try block, so a missing element or
        /// key or an unparseable number logs one generic error and stops, possibly after Design was
        /// already replaced but before the flags and rotation are set.
        /// </summary>
        public void SetJointDrawingDesign()
        {
            try
            {
                Dictionary<string, string> jointDrawingData = GetJointDrawingParameters();

                // A "Nahtart" value not listed here, or "Rohr", leaves Design as it was, while the
                // flags and rotation below are still applied.
                switch (jointDrawingData["Nahtart"])
                {
                    case "Stumpfnaht":
                        jointDrawing.Design = SetButtWeldDesign(jointDrawingData);
                        break;
                    case "Kehlnaht":
                        jointDrawing.Design = SetFilletWeldDesign(jointDrawingData);
                        break;
                    case "Ecknaht":
                        jointDrawing.Design = SetCornerWeldDesign(jointDrawingData);
                        break;
                    case "Ueberlappnaht":
                        jointDrawing.Design = SetOverlapWeldDesign(jointDrawingData);
                        break;
                    case "Rohr":
                        logging.WriteLine("Warning : Design type 'Pipe' is not supported.");
                        break;
                    case "Bördelnaht":
                        jointDrawing.Design = SetFlangedWeldDesign(jointDrawingData);
                        break;
                }

                jointDrawing.IsExternalJDDxf = false;
                jointDrawing.IsExternalWBDxf = false;

                // The rotation is read as degrees, e.g. "90" becomes about 1.5708 radians.
                jointDrawing.PreviewRotationAngle = AngleOperations.DegreeToRad(ConvertToDouble(jointDrawingData["Rotation"]));

            }
            catch (Exception)
            {
                logging.WriteLine("Error   : Cannot import joint drawing.");
            }
        }

        /// <summary>
        /// Replaces the joint design with the bitmap decoded from "Bild_links" when that element
        /// exists and is non-empty; otherwise nothing changes. Design and DrawingJDDxf are nulled,
        /// so neither remains alongside the bitmap.
        /// </summary>
        public void SetJointDrawingJDBmp()
        {
            XElement jdBmpElem = wpsDocumentXml.Element("Bild_links");

            if (jdBmpElem != null && !String.IsNullOrEmpty(jdBmpElem.Value))
            {
                jointDrawing.Design = null;
                jointDrawing.DrawingJDDxf = null;
                jointDrawing.DrawingJDBmp = ImageUtil.ConvertBase64StringToBitmap(jdBmpElem.Value);
            }
        }

        /// <summary>
        /// Rebuilds WBSegments from "Nahtaufbau" outside any try block, so a missing element or
        /// unparseable value throws to the caller and leaves the segments added so far.
        /// "Raupennummer" counts the surface entry too, so a value of 4 yields 3 segments, and 1 or
        /// less yields none.
        /// </summary>
        public void SetJointDrawingWB()
        {
            //number of weld buildup segments
            XElement wbElement = wpsDocumentXml.Element("Nahtaufbau");
            int nrOfSegments = ConvertToInt(wbElement.Element("Raupennummer").Value) - 1; //first segment in xml is "surface" and need to be abandoned

            jointDrawing.WBSegments = new List<WeldBuildupSegment>();
            for (int i = 0; i < nrOfSegments; i++)
            {
                //collect spline control points
                Point[] splinePoints = new Point[3];
                string wbSplinePointTag;
                string wbSegmentDescTag;

                // Segment i reads Raupe(3i+2) through Raupe(3i+4), so i = 1 uses Raupe5 to Raupe7;
                // Raupe1 is never read.
                for (int j = 0; j < 3; j++)
                {
                    wbSplinePointTag = "Raupe" + (3 * i + j + 2).ToString(); //e.g. Raupe2, Raupe3, Raupe4 ...
                    splinePoints[j] = Point.Parse(wbElement.Element(wbSplinePointTag).Value);
                    // Each coordinate is shifted by -200, halved, multiplied by PreviewScaleFactor
                    // and shifted by +100; with a scale factor of 1, x = 200 maps to 100 and x =
                    // 400 maps to 200.
                    splinePoints[j].X = 0.5 * jointDrawing.PreviewScaleFactor * (splinePoints[j].X - 200d) + 100d;
                    splinePoints[j].Y = 0.5 * jointDrawing.PreviewScaleFactor * (splinePoints[j].Y - 200d) + 100d;
                }

                //get segment description
                wbSegmentDescTag = "Raupenbezeichnung" + (i + 1).ToString();
                // Descriptions are numbered from 1, so segment i = 0 takes "Raupenbezeichnung1"
                // while its points start at Raupe2.
                string wbSegmentDesc = wbElement.Element(wbSegmentDescTag).Value;

                jointDrawing.WBSegments.Add(new WeldBuildupSegment(splinePoints, wbSegmentDesc));
            }
        }

        /// <summary>
        /// Fills 1200 by 1200 bitmaps from the drawing file through ImportDrawing1x and stores the
        /// buildup bitmap as an external buildup drawing, dropping any DXF buildup and spline
        /// segments. Loading errors are not caught here.
        /// </summary>
        public void SetJointDrawingWB(string filename)
        {
            WPSImport.ImportDrawing1x import = new WPSImport.ImportDrawing1x();
            import.Load(filename);
            System.Drawing.Bitmap jdbmp = new System.Drawing.Bitmap(1200, 1200);
            import.GetBitmapJD(ref jdbmp);
            System.Drawing.Bitmap wbbmp = new System.Drawing.Bitmap(1200, 1200);
            import.GetBitmapWB(ref wbbmp);

            jointDrawing.DrawingWBDxf = null;
            jointDrawing.IsExternalWBDxf = true;
            jointDrawing.DrawingWBBmp = wbbmp;
            // An empty list rather than null lets SetJointDrawingWBBmp call Clear on it
            // afterwards.
            jointDrawing.WBSegments = new List<WeldBuildupSegment>();
        }

        /// <summary>
        /// Replaces the buildup with the bitmap decoded from "Bild_rechts" when present and
        /// non-empty. It clears WBSegments in place, so it expects one of the SetJointDrawingWB
        /// overloads to have created the list first.
        /// </summary>
        public void SetJointDrawingWBBmp()
        {
            XElement wbBmpElem = wpsDocumentXml.Element("Bild_rechts");

            if (wbBmpElem != null && !String.IsNullOrEmpty(wbBmpElem.Value))
            {
                jointDrawing.DrawingWBDxf = null;
                jointDrawing.DrawingWBBmp = ImageUtil.ConvertBase64StringToBitmap(wbBmpElem.Value);
                jointDrawing.WBSegments.Clear();
            }
        }

        #region private methods
        /// <summary>
        /// Accepts a comma as decimal separator by swapping it for a dot before an
        /// invariant-culture parse, so "12,5" and "12.5" both give 12.5; non-numeric text throws
        /// FormatException.
        /// </summary>
        private double ConvertToDouble(string s)
        {
            s = s.Replace(',', '.');
            return double.Parse(s, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Same comma handling as ConvertToDouble, returning a float.
        /// </summary>
        private float ConvertToFloat(string s)
        {
            s = s.Replace(',', '.');
            return float.Parse(s, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Uses int.Parse with the current culture, unlike the two converters above.
        /// </summary>
        private int ConvertToInt(string s)
        {
            return int.Parse(s);
        }

        /// <summary>
        /// Flattens the direct children of "Nahtparameter" into a dictionary keyed by local element
        /// name; if a name repeats, the later element's value wins. A missing "Nahtparameter"
        /// element throws, which SetJointDrawingDesign catches.
        /// </summary>
        private Dictionary<string, string> GetJointDrawingParameters()
        {
            IEnumerable<XElement> jointDrawingElement = wpsDocumentXml.Element("Nahtparameter").Elements();
            Dictionary<string, string> jointDrawingData = new Dictionary<string, string>();

            foreach (XElement el in jointDrawingElement)
            {
                jointDrawingData[el.Name.LocalName] = el.Value;
            }

            return jointDrawingData;
        }

        /// <summary>
        /// Component 1 is chosen by "Nahtart1" and filled from the left-hand keys, component 2 by
        /// "Nahtart2" from the right-hand keys. Each case calls SetDefaultComponent with the
        /// matching ComponentType first, because the filling methods cast the component slot to
        /// that concrete type. A value other than DU, I, U, X or Y leaves that slot as the new
        /// design created it.
        /// </summary>
        private ButtWeldDesign SetButtWeldDesign(Dictionary<string, string> importData)
        {
            ButtWeldDesign design = new ButtWeldDesign();
            design.Gap = ConvertToDouble(importData["Spalt"]);
            design.DeltaY = ConvertToDouble(importData["dy_Mass"]);

            switch (importData["Nahtart1"])
            {
                case "DU":
                    design.SetDefaultComponent(ComponentType.DU, 1);
                    SetDUComponentL(design, 1, importData);
                    break;
                case "I":
                    design.SetDefaultComponent(ComponentType.I, 1);
                    SetIComponentL(design, 1, importData);
                    break;
                case "U":
                    design.SetDefaultComponent(ComponentType.U, 1);
                    SetUComponentL(design, 1, importData);
                    break;
                case "X":
                    design.SetDefaultComponent(ComponentType.X, 1);
                    SetXComponentL(design, 1, importData);
                    break;
                case "Y":
                    design.SetDefaultComponent(ComponentType.Y, 1);
                    SetYComponentL(design, 1, importData);
                    break;
            }

            switch (importData["Nahtart2"])
            {
                case "DU":
                    design.SetDefaultComponent(ComponentType.DU, 2);
                    SetDUComponentR(design, 2, importData);
                    break;
                case "I":
                    design.SetDefaultComponent(ComponentType.I, 2);
                    SetIComponentR(design, 2, importData);
                    break;
                case "U":
                    design.SetDefaultComponent(ComponentType.U, 2);
                    SetUComponentR(design, 2, importData);
                    break;
                case "X":
                    design.SetDefaultComponent(ComponentType.X, 2);
                    SetXComponentR(design, 2, importData);
                    break;
                case "Y":
                    design.SetDefaultComponent(ComponentType.Y, 2);
                    SetYComponentR(design, 2, importData);
                    break;
            }

            return design;
        }

        /// <summary>
        /// Both sides are CornerWeldOpenPlate components; the design angle is read from
        /// "Kehlnaht_Winkel" in degrees and stored in radians.
        /// </summary>
        private CornerWeldDesign SetCornerWeldDesign(Dictionary<string, string> importData)
        {
            CornerWeldDesign design = new CornerWeldDesign();

            design.Angle = AngleOperations.DegreeToRad(ConvertToDouble(importData["Kehlnaht_Winkel"]));

            design.SetDefaultComponent(ComponentType.CornerWeldOpenPlate, 1);
            SetCornerWeldOpenPlateComponentL(design, 1, importData);

            design.SetDefaultComponent(ComponentType.CornerWeldOpenPlate, 2);
            SetCornerWeldOpenPlateComponentR(design, 2, importData);

            return design;
        }

        /// <summary>
        /// Component 1 is always a plate filled from the right-hand keys with length 50, while
        /// component 2 takes the type named by "Nahtart1" and the left-hand keys; "Nahtart2" is not
        /// read here.
        /// </summary>
        private FilletWeldDesign SetFilletWeldDesign(Dictionary<string, string> importData)
        {
            FilletWeldDesign design = new FilletWeldDesign();

            design.Gap = ConvertToDouble(importData["Spalt"]);
            design.Angle = AngleOperations.DegreeToRad(ConvertToDouble(importData["Kehlnaht_Winkel"]));

            design.SetDefaultComponent(ComponentType.Plate, 1);
            SetPlateComponentR(design, 1, importData);

            switch (importData["Nahtart1"])
            {
                case "DU":
                    design.SetDefaultComponent(ComponentType.DU, 2);
                    SetDUComponentL(design, 2, importData);
                    break;
                case "I":
                    design.SetDefaultComponent(ComponentType.I, 2);
                    SetIComponentL(design, 2, importData);
                    break;
                case "U":
                    design.SetDefaultComponent(ComponentType.U, 2);
                    SetUComponentL(design, 2, importData);
                    break;
                case "X":
                    design.SetDefaultComponent(ComponentType.X, 2);
                    SetXComponentL(design, 2, importData);
                    break;
                case "Y":
                    design.SetDefaultComponent(ComponentType.Y, 2);
                    SetYComponentL(design, 2, importData);
                    break;
            }

            return design;
        }

        /// <summary>
        /// Both components are flanged plates, the left one from the _links keys and the right one
        /// from the _rechts keys; only the gap is set on the design itself.
        /// </summary>
        private FlangedWeldDesign SetFlangedWeldDesign(Dictionary<string, string> importData)
        {
            FlangedWeldDesign design = new FlangedWeldDesign();

            design.Gap = ConvertToDouble(importData["Spalt"]);

            design.SetDefaultComponent(ComponentType.FlangedPlate, 1);
            SetFlangedPlateComponentL(design, 1, importData);

            design.SetDefaultComponent(ComponentType.FlangedPlate, 2);
            SetFlangedPlateComponentR(design, 2, importData);

            return design;
        }

        /// <summary>
        /// Both components are plates; SetPlateComponentL gives component 1 length 80 and
        /// SetPlateComponentR gives component 2 length 50.
        /// </summary>
        private OverlapWeldDesign SetOverlapWeldDesign(Dictionary<string, string> importData)
        {
            OverlapWeldDesign design = new OverlapWeldDesign();

            design.Gap = ConvertToDouble(importData["Spalt"]);

            design.SetDefaultComponent(ComponentType.Plate, 1);
            SetPlateComponentL(design, 1, importData);

            design.SetDefaultComponent(ComponentType.Plate, 2);
            SetPlateComponentR(design, 2, importData);

            return design;
        }

        /// <summary>
        /// The component setters share one pattern: componentNumber 1 selects Component1 and any
        /// other number selects Component2, and the cast throws InvalidCastException if that slot
        /// holds a different component type. Angles are read in degrees and stored as float
        /// radians; fixed widths, lengths and alignments are set as constants rather than read.
        /// </summary>
        private void SetCornerWeldOpenPlateComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            CornerWeldOpenPlateComponent component;

            if (componentNumber == 1)
            { component = (CornerWeldOpenPlateComponent)design.Component1; }
            else
            { component = (CornerWeldOpenPlateComponent)design.Component2; }

            component.BevelAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_links"]));
            component.DeltaX = ConvertToFloat(importData["dx_1"]);
            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
            component.Width = 30.0f;
        }

        private void SetCornerWeldOpenPlateComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            CornerWeldOpenPlateComponent component;

            if (componentNumber == 1)
            { component = (CornerWeldOpenPlateComponent)design.Component1; }
            else
            { component = (CornerWeldOpenPlateComponent)design.Component2; }

            component.Width = 30.0f;
            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
            component.BevelAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_rechts"]));
            component.DeltaX = ConvertToFloat(importData["dx_2"]);
        }

        /// <summary>
        /// Left-hand DU components read the shared "Steg" key for Face, whereas SetDUComponentR
        /// reads "Steg_rechts"; the same split holds for the U, X and Y setters.
        /// </summary>
        private void SetDUComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            DUComponent component;

            if (componentNumber == 1)
            { component = (DUComponent)design.Component1; }
            else
            { component = (DUComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_links"]));
            component.TopRadius = ConvertToFloat(importData["Radius_oben_links"]);
            component.BottomAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_unten_links"]));
            component.BottomRadius = ConvertToFloat(importData["Radius_unten_links"]);
            component.Face = ConvertToFloat(importData["Steg"]);
            component.Center = ConvertToFloat(importData["Nahtmitte_links"]);
        }

        private void SetDUComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            DUComponent component;

            if (componentNumber == 1)
            { component = (DUComponent)design.Component1; }
            else
            { component = (DUComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_rechts"]));
            component.TopRadius = ConvertToFloat(importData["Radius_oben_rechts"]);
            component.BottomAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_unten_rechts"]));
            component.BottomRadius = ConvertToFloat(importData["Radius_unten_rechts"]);
            component.Face = ConvertToFloat(importData["Steg_rechts"]);
            component.Center = ConvertToFloat(importData["Nahtmitte_rechts"]);
        }

        /// <summary>
        /// Flanged plates take only a thickness and a top radius.
        /// </summary>
        private void SetFlangedPlateComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            FlangedPlateComponent component;

            if (componentNumber == 1)
            { component = (FlangedPlateComponent)design.Component1; }
            else
            { component = (FlangedPlateComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
            component.TopRadius = ConvertToFloat(importData["Radius_oben_links"]);
        }

        private void SetFlangedPlateComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            FlangedPlateComponent component;

            if (componentNumber == 1)
            { component = (FlangedPlateComponent)design.Component1; }
            else
            { component = (FlangedPlateComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
            component.TopRadius = ConvertToFloat(importData["Radius_oben_rechts"]);
        }

        private void SetIComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            IComponent component;

            if (componentNumber == 1)
            { component = (IComponent)design.Component1; }
            else
            { component = (IComponent)design.Component2; }

            component.Width = 30.0f;
            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
        }

        private void SetIComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            IComponent component;

            if (componentNumber == 1)
            { component = (IComponent)design.Component1; }
            else
            { component = (IComponent)design.Component2; }

            component.Width = 30.0f;
            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
        }

        /// <summary>
        /// Length 80 and alignment 0.5 are constants; only the thickness comes from the import
        /// data.
        /// </summary>
        private void SetPlateComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            PlateComponent component;

            if (componentNumber == 1)
            { component = (PlateComponent)design.Component1; }
            else
            { component = (PlateComponent)design.Component2; }

            component.Length = 80;
            component.Alignment = 0.5f;
            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
        }

        private void SetPlateComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            PlateComponent component;

            if (componentNumber == 1)
            { component = (PlateComponent)design.Component1; }
            else
            { component = (PlateComponent)design.Component2; }

            component.Length = 50;
            component.Alignment = 0.5f;
            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
        }

        private void SetUComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            UComponent component;

            if (componentNumber == 1)
            { component = (UComponent)design.Component1; }
            else
            { component = (UComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_links"]));
            component.TopRadius = ConvertToFloat(importData["Radius_oben_links"]);
            component.Face = ConvertToFloat(importData["Steg"]);
        }

        private void SetUComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            UComponent component;

            if (componentNumber == 1)
            { component = (UComponent)design.Component1; }
            else
            { component = (UComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_rechts"]));
            component.TopRadius = ConvertToFloat(importData["Radius_oben_rechts"]);
            component.Face = ConvertToFloat(importData["Steg_rechts"]);
        }

        /// <summary>
        /// X components take top and bottom angles, face and center, but no radii, unlike DU
        /// components.
        /// </summary>
        private void SetXComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            XComponent component;

            if (componentNumber == 1)
            { component = (XComponent)design.Component1; }
            else
            { component = (XComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_links"]));
            component.BottomAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_unten_links"]));
            component.Face = ConvertToFloat(importData["Steg"]);
            component.Center = ConvertToFloat(importData["Nahtmitte_links"]);
        }

        private void SetXComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            XComponent component;

            if (componentNumber == 1)
            { component = (XComponent)design.Component1; }
            else
            { component = (XComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_rechts"]));
            component.BottomAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_unten_rechts"]));
            component.Face = ConvertToFloat(importData["Steg_rechts"]);
            component.Center = ConvertToFloat(importData["Nahtmitte_rechts"]);
        }

        /// <summary>
        /// Y components take only thickness, top angle and face.
        /// </summary>
        private void SetYComponentL(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            YComponent component;

            if (componentNumber == 1)
            { component = (YComponent)design.Component1; }
            else
            { component = (YComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_links"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_links"]));
            component.Face = ConvertToFloat(importData["Steg"]);
        }

        private void SetYComponentR(DesignBase design, int componentNumber, Dictionary<string, string> importData)
        {
            YComponent component;

            if (componentNumber == 1)
            { component = (YComponent)design.Component1; }
            else
            { component = (YComponent)design.Component2; }

            component.Thickness = ConvertToFloat(importData["Blechdicke_rechts"]);
            component.TopAngle = (float)AngleOperations.DegreeToRad(ConvertToDouble(importData["Winkel_oben_rechts"]));
            component.Face = ConvertToFloat(importData["Steg_rechts"]);
        }

        #endregion
    }
}
