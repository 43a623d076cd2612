namespace VALRETIA.SolidEdge
{
    using System;
    using System.Collections.Generic;
    using SolidEdgeDraft_VALRETIA;
    using SolidEdgeFrameworkSupport_VALRETIA;

    /// <summary>The table settings the auto-dock reads: the corner of the sheet the table docks to.</summary>
    public interface IAutoDockAttributes
    {
        SE_Table.TablePositionType DockPosition { get; }
    }

    /// <summary>
    /// Finds the place of a table docked to a corner of the drawing frame. The frame is the extent
    /// of the lines of the sheet's background (the whole sheet when there are none); lines inside
    /// the frame near the chosen corner (e.g. a title block) push the table up (bottom corners) or
    /// down (top corners), so it sits on them. Values in metres.
    /// </summary>
    public static class AutoDoc
    {
        /// <summary>
        /// Returns in LeftX/TopY the corner point of the table named by Attributes.DockPosition
        /// (the reference point of SE_Table), for a table of TableHeight x TableWidth.
        /// </summary>
        public static void GetAutoDockPosition(Sheet ThisSheet, IAutoDockAttributes Attributes, ref double LeftX, ref double TopY, double TableHeight, double TableWidth)
        {
            SheetSetup setup = ThisSheet.SheetSetup;
            double fx1 = 0.0, fy1 = 0.0, fx2 = setup.SheetWidth, fy2 = setup.SheetHeight;

            List<double[]> bgLines = new List<double[]>();
            Sheet background = ThisSheet.BackgroundVisible ? ThisSheet.Background : null;
            if (background != null)
            {
                Lines2d lines = background.Lines2d;
                for (int i = 1; i <= lines.Count; i++)
                {
                    double x1 = 0.0, y1 = 0.0, x2 = 0.0, y2 = 0.0;
                    lines.Item(i).GetStartPoint(ref x1, ref y1);
                    lines.Item(i).GetEndPoint(ref x2, ref y2);
                    bgLines.Add(new[] { Math.Min(x1, x2), Math.Min(y1, y2), Math.Max(x1, x2), Math.Max(y1, y2) });
                }
            }
            if (bgLines.Count > 0)
            {
                fx1 = double.MaxValue; fy1 = double.MaxValue; fx2 = double.MinValue; fy2 = double.MinValue;
                foreach (double[] l in bgLines)
                {
                    fx1 = Math.Min(fx1, l[0]); fy1 = Math.Min(fy1, l[1]);
                    fx2 = Math.Max(fx2, l[2]); fy2 = Math.Max(fy2, l[3]);
                }
            }

            SE_Table.TablePositionType pos = Attributes.DockPosition;
            bool right = pos == SE_Table.TablePositionType.TopRight || pos == SE_Table.TablePositionType.BottomRight;
            bool bottom = pos == SE_Table.TablePositionType.BottomLeft || pos == SE_Table.TablePositionType.BottomRight;
            LeftX = right ? fx2 : fx1;
            TopY = bottom ? fy1 : fy2;

            // the band of the frame the table covers
            double bx1 = right ? fx2 - TableWidth : fx1;
            double bx2 = right ? fx2 : fx1 + TableWidth;
            double midY = (fy1 + fy2) / 2.0;
            const double eps = 1e-9;
            foreach (double[] l in bgLines)
            {
                bool onFrame = (l[0] <= fx1 + eps && l[2] <= fx1 + eps) || (l[0] >= fx2 - eps && l[2] >= fx2 - eps)
                            || (l[1] <= fy1 + eps && l[3] <= fy1 + eps) || (l[1] >= fy2 - eps && l[3] >= fy2 - eps);
                if (onFrame || l[2] <= bx1 + eps || l[0] >= bx2 - eps) continue;
                if (bottom && l[3] < midY) TopY = Math.Max(TopY, l[3]);
                if (!bottom && l[1] > midY) TopY = Math.Min(TopY, l[1]);
            }
        }
    }
}
