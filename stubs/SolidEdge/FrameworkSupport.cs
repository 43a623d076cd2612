// Stand-in for SolidEdgeFrameworkSupport: dimensions (with value, tolerances, class fit, display
// text and style), their collection, display data, text boxes and 2D lines. All values are held
// in memory; DocumentFile reads and writes them.
using System;
using System.Collections;
using System.Collections.Generic;
using SolidEdgeStandIn;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgeStandIn
{
    /// <summary>Base of the objects placed on a sheet (dimensions, text boxes, lines).</summary>
    public abstract class GraphicObject : AttributedObject
    {
        internal IList Owner;

        protected GraphicObject(Application application) : base(application) { }

        /// <summary>Name of the layer the object is on.</summary>
        public string Layer { get; set; } = "";

        /// <summary>Removes the object from its sheet or document.</summary>
        public void Delete()
        {
            if (Owner != null) Owner.Remove(this);
            Owner = null;
        }
    }

    /// <summary>A 1-based collection of graphic objects of one kind.</summary>
    public abstract class GraphicCollection<T> : SEObject, IEnumerable where T : GraphicObject
    {
        internal readonly List<T> List = new List<T>();

        protected GraphicCollection(Application application, object parent) : base(application) { Parent = parent; }

        public object Parent { get; private set; }
        public int Count { get { return List.Count; } }
        public T Item(object Index) { return List[Convert.ToInt32(Index) - 1]; }
        public IEnumerator GetEnumerator() { return List.ToArray().GetEnumerator(); }

        internal T Adopt(T item)
        {
            item.Owner = List;
            if (item.Layer == "" && Parent is SolidEdgeDraft_VALRETIA.Sheet sheet) item.Layer = sheet.ActiveLayerName;
            List.Add(item);
            return item;
        }
    }
}

namespace SolidEdgeFrameworkSupport_VALRETIA
{
    /// <summary>
    /// A dimension. Value is in metres (lengths) or radians (angular and ordinate types). The
    /// tolerances are the texts Solid Edge shows (e.g. "+0.1", "-0.05"), the class symbol e.g. "H7".
    /// </summary>
    public class Dimension : GraphicObject
    {
        private readonly DimStyle m_Style;

        public Dimension(Application application) : base(application)
        {
            m_Style = new DimStyle(application);
        }

        public string Name { get; set; } = "";
        /// <summary>The name as COM hands it to C# (indexed property Name).</summary>
        public string get_Name(object Index) { return Name; }
        public string DisplayName { get; set; } = "";
        public string SystemName { get; set; } = "";
        public string VariableTableName { get; set; } = "";
        public string Formula { get; set; } = "";
        public DimTypeConstants DimensionType { get; set; } = DimTypeConstants.igDimDistance;
        public DimDispTypeConstants DisplayType { get; set; } = DimDispTypeConstants.igNominal;
        public DimStatusConstants StatusOfDimension { get; set; } = DimStatusConstants.igDimStatusDriving;
        public double Value { get; set; }
        public string PrimaryUpperTolerance { get; set; } = "";
        public string PrimaryLowerTolerance { get; set; } = "";
        public string PrimaryToleranceSymbol { get; set; } = "";
        public bool UseStandardLimitAndFitTolerance { get; set; }
        /// <summary>Hole class of a hole/shaft fit (e.g. "H7" of H7/g6).</summary>
        public string HoleClassString { get; set; } = "";
        /// <summary>Shaft class of a hole/shaft fit (e.g. "g6" of H7/g6).</summary>
        public string ShaftClassString { get; set; } = "";
        /// <summary>Stand-in: a dimension of synchronous modelling (a relationship); only
        /// Variables.Query with seDimensionAndRelationshipVariables returns it.</summary>
        public bool Synchronous { get; set; }
        /// <summary>The texts the dimension shows, in display order (what GetDisplayData reads).</summary>
        public List<string> DisplayTexts { get; } = new List<string>();

        public DimStyle Style { get { return m_Style; } }

        /// <summary>The text of the dimension; without stored texts the value in mm or degrees.</summary>
        public DisplayData GetDisplayData()
        {
            List<string> texts = new List<string>(DisplayTexts);
            if (texts.Count == 0)
            {
                bool angular = DimensionType == DimTypeConstants.igDimAngular;
                double shown = angular ? Value * 180.0 / Math.PI : Value * 1000.0;
                texts.Add(shown.ToString("0.##", System.Globalization.CultureInfo.CurrentCulture));
            }
            return new DisplayData(App, texts);
        }
    }

    /// <summary>Style of a dimension.</summary>
    public class DimStyle : SEObject
    {
        internal DimStyle(Application application) : base(application) { }

        public string Name { get; set; } = "Normal";
        public bool AutoSuppressDiameter { get; set; }
    }

    /// <summary>The texts of a dimension as displayed.</summary>
    public class DisplayData : SEObject
    {
        private readonly List<string> m_Texts;

        internal DisplayData(Application application, List<string> texts) : base(application) { m_Texts = texts; }

        public int TextCount { get { return m_Texts.Count; } }

        /// <summary>The text at Index (0-based); the stand-in has no positions and sizes (all 0).</summary>
        public void GetTextAtIndex(int Index, ref string Text, ref double x, ref double y, ref double z,
            ref double Height, ref double Rotation, ref double Width, ref double Ascent, ref double Descent, ref double Spacing)
        {
            Text = m_Texts[Index];
            x = y = z = Height = Rotation = Width = Ascent = Descent = Spacing = 0;
        }
    }

    /// <summary>Dimensions of a sheet (1-based).</summary>
    public class Dimensions : GraphicCollection<Dimension>
    {
        internal Dimensions(Application application, object parent) : base(application, parent) { }
    }

    /// <summary>Font settings of a text box.</summary>
    public class TextEdit : SEObject
    {
        internal TextEdit(Application application) : base(application) { }

        public string Font { get; set; } = "Arial";
        /// <summary>Height of the letters (the document's length unit).</summary>
        public double TextSize { get; set; } = 0.0035;
        /// <summary>Colour as an RGB integer.</summary>
        public int Color { get; set; }
    }

    /// <summary>
    /// A text box. Width and Height are measured from the text: each character TextSize * 0.6
    /// wide, each line TextSize * 1.2 high (the box border offset not included).
    /// </summary>
    public class TextBox : GraphicObject
    {
        private readonly TextEdit m_Edit;

        public TextBox(Application application) : base(application) { m_Edit = new TextEdit(application); }

        public double x { get; set; }
        public double y { get; set; }
        public double z { get; set; }
        public string Text { get; set; } = "";
        public TextEdit Edit { get { return m_Edit; } }
        public double BorderOffset { get; set; }
        public TextPlacementTypeConstants PlacementType { get; set; } = TextPlacementTypeConstants.igTextPlacementFree;

        private string[] Lines { get { return (Text ?? "").Replace("\r\n", "\n").Split('\n', '\r'); } }

        public double Width
        {
            get
            {
                int longest = 0;
                foreach (string line in Lines) longest = Math.Max(longest, line.Length);
                return longest * m_Edit.TextSize * 0.6;
            }
        }

        public double Height { get { return Lines.Length * m_Edit.TextSize * 1.2; } }
    }

    /// <summary>Text boxes of a sheet (1-based).</summary>
    public class TextBoxes : GraphicCollection<TextBox>
    {
        internal TextBoxes(Application application, object parent) : base(application, parent) { }

        public TextBox Add(double x1, double y1, double z1)
        {
            return Adopt(new TextBox(App) { x = x1, y = y1, z = z1 });
        }
    }

    /// <summary>Line style of a 2D element.</summary>
    public class GeometryStyle2d : SEObject
    {
        internal GeometryStyle2d(Application application) : base(application) { }

        public double Width { get; set; }
        /// <summary>Colour as an RGB integer.</summary>
        public int LinearColor { get; set; }
    }

    /// <summary>A 2D line between two points.</summary>
    public class Line2d : GraphicObject
    {
        private readonly GeometryStyle2d m_Style;

        public Line2d(Application application) : base(application) { m_Style = new GeometryStyle2d(application); }

        public double X1 { get; set; }
        public double Y1 { get; set; }
        public double X2 { get; set; }
        public double Y2 { get; set; }
        public GeometryStyle2d Style { get { return m_Style; } }
        public double Length { get { return Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)); } }

        public void GetStartPoint(ref double x, ref double y) { x = X1; y = Y1; }
        public void GetEndPoint(ref double x, ref double y) { x = X2; y = Y2; }
    }

    /// <summary>2D lines of a sheet (1-based).</summary>
    public class Lines2d : GraphicCollection<Line2d>
    {
        internal Lines2d(Application application, object parent) : base(application, parent) { }

        public Line2d AddBy2Points(double x1, double y1, double x2, double y2)
        {
            return Adopt(new Line2d(App) { X1 = x1, Y1 = y1, X2 = x2, Y2 = y2 });
        }
    }
}
