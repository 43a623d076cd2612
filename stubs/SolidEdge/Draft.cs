// Stand-in for SolidEdgeDraft: the draft document with its sheets (working and background
// sections), sheet setup (size in metres), layers, dimensions, text boxes, 2D lines and the
// attribute sets stored on a sheet.
using System;
using System.Collections;
using System.Collections.Generic;
using SolidEdgeStandIn;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdgeDraft_VALRETIA
{
    public class DraftDocument : SolidEdgeDocument
    {
        internal readonly List<Sheet> SheetList = new List<Sheet>();
        private Sheet m_ActiveSheet;

        public DraftDocument(Application application) : base(application) { }

        public override DocumentTypeConstants Type { get { return DocumentTypeConstants.igDraftDocument; } }

        internal override IEnumerable<Dimension> AllDimensions
        {
            get
            {
                List<Dimension> all = new List<Dimension>();
                foreach (Sheet s in SheetList) all.AddRange(s.Dimensions.List);
                return all;
            }
        }

        /// <summary>All sheets, working and background.</summary>
        public Sheets Sheets { get { return new Sheets(App, this, null); } }

        public Sections Sections { get { return new Sections(App, this); } }

        public Sheet ActiveSheet
        {
            get
            {
                if (m_ActiveSheet == null) throw new System.Runtime.InteropServices.COMException("No active sheet.", unchecked((int)0x80004005));
                return m_ActiveSheet;
            }
            internal set { m_ActiveSheet = value; }
        }

        internal Sheet ActiveSheetOrNull { get { return m_ActiveSheet; } }

        /// <summary>Section of the active sheet.</summary>
        public SheetSectionTypeConstants ActiveSectionType
        {
            get { return ActiveSheet.SectionType; }
        }

        /// <summary>Stand-in: adds a sheet.</summary>
        public Sheet AddSheet(string Name, SheetSectionTypeConstants SectionType)
        {
            Sheet s = new Sheet(App, this) { Name = Name, SectionType = SectionType };
            SheetList.Add(s);
            if (m_ActiveSheet == null && SectionType == SheetSectionTypeConstants.igWorkingSection) m_ActiveSheet = s;
            return s;
        }

        internal Sheet FindSheet(string name)
        {
            foreach (Sheet s in SheetList) if (string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)) return s;
            return null;
        }
    }

    /// <summary>Sheets of a draft, all or those of one section (1-based, or by name).</summary>
    public class Sheets : SEObject, IEnumerable
    {
        private readonly DraftDocument m_Doc;
        private readonly SheetSectionTypeConstants? m_Section;

        internal Sheets(Application application, DraftDocument doc, SheetSectionTypeConstants? section) : base(application)
        {
            m_Doc = doc;
            m_Section = section;
        }

        private List<Sheet> List
        {
            get { return m_Doc.SheetList.FindAll(s => m_Section == null || s.SectionType == m_Section.Value); }
        }

        public int Count { get { return List.Count; } }

        public Sheet Item(object Index)
        {
            if (Index is string name)
            {
                Sheet s = List.Find(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (s == null) throw new ArgumentException("No sheet " + name, "Index");
                return s;
            }
            return List[Convert.ToInt32(Index) - 1];
        }

        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }
    }

    /// <summary>The sections of a draft.</summary>
    public class Sections : SEObject
    {
        private readonly DraftDocument m_Doc;

        internal Sections(Application application, DraftDocument doc) : base(application) { m_Doc = doc; }

        public Section WorkingSection { get { return new Section(App, m_Doc, SheetSectionTypeConstants.igWorkingSection); } }
        public Section BackgroundSection { get { return new Section(App, m_Doc, SheetSectionTypeConstants.igBackgroundSection); } }
    }

    /// <summary>A section (working or background) of a draft.</summary>
    public class Section : SEObject
    {
        private readonly DraftDocument m_Doc;

        internal Section(Application application, DraftDocument doc, SheetSectionTypeConstants type) : base(application)
        {
            m_Doc = doc;
            Type = type;
        }

        public SheetSectionTypeConstants Type { get; private set; }
        public Sheets Sheets { get { return new Sheets(App, m_Doc, Type); } }
    }

    /// <summary>Size of a sheet in metres.</summary>
    public class SheetSetup : SEObject
    {
        /// <summary>
        /// This stub keeps only the sheet width and height, with fixed starting values; the Solid
        /// Edge SheetSetup also has other members, such as the size option, which are absent here.
        /// </summary>
        internal SheetSetup(Application application) : base(application) { }

        public double SheetWidth { get; set; } = 0.42;
        public double SheetHeight { get; set; } = 0.297;
    }

    /// <summary>A sheet of a draft.</summary>
    public class Sheet : AttributedObject
    {
        private readonly DraftDocument m_Doc;
        private readonly SheetSetup m_Setup;
        private readonly Dimensions m_Dimensions;
        private readonly TextBoxes m_TextBoxes;
        private readonly Lines2d m_Lines2d;
        private readonly Layers m_Layers;

        internal Sheet(Application application, DraftDocument doc) : base(application)
        {
            m_Doc = doc;
            m_Setup = new SheetSetup(application);
            m_Dimensions = new Dimensions(application, this);
            m_TextBoxes = new TextBoxes(application, this);
            m_Lines2d = new Lines2d(application, this);
            m_Layers = new Layers(application, this);
        }

        public string Name { get; set; } = "";
        public object Parent { get { return m_Doc; } }
        public SheetSectionTypeConstants SectionType { get; internal set; }
        public Section Section { get { return new Section(App, m_Doc, SectionType); } }
        /// <summary>Name of the background sheet of a working sheet ("" for none).</summary>
        public string BackgroundName { get; set; } = "";
        public bool BackgroundVisible { get; set; } = true;

        /// <summary>The background sheet of a working sheet; Nothing when it has none.</summary>
        public Sheet Background
        {
            get { return BackgroundName == "" ? null : m_Doc.FindSheet(BackgroundName); }
        }

        public SheetSetup SheetSetup { get { return m_Setup; } }
        public Dimensions Dimensions { get { return m_Dimensions; } }
        public TextBoxes TextBoxes { get { return m_TextBoxes; } }
        public Lines2d Lines2d { get { return m_Lines2d; } }
        public Layers Layers { get { return m_Layers; } }

        internal string ActiveLayerName { get { return m_Layers.ActiveLayerOrNull == null ? "" : m_Layers.ActiveLayerOrNull.Name; } }

        /// <summary>Makes this sheet the active sheet of its draft.</summary>
        public void Activate()
        {
            m_Doc.ActiveSheet = this;
        }
    }

    /// <summary>Layers of a sheet (1-based, or by name).</summary>
    public class Layers : SEObject, IEnumerable
    {
        internal readonly List<Layer> List = new List<Layer>();
        internal Layer ActiveLayerOrNull;

        internal Layers(Application application, Sheet sheet) : base(application) { Parent = sheet; }

        public object Parent { get; private set; }
        public int Count { get { return List.Count; } }

        public Layer Item(object Index)
        {
            if (Index is string name)
            {
                Layer l = List.Find(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (l == null) throw new ArgumentException("No layer " + name, "Index");
                return l;
            }
            return List[Convert.ToInt32(Index) - 1];
        }

        public Layer ActiveLayer
        {
            get
            {
                if (ActiveLayerOrNull == null) throw new System.Runtime.InteropServices.COMException("No active layer.", unchecked((int)0x80004005));
                return ActiveLayerOrNull;
            }
        }

        public Layer Add(string Name)
        {
            if (List.Exists(x => string.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)))
                throw new System.Runtime.InteropServices.COMException("Layer exists: " + Name, unchecked((int)0x80070057));
            Layer l = new Layer(App, this) { Name = Name };
            List.Add(l);
            if (ActiveLayerOrNull == null) ActiveLayerOrNull = l;
            return l;
        }

        public IEnumerator GetEnumerator() { return List.ToArray().GetEnumerator(); }
    }

    /// <summary>A layer of a sheet.</summary>
    public class Layer : SEObject
    {
        private readonly Layers m_Layers;

        internal Layer(Application application, Layers layers) : base(application) { m_Layers = layers; }

        public string Name { get; set; } = "";
        public bool Show { get; set; } = true;
        public bool Locatable { get; set; } = true;
        public bool IsActive { get { return m_Layers.ActiveLayerOrNull == this; } }

        public void Activate()
        {
            m_Layers.ActiveLayerOrNull = this;
        }

        public void Delete()
        {
            if (IsActive) throw new System.Runtime.InteropServices.COMException("The active layer cannot be deleted.", unchecked((int)0x80004005));
            m_Layers.List.Remove(this);
        }
    }
}
