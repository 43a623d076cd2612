// Stand-in for the document side of the Solid Edge framework (SolidEdgeFramework: the document
// base, Variables / VariableList / Variable, UnitsOfMeasure, AttributeSets). Documents are held
// in memory; DocumentFile loads and writes them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using SolidEdgeStandIn;
using SolidEdgeConstant_VALRETIA;
using SolidEdgeConstants_VALRETIA;

namespace SolidEdgeStandIn
{
    /// <summary>Base of the stand-in objects that carry attribute sets (documents, sheets, graphic objects).</summary>
    public abstract class AttributedObject : SEObject
    {
        private SolidEdgeFramework_VALRETIA.AttributeSets m_AttributeSets;

        protected AttributedObject(SolidEdgeFramework_VALRETIA.Application application) : base(application) { }

        public SolidEdgeFramework_VALRETIA.AttributeSets AttributeSets
        {
            get
            {
                if (m_AttributeSets == null) m_AttributeSets = new SolidEdgeFramework_VALRETIA.AttributeSets(App, this);
                return m_AttributeSets;
            }
        }

        public bool IsAttributeSetPresent(string Name)
        {
            return m_AttributeSets != null && m_AttributeSets.Find(Name) != null;
        }

        internal bool HasAttributeSets { get { return m_AttributeSets != null && m_AttributeSets.Count > 0; } }
    }
}

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>What part and draft documents share.</summary>
    public abstract class SolidEdgeDocument : AttributedObject
    {
        private readonly Variables m_Variables;
        private readonly UnitsOfMeasure m_UnitsOfMeasure;
        private readonly SummaryInfo m_SummaryInfo;
        private string m_FullName = "";

        protected SolidEdgeDocument(Application application) : base(application)
        {
            m_Variables = new Variables(application, this);
            m_UnitsOfMeasure = new UnitsOfMeasure(application);
            m_SummaryInfo = new SummaryInfo(application);
        }

        public abstract DocumentTypeConstants Type { get; }

        /// <summary>File name with extension.</summary>
        public string Name { get { return System.IO.Path.GetFileName(m_FullName); } }
        /// <summary>Folder of the file.</summary>
        public string Path { get { return m_FullName == "" ? "" : System.IO.Path.GetDirectoryName(m_FullName); } }
        public string FullName { get { return m_FullName; } internal set { m_FullName = value ?? ""; } }
        public object Parent { get { return App; } }
        public bool Dirty { get; set; }
        public bool ReadOnly { get; set; }

        public Variables Variables { get { return m_Variables; } }
        public UnitsOfMeasure UnitsOfMeasure { get { return m_UnitsOfMeasure; } }
        public SummaryInfo SummaryInfo { get { return m_SummaryInfo; } }

        /// <summary>The stand-in holds no geometry to recompute: nothing changes.</summary>
        public void Recompute() { }

        /// <summary>All dimensions of the document, in file order.</summary>
        internal abstract IEnumerable<SolidEdgeFrameworkSupport_VALRETIA.Dimension> AllDimensions { get; }

        /// <summary>Writes the document to its file.</summary>
        public void Save()
        {
            DocumentFile.Write(this, m_FullName);
            Dirty = false;
        }

        /// <summary>Writes the document to another file, which becomes its file.</summary>
        public void SaveAs(string NewName)
        {
            string full = System.IO.Path.GetFullPath(NewName);
            DocumentFile.Write(this, full);
            m_FullName = full;
            Dirty = false;
        }

        /// <summary>Writes a copy; the document keeps its file.</summary>
        public void SaveCopyAs(string NewName)
        {
            DocumentFile.Write(this, System.IO.Path.GetFullPath(NewName));
        }

        public void Activate()
        {
            App.ActiveDocumentOrNull = this;
        }

        public void Close(object SaveChanges = null)
        {
            if (SaveChanges is bool b && b) Save();
            Documents docs = App.Documents;
            docs.List.Remove(this);
            if (App.ActiveDocumentOrNull == this) App.ActiveDocumentOrNull = docs.List.Count > 0 ? docs.List[docs.List.Count - 1] : null;
        }
    }

    /// <summary>File properties of a document (saved with it).</summary>
    public class SummaryInfo : SEObject
    {
        internal SummaryInfo(Application application) : base(application) { }

        public string Comments { get; set; } = "";
    }

    /// <summary>A variable of a document that is no dimension.</summary>
    public class Variable : AttributedObject
    {
        internal Variable(Application application) : base(application) { }

        public string Name { get; set; } = "";
        public string DisplayName { get; set; } = "";
        /// <summary>Value in metres (lengths) or radians (angles), or a plain number.</summary>
        public double Value { get; set; }
        public string Formula { get; set; } = "";
    }

    /// <summary>The variable table of a document: its variables and its dimensions (1-based).</summary>
    public class Variables : SEObject, IEnumerable
    {
        private readonly SolidEdgeDocument m_Document;
        internal readonly List<Variable> UserVariables = new List<Variable>();

        internal Variables(Application application, SolidEdgeDocument document) : base(application)
        {
            m_Document = document;
        }

        private List<object> All()
        {
            List<object> all = new List<object>();
            foreach (SolidEdgeFrameworkSupport_VALRETIA.Dimension d in m_Document.AllDimensions) all.Add(d);
            all.AddRange(UserVariables);
            return all;
        }

        public int Count { get { return All().Count; } }

        public object Item(object Index)
        {
            List<object> all = All();
            if (Index is string name)
            {
                foreach (object o in all) if (NameOf(o) == name) return o;
                throw new ArgumentException("No variable " + name, "Index");
            }
            return all[Convert.ToInt32(Index) - 1];
        }

        /// <summary>Adds a variable with the value of the formula (a number).</summary>
        public Variable Add(string pName, string pFormula)
        {
            Variable v = new Variable(App) { Name = pName, Formula = pFormula ?? "" };
            double value;
            if (double.TryParse(pFormula, NumberStyles.Float, CultureInfo.InvariantCulture, out value)) v.Value = value;
            UserVariables.Add(v);
            m_Document.Dirty = true;
            return v;
        }

        /// <summary>Variables whose name matches the criterion (* and ? as wildcards).</summary>
        public VariableList Query(string pFindCriterium, object NamedBy, VariableVarType VarType, bool CaseInsensitive)
        {
            // The NamedBy argument is ignored in this stub, and the pattern is always matched
            // against Name; in Solid Edge, NamedBy chooses which of a variable's names the
            // criterion is matched against.
            Regex re = new Regex("^" + Regex.Escape(pFindCriterium ?? "*").Replace("\\*", ".*").Replace("\\?", ".") + "$",
                CaseInsensitive ? RegexOptions.IgnoreCase : RegexOptions.None);
            VariableList list = new VariableList(App);
            foreach (object o in All())
            {
                if (VarType == VariableVarType.seOnlyDimensionVariables && !(o is SolidEdgeFrameworkSupport_VALRETIA.Dimension dim && !dim.Synchronous)) continue;
                if (re.IsMatch(NameOf(o))) list.Items.Add(o);
            }
            return list;
        }

        private static string NameOf(object o)
        {
            return o is Variable v ? v.Name : ((SolidEdgeFrameworkSupport_VALRETIA.Dimension)o).Name;
        }

        public IEnumerator GetEnumerator() { return All().GetEnumerator(); }
    }

    /// <summary>The result of Variables.Query (1-based).</summary>
    public class VariableList : SEObject, IEnumerable
    {
        internal readonly List<object> Items = new List<object>();

        internal VariableList(Application application) : base(application) { }

        public int Count { get { return Items.Count; } }
        public object Item(object Index) { return Items[Convert.ToInt32(Index) - 1]; }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    /// <summary>
    /// Units of a document. Lengths are metres inside and millimetres outside: FormatUnit gives
    /// e.g. "25.00 mm" (current culture's decimal separator), ParseUnit reads "25", "25 mm",
    /// "2,5 cm", "0.025 m" or "1 in" and gives metres. Angles: radians inside, degrees outside ("°").
    /// </summary>
    public class UnitsOfMeasure : SEObject, IEnumerable
    {
        private readonly UnitOfMeasure m_Distance;
        private readonly UnitOfMeasure m_Angle;

        internal UnitsOfMeasure(Application application) : base(application)
        {
            m_Distance = new UnitOfMeasure(application, UnitTypeConstants.igUnitDistance) { Units = 17, Precision = (int)DistancePrecisionConstants.igDistancePrecisionTwoDec };
            m_Angle = new UnitOfMeasure(application, UnitTypeConstants.igUnitAngle) { Units = 1, Precision = (int)DistancePrecisionConstants.igDistancePrecisionTwoDec };
        }

        public int Count { get { return 2; } }

        public UnitOfMeasure Item(object Index)
        {
            int i = Convert.ToInt32(Index);
            if (i == (int)UnitTypeConstants.igUnitDistance) return m_Distance;
            if (i == (int)UnitTypeConstants.igUnitAngle) return m_Angle;
            throw new ArgumentException("Unknown unit type " + i, "Index");
        }

        public object FormatUnit(int UnitType, double Value, object PrecisionConstant = null)
        {
            UnitOfMeasure uom = Item(UnitType);
            int precision = PrecisionConstant == null || PrecisionConstant == Type.Missing ? uom.Precision : Convert.ToInt32(PrecisionConstant);
            int digits = precision % 100;
            string format = precision >= 200 ? "0." + new string('#', digits) : "F" + digits;
            if (UnitType == (int)UnitTypeConstants.igUnitAngle)
                return (Value * 180.0 / Math.PI).ToString(format, CultureInfo.CurrentCulture) + " °";
            return (Value * 1000.0).ToString(format, CultureInfo.CurrentCulture) + " mm";
        }

        public object ParseUnit(int UnitType, string ValueString)
        {
            Item(UnitType);
            Match m = Regex.Match(ValueString ?? "", @"^\s*([-+]?[0-9]*[.,]?[0-9]+(?:[eE][-+]?[0-9]+)?)\s*(mm|cm|m|in|""|°|deg|rad)?\s*$");
            if (!m.Success) throw new System.Runtime.InteropServices.COMException("Invalid value: " + ValueString, unchecked((int)0x80070057));
            double number = double.Parse(m.Groups[1].Value.Replace(',', '.'), CultureInfo.InvariantCulture);
            string unit = m.Groups[2].Value;
            if (UnitType == (int)UnitTypeConstants.igUnitAngle)
                return unit == "rad" ? number : number * Math.PI / 180.0;
            switch (unit)
            {
                case "m": return number;
                case "cm": return number / 100.0;
                case "in":
                case "\"": return number * 0.0254;
                default: return number / 1000.0;
            }
        }

        public IEnumerator GetEnumerator() { return new[] { m_Distance, m_Angle }.GetEnumerator(); }
    }

    /// <summary>Display settings of one unit type.</summary>
    public class UnitOfMeasure : SEObject
    {
        internal UnitOfMeasure(Application application, UnitTypeConstants type) : base(application) { Type = (int)type; }

        public int Type { get; private set; }
        /// <summary>Readout unit code (17: millimetres); the stand-in keeps it but always shows millimetres.</summary>
        public int Units { get; set; }
        /// <summary>Default precision of FormatUnit (a DistancePrecisionConstants value).</summary>
        public int Precision { get; set; }
    }

    /// <summary>Attribute sets of an object (1-based, or by name).</summary>
    public class AttributeSets : SEObject, IEnumerable
    {
        internal readonly List<AttributeSet> List = new List<AttributeSet>();

        internal AttributeSets(Application application, object parent) : base(application) { Parent = parent; }

        public object Parent { get; private set; }
        public int Count { get { return List.Count; } }

        internal AttributeSet Find(string name)
        {
            foreach (AttributeSet s in List) if (string.Equals(s.SetName, name, StringComparison.OrdinalIgnoreCase)) return s;
            return null;
        }

        public AttributeSet Item(object Index)
        {
            if (Index is string name)
            {
                AttributeSet s = Find(name);
                if (s == null) throw new System.Runtime.InteropServices.COMException("No attribute set " + name, unchecked((int)0x80070057));
                return s;
            }
            return List[Convert.ToInt32(Index) - 1];
        }

        public AttributeSet Add(string Name)
        {
            if (Find(Name) != null) throw new System.Runtime.InteropServices.COMException("Attribute set exists: " + Name, unchecked((int)0x80070057));
            AttributeSet s = new AttributeSet(App, Name);
            List.Add(s);
            return s;
        }

        public void Remove(string Name)
        {
            AttributeSet s = Find(Name);
            if (s == null) throw new System.Runtime.InteropServices.COMException("No attribute set " + Name, unchecked((int)0x80070057));
            List.Remove(s);
        }

        public IEnumerator GetEnumerator() { return List.ToArray().GetEnumerator(); }
    }

    /// <summary>A named set of attributes (1-based, or by name).</summary>
    public class AttributeSet : SEObject, IEnumerable
    {
        internal readonly List<Attribute> List = new List<Attribute>();

        internal AttributeSet(Application application, string name) : base(application) { SetName = name; }

        public string SetName { get; set; }
        public int Count { get { return List.Count; } }

        internal Attribute Find(string name)
        {
            foreach (Attribute a in List) if (string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase)) return a;
            return null;
        }

        public Attribute Item(object Index)
        {
            if (Index is string name)
            {
                Attribute a = Find(name);
                if (a == null) throw new System.Runtime.InteropServices.COMException("No attribute " + name, unchecked((int)0x80070057));
                return a;
            }
            return List[Convert.ToInt32(Index) - 1];
        }

        public Attribute Add(string Name, AttributeTypeConstants AttributeType)
        {
            if (Find(Name) != null) throw new System.Runtime.InteropServices.COMException("Attribute exists: " + Name, unchecked((int)0x80070057));
            Attribute a = new Attribute(App, Name, AttributeType);
            List.Add(a);
            return a;
        }

        public void Remove(string Name)
        {
            Attribute a = Find(Name);
            if (a != null) List.Remove(a);
        }

        public IEnumerator GetEnumerator() { return List.ToArray().GetEnumerator(); }
    }

    /// <summary>One attribute; Value is kept in the attribute's type.</summary>
    public class Attribute : SEObject
    {
        private object m_Value;

        internal Attribute(Application application, string name, AttributeTypeConstants type) : base(application)
        {
            Name = name;
            Type = type;
            m_Value = Convert(type, null);
        }

        public string Name { get; private set; }
        public AttributeTypeConstants Type { get; private set; }

        public object Value
        {
            get { return m_Value; }
            set { m_Value = Convert(Type, value); }
        }

        internal static object Convert(AttributeTypeConstants type, object value)
        {
            CultureInfo inv = CultureInfo.InvariantCulture;
            switch (type)
            {
                case AttributeTypeConstants.seInteger: return value == null ? 0 : System.Convert.ToInt32(value, inv);
                case AttributeTypeConstants.seDouble: return value == null ? 0.0 : System.Convert.ToDouble(value, inv);
                case AttributeTypeConstants.seBoolean: return value != null && System.Convert.ToBoolean(value, inv);
                default: return value == null ? "" : System.Convert.ToString(value, inv);
            }
        }
    }
}
