namespace VALRETIA.SolidEdge
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using SolidEdgeDraft_VALRETIA;
    using SolidEdgeFrameworkSupport_VALRETIA;

    /// <summary>
    /// A table drawn on a draft sheet with lines and text boxes, all on one layer (LayerName).
    /// Sizes and positions are in metres, as the sheet holds them. StartX/StartY is the corner of
    /// the table named by ReferencePointPosition. Columns whose header has Show = false are left out.
    /// </summary>
    public class SE_Table
    {
        public enum TablePositionType { TopLeft, TopRight, BottomLeft, BottomRight }
        public enum HeaderDisplayType { HeaderTop, HeaderBottom }
        public enum TextAlignType { Left, Center, Right }

        public class HeaderInfo
        {
            public string Text { get; set; } = "";
            public string SecondText { get; set; } = "";
            public double Width { get; set; } = 0.02;
            public TextAlignType TextHAlign { get; set; } = TextAlignType.Center;
            public bool Show { get; set; } = true;
        }

        public class CellInfo
        {
            /// <summary>Lines are separated by "\n".</summary>
            public string Text { get; set; } = "";
            /// <summary>Two lines in one row, each half the row height in half the text size.</summary>
            public bool IsHalf { get; set; }
        }

        public class RowInfo
        {
            internal RowInfo(int columnCount)
            {
                for (int i = 0; i < columnCount; i++) RowCells.Add(new CellInfo());
            }
            public double Height { get; set; }
            public List<CellInfo> RowCells { get; } = new List<CellInfo>();
        }

        private readonly List<HeaderInfo> m_Headers = new List<HeaderInfo>();
        private readonly List<RowInfo> m_Rows = new List<RowInfo>();

        public string LayerName { get; set; } = "Table";
        public double HeaderHeight { get; set; } = 0.005;
        public double RowHeight { get; set; } = 0.005;
        public bool UseSecondaryHeader { get; set; }
        public double SecondHeaderHeight { get; set; } = 0.0035;
        public double SecondTextScale { get; set; } = 0.7;
        public double Padding { get; set; } = 0.0005;
        public string Font { get; set; } = "Arial";
        public double FontSize { get; set; } = 0.0025;
        public int FontColor { get; set; }
        public int LineColor { get; set; }
        public double LineWidth { get; set; } = 0.00025;
        public TablePositionType ReferencePointPosition { get; set; } = TablePositionType.TopLeft;
        public HeaderDisplayType HeaderDisplay { get; set; } = HeaderDisplayType.HeaderTop;
        public double StartX { get; set; }
        public double StartY { get; set; }

        public int ColumnCount
        {
            get { return m_Headers.Count; }
            set
            {
                while (m_Headers.Count < value) m_Headers.Add(new HeaderInfo());
                if (m_Headers.Count > value) m_Headers.RemoveRange(value, m_Headers.Count - value);
                foreach (RowInfo row in m_Rows)
                {
                    while (row.RowCells.Count < value) row.RowCells.Add(new CellInfo());
                    if (row.RowCells.Count > value) row.RowCells.RemoveRange(value, row.RowCells.Count - value);
                }
            }
        }

        public List<HeaderInfo> Headers { get { return m_Headers; } }
        public List<string> HeaderTexts { get { return m_Headers.Select(h => h.Text).ToList(); } }
        public List<RowInfo> Rows { get { return m_Rows; } }

        public void ClearRows() { m_Rows.Clear(); }

        public RowInfo AddRow()
        {
            RowInfo row = new RowInfo(ColumnCount) { Height = RowHeight };
            m_Rows.Add(row);
            return row;
        }

        /// <summary>Width of the shown columns.</summary>
        public double Width { get { return m_Headers.Where(h => h.Show).Sum(h => h.Width); } }

        /// <summary>Height of the header part (with the second-language line).</summary>
        public double HeaderPartHeight { get { return HeaderHeight + (UseSecondaryHeader ? SecondHeaderHeight : 0.0); } }

        /// <summary>Height of the table with RowCount rows of RowHeight (before the rows exist).</summary>
        [IndexerName("Height")]
        public double this[int RowCount] { get { return HeaderPartHeight + RowCount * RowHeight; } }

        /// <summary>True when the sheet holds lines or text boxes on the table's layer.</summary>
        public bool TableOnSheet(Sheet ThisSheet)
        {
            if (ThisSheet == null) return false;
            return TableObjects(ThisSheet).Any();
        }

        /// <summary>Deletes the lines and text boxes on the table's layer of the sheet.</summary>
        public void DeleteTable(Sheet ThisSheet)
        {
            if (ThisSheet == null) return;
            foreach (object o in TableObjects(ThisSheet).ToList())
            {
                if (o is TextBox tb) tb.Delete();
                else ((Line2d)o).Delete();
            }
        }

        private IEnumerable<object> TableObjects(Sheet ThisSheet)
        {
            Lines2d lines = ThisSheet.Lines2d;
            for (int i = 1; i <= lines.Count; i++)
            {
                Line2d l = lines.Item(i);
                if (string.Equals(l.Layer, LayerName, StringComparison.OrdinalIgnoreCase)) yield return l;
            }
            TextBoxes boxes = ThisSheet.TextBoxes;
            for (int i = 1; i <= boxes.Count; i++)
            {
                TextBox tb = boxes.Item(i);
                if (string.Equals(tb.Layer, LayerName, StringComparison.OrdinalIgnoreCase)) yield return tb;
            }
        }

        /// <summary>
        /// Draws the table on the sheet in place of the one drawn there before: the table's layer is
        /// made active (added when missing) while drawing, the layer active before comes back afterwards.
        /// </summary>
        public void DrawTable(Sheet ThisSheet)
        {
            DeleteTable(ThisSheet);
            Layers layers = ThisSheet.Layers;
            Layer oldLayer = layers.ActiveLayer;
            Layer tableLayer = null;
            for (int i = 1; i <= layers.Count; i++)
                if (string.Equals(layers.Item(i).Name, LayerName, StringComparison.OrdinalIgnoreCase)) tableLayer = layers.Item(i);
            if (tableLayer == null) tableLayer = layers.Add(LayerName);
            tableLayer.Activate();
            try
            {
                DrawTableOnActiveLayer(ThisSheet);
            }
            finally
            {
                if (oldLayer != null) oldLayer.Activate();
            }
        }

        private void DrawTableOnActiveLayer(Sheet ThisSheet)
        {
            List<HeaderInfo> cols = m_Headers.Where(h => h.Show).ToList();
            double width = Width;
            double height = HeaderPartHeight + m_Rows.Sum(r => r.Height);

            // top-left corner from the reference corner
            double left = StartX;
            double top = StartY;
            if (ReferencePointPosition == TablePositionType.TopRight || ReferencePointPosition == TablePositionType.BottomRight) left -= width;
            if (ReferencePointPosition == TablePositionType.BottomLeft || ReferencePointPosition == TablePositionType.BottomRight) top += height;

            // the lines of the table from top to bottom: (height, texts of the shown columns, text scale)
            var lines = new List<Tuple<double, List<CellInfo>, double>>();
            var header = Tuple.Create(HeaderHeight, cols.Select(h => new CellInfo { Text = h.Text }).ToList(), 1.0);
            var second = Tuple.Create(SecondHeaderHeight, cols.Select(h => new CellInfo { Text = h.SecondText }).ToList(), SecondTextScale);
            var rows = m_Rows.Select(r => Tuple.Create(r.Height, m_Headers.Select((h, i) => new { h, i }).Where(x => x.h.Show).Select(x => r.RowCells[x.i]).ToList(), 1.0));
            if (HeaderDisplay == HeaderDisplayType.HeaderTop)
            {
                lines.Add(header);
                if (UseSecondaryHeader) lines.Add(second);
                lines.AddRange(rows);
            }
            else
            {
                lines.AddRange(rows);
                lines.Add(header);
                if (UseSecondaryHeader) lines.Add(second);
            }

            Lines2d sheetLines = ThisSheet.Lines2d;
            TextBoxes boxes = ThisSheet.TextBoxes;

            // horizontal lines and the texts of each line
            double y = top;
            AddLine(sheetLines, left, y, left + width, y);
            foreach (var line in lines)
            {
                double x = left;
                for (int c = 0; c < cols.Count; c++)
                {
                    CellInfo cell = line.Item2[c];
                    if (!string.IsNullOrEmpty(cell.Text))
                    {
                        string[] parts = cell.Text.Split('\n');
                        if (cell.IsHalf && parts.Length > 1)
                        {
                            AddText(boxes, parts[0], x, y, cols[c], line.Item1 / 2.0, line.Item3 * 0.5);
                            AddText(boxes, parts[1], x, y - line.Item1 / 2.0, cols[c], line.Item1 / 2.0, line.Item3 * 0.5);
                        }
                        else
                        {
                            AddText(boxes, cell.Text, x, y, cols[c], line.Item1, line.Item3);
                        }
                    }
                    x += cols[c].Width;
                }
                y -= line.Item1;
                AddLine(sheetLines, left, y, left + width, y);
            }

            // vertical lines
            double vx = left;
            AddLine(sheetLines, vx, top, vx, top - height);
            foreach (HeaderInfo h in cols)
            {
                vx += h.Width;
                AddLine(sheetLines, vx, top, vx, top - height);
            }
        }

        private void AddLine(Lines2d sheetLines, double x1, double y1, double x2, double y2)
        {
            Line2d l = sheetLines.AddBy2Points(x1, y1, x2, y2);
            l.Style.LinearColor = LineColor;
            l.Style.Width = LineWidth;
        }

        /// <summary>A text box in a cell (top-left corner x/top, size cellHeight), aligned as the column says, centred vertically.</summary>
        private void AddText(TextBoxes boxes, string text, double x, double top, HeaderInfo col, double cellHeight, double scale)
        {
            TextBox tb = boxes.Add(x, top, 0);
            tb.Edit.Font = Font;
            tb.Edit.TextSize = FontSize * scale;
            tb.Edit.Color = FontColor;
            tb.BorderOffset = 0;
            tb.Text = text;
            double bx;
            switch (col.TextHAlign)
            {
                case TextAlignType.Left: bx = x + Padding; break;
                case TextAlignType.Right: bx = x + col.Width - Padding - tb.Width; break;
                default: bx = x + (col.Width - tb.Width) / 2.0; break;
            }
            double by = top - (cellHeight - tb.Height) / 2.0;
            tb.x = bx;
            tb.y = by;
        }
    }
}
