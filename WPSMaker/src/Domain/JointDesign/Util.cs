/*
 * Computes a zoom factor that fits a drawing's width and height, taken from the bounding box
 * corners, onto a canvas, with 1.0 returned whenever a size is all zero.
 */
using System;


using System.Windows;


namespace WPSMaker.Domain.JointDesign
{
    public static class Util
    {
        public static double CalcDxfCanvasAdjustFactor(
            Point canvasSize,
            BoundingBox3 dxfBoundingBox)
        {
            return CalcDxfCanvasAdjustFactor(
                canvasSize, 
                new Point( 
                    dxfBoundingBox.Corner2.X - dxfBoundingBox.Corner1.X,
                    dxfBoundingBox.Corner2.Y - dxfBoundingBox.Corner1.Y
                    ));
        }

        public static double CalcDxfCanvasAdjustFactor(
            Point canvasSize, 
            Point dxfSize)
        {
            if (canvasSize == new Point() || dxfSize == new Point()) 
            {
                return 1.0; // no adjustment
            }

            double tmp = Math.Min(canvasSize.X / dxfSize.X,
                canvasSize.Y / dxfSize.Y);

            if (tmp == 0.0)
            {
                return 1.0; // no adjustment
            }

            // Example: canvas (100,100) and drawing (200,50) give min(0.5, 2) = 0.5 and a result
            // of 1/0.5*5 = 10. Canvas (500,400) and drawing (100,50) give 5 and a result of 1.
            return 1.0 / tmp * 5.0;
        }
    } // class Util
} // namespace
