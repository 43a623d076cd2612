// Loader and writer of the stand-in's own document files (stand-in for Solid Edge's part and
// draft files, which are not to be had). Format (UTF-8 text):
//
//   ; comment (also '#')          blank lines are ignored
//   [Document]                    first block: Type=Part | Draft (without it: by extension,
//                                 .dft = Draft, else Part), DistanceUnits=17, Precision=<DistancePrecisionConstants name>,
//                                 Comments (SummaryInfo.Comments)
//   [Variable]                    Name, DisplayName, Value, Formula            (a variable of the document)
//   [Sheet]                       (draft) Name, Section=Working | Background, Background=<name of its background sheet>,
//                                 BackgroundVisible=1, Width, Height (metres), Active=1, ActiveLayer=<layer name>
//   [Layer]                       Name, Show=1, Locatable=1                     (of the last sheet; a sheet without
//                                                                               layers gets the layer "Default")
//   [Dimension]                   Name, DisplayName, SystemName, VariableTableName, Formula,
//                                 Type=<DimTypeConstants name, e.g. igDimDistance>, DisplayType=<DimDispTypeConstants
//                                 name, e.g. igTolerance>, Status=<DimStatusConstants name, e.g. igDimStatusDriving>,
//                                 Value (metres, or radians for igDimAngular),
//                                 Upper, Lower (tolerance texts, e.g. +0.1 / -0.05), Class (fit symbol, e.g. H7),
//                                 Hole, Shaft (classes of a hole/shaft fit, e.g. H7 and g6),
//                                 StandardFit=0|1, Text=<display texts, separated by |>, Style=<style name>,
//                                 AutoSuppressDiameter=0|1, Layer       (part: of the document; draft: of the last sheet)
//                                 Synchronous=0|1 (a synchronous dimension: only a query for
//                                 seDimensionAndRelationshipVariables finds it)
//   [TextBox]                     X, Y, Z, Text, Font, TextSize, Color, BorderOffset, PlacementType, Layer (of the last sheet)
//   [Line]                        X1, Y1, X2, Y2, Width, Color (RGB integer), Layer                 (of the last sheet)
//   [AttributeSet]                Name=<set name>, then one line per attribute: <name>=<type>:<value> with type
//                                 seInteger | seDouble | seBoolean | seStringUnicode. Belongs to the block before it
//                                 (Document, Sheet, Dimension, TextBox, Line or Variable).
//
// Each field is Key=Value on its own line; the value is everything after the first '='. Numbers use
// a decimal point. In values "\n" stands for a line break and "\\" for a backslash. Keys not
// named above are an error (so a slip in a hand-written file shows). SaveAs writes the same format.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using SolidEdgeStandIn;
using SolidEdgeConstant_VALRETIA;
using SolidEdgeConstants_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using SolidEdgeDraft_VALRETIA;

namespace SolidEdgeStandIn
{
    public static class DocumentFile
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        private class Block
        {
            public string Kind;
            public int Line;
            public readonly List<KeyValuePair<string, string>> Fields = new List<KeyValuePair<string, string>>();

            public string Get(string key, string def = null)
            {
                foreach (var f in Fields) if (string.Equals(f.Key, key, StringComparison.OrdinalIgnoreCase)) return f.Value;
                return def;
            }

            public double Num(string key, double def = 0)
            {
                string v = Get(key);
                return v == null ? def : double.Parse(v, NumberStyles.Float, Inv);
            }

            public bool Bool(string key, bool def)
            {
                string v = Get(key);
                if (v == null) return def;
                return v == "1" || string.Equals(v, "true", StringComparison.OrdinalIgnoreCase);
            }

            public T Enum<T>(string key, T def, string prefix) where T : struct
            {
                string v = Get(key);
                if (v == null) return def;
                T result;
                if (System.Enum.TryParse(v, true, out result) || System.Enum.TryParse(prefix + v, true, out result)) return result;
                throw new FormatException("Line " + Line + ": unknown " + key + " '" + v + "'");
            }

            public void Check(params string[] keys)
            {
                foreach (var f in Fields)
                    if (Array.FindIndex(keys, k => string.Equals(k, f.Key, StringComparison.OrdinalIgnoreCase)) < 0)
                        throw new FormatException("Line " + Line + ": unknown field '" + f.Key + "' in [" + Kind + "]");
            }
        }

        internal static SolidEdgeDocument Create(Application app, DocumentTypeConstants type)
        {
            if (type == DocumentTypeConstants.igDraftDocument) return new DraftDocument(app);
            return new PartDocument(app);
        }

        /// <summary>Reads a document file.</summary>
        public static SolidEdgeDocument Load(Application app, string fileName)
        {
            string full = Path.GetFullPath(fileName);
            if (!File.Exists(full)) throw new System.Runtime.InteropServices.COMException("File not found: " + fileName, unchecked((int)0x80030002));
            List<Block> blocks = Parse(File.ReadAllLines(full, Encoding.UTF8));

            bool draft = string.Equals(Path.GetExtension(full), ".dft", StringComparison.OrdinalIgnoreCase);
            if (blocks.Count > 0 && blocks[0].Kind == "Document" && blocks[0].Get("Type") != null)
                draft = string.Equals(blocks[0].Get("Type"), "Draft", StringComparison.OrdinalIgnoreCase);
            SolidEdgeDocument doc = Create(app, draft ? DocumentTypeConstants.igDraftDocument : DocumentTypeConstants.igPartDocument);
            doc.FullName = full;

            AttributedObject last = doc;
            Sheet sheet = null;
            Sheet activeSheet = null;
            Dictionary<Sheet, string> activeLayers = new Dictionary<Sheet, string>();
            foreach (Block b in blocks)
            {
                switch (b.Kind)
                {
                    case "Document":
                        b.Check("Type", "DistanceUnits", "Precision", "Comments");
                        doc.SummaryInfo.Comments = b.Get("Comments", "");
                        UnitOfMeasure dist = doc.UnitsOfMeasure.Item((int)UnitTypeConstants.igUnitDistance);
                        dist.Units = (int)b.Num("DistanceUnits", dist.Units);
                        dist.Precision = (int)b.Enum("Precision", (DistancePrecisionConstants)dist.Precision, "ig");
                        last = doc;
                        break;
                    case "Variable":
                        b.Check("Name", "DisplayName", "Value", "Formula");
                        Variable v = new Variable(app) { Name = b.Get("Name", ""), DisplayName = b.Get("DisplayName", ""), Value = b.Num("Value"), Formula = b.Get("Formula", "") };
                        doc.Variables.UserVariables.Add(v);
                        last = v;
                        break;
                    case "Sheet":
                        b.Check("Name", "Section", "Background", "BackgroundVisible", "Width", "Height", "Active", "ActiveLayer");
                        if (!draft) throw new FormatException("Line " + b.Line + ": [Sheet] in a part document");
                        string section = b.Get("Section", "Working");
                        if (!section.StartsWith("ig", StringComparison.OrdinalIgnoreCase)) section = "ig" + section + "Section";
                        sheet = ((DraftDocument)doc).AddSheet(b.Get("Name", ""), (SheetSectionTypeConstants)Enum.Parse(typeof(SheetSectionTypeConstants), section, true));
                        sheet.BackgroundName = b.Get("Background", "");
                        sheet.BackgroundVisible = b.Bool("BackgroundVisible", true);
                        sheet.SheetSetup.SheetWidth = b.Num("Width", sheet.SheetSetup.SheetWidth);
                        sheet.SheetSetup.SheetHeight = b.Num("Height", sheet.SheetSetup.SheetHeight);
                        if (b.Bool("Active", false)) activeSheet = sheet;
                        if (b.Get("ActiveLayer") != null) activeLayers[sheet] = b.Get("ActiveLayer");
                        last = sheet;
                        break;
                    case "Layer":
                        b.Check("Name", "Show", "Locatable");
                        Layer layer = NeedSheet(sheet, b).Layers.Add(b.Get("Name", ""));
                        layer.Show = b.Bool("Show", true);
                        layer.Locatable = b.Bool("Locatable", true);
                        break;
                    case "Dimension":
                        b.Check("Name", "DisplayName", "SystemName", "VariableTableName", "Formula", "Type", "DisplayType", "Status", "Value",
                            "Upper", "Lower", "Class", "Hole", "Shaft", "StandardFit", "Text", "Style", "AutoSuppressDiameter", "Layer", "Synchronous");
                        Dimension d = new Dimension(app)
                        {
                            Name = b.Get("Name", ""),
                            DisplayName = b.Get("DisplayName", ""),
                            SystemName = b.Get("SystemName", ""),
                            VariableTableName = b.Get("VariableTableName", ""),
                            Formula = b.Get("Formula", ""),
                            DimensionType = b.Enum("Type", DimTypeConstants.igDimDistance, "igDim"),
                            DisplayType = b.Enum("DisplayType", DimDispTypeConstants.igNominal, "ig"),
                            StatusOfDimension = b.Enum("Status", DimStatusConstants.igDimStatusDriving, "igDimStatus"),
                            Value = b.Num("Value"),
                            PrimaryUpperTolerance = b.Get("Upper", ""),
                            PrimaryLowerTolerance = b.Get("Lower", ""),
                            PrimaryToleranceSymbol = b.Get("Class", ""),
                            HoleClassString = b.Get("Hole", ""),
                            ShaftClassString = b.Get("Shaft", ""),
                            UseStandardLimitAndFitTolerance = b.Bool("StandardFit", false),
                            Synchronous = b.Bool("Synchronous", false),
                            Layer = b.Get("Layer", ""),
                        };
                        if (b.Get("Text") != null) d.DisplayTexts.AddRange(b.Get("Text").Split('|'));
                        d.Style.Name = b.Get("Style", d.Style.Name);
                        d.Style.AutoSuppressDiameter = b.Bool("AutoSuppressDiameter", false);
                        if (draft) NeedSheet(sheet, b).Dimensions.Adopt(d);
                        else { d.Owner = ((PartDocument)doc).DimensionList; ((PartDocument)doc).DimensionList.Add(d); }
                        last = d;
                        break;
                    case "TextBox":
                        b.Check("X", "Y", "Z", "Text", "Font", "TextSize", "Color", "BorderOffset", "PlacementType", "Layer");
                        TextBox t = new TextBox(app) { x = b.Num("X"), y = b.Num("Y"), z = b.Num("Z"), Text = b.Get("Text", ""), BorderOffset = b.Num("BorderOffset"), Layer = b.Get("Layer", "") };
                        t.PlacementType = b.Enum("PlacementType", t.PlacementType, "igTextPlacement");
                        t.Edit.Font = b.Get("Font", t.Edit.Font);
                        t.Edit.TextSize = b.Num("TextSize", t.Edit.TextSize);
                        t.Edit.Color = (int)b.Num("Color");
                        last = NeedSheet(sheet, b).TextBoxes.Adopt(t);
                        break;
                    case "Line":
                        b.Check("X1", "Y1", "X2", "Y2", "Width", "Color", "Layer");
                        Line2d l = new Line2d(app) { X1 = b.Num("X1"), Y1 = b.Num("Y1"), X2 = b.Num("X2"), Y2 = b.Num("Y2"), Layer = b.Get("Layer", "") };
                        l.Style.Width = b.Num("Width");
                        l.Style.LinearColor = (int)b.Num("Color");
                        last = NeedSheet(sheet, b).Lines2d.Adopt(l);
                        break;
                    case "AttributeSet":
                        AttributeSet set = last.AttributeSets.Add(b.Get("Name", ""));
                        foreach (var f in b.Fields)
                        {
                            if (string.Equals(f.Key, "Name", StringComparison.OrdinalIgnoreCase)) continue;
                            int colon = f.Value.IndexOf(':');
                            if (colon < 0) throw new FormatException("Line " + b.Line + ": attribute '" + f.Key + "' needs <type>:<value>");
                            AttributeTypeConstants type;
                            if (!System.Enum.TryParse(f.Value.Substring(0, colon), true, out type)) throw new FormatException("Line " + b.Line + ": unknown attribute type in '" + f.Value + "'");
                            set.Add(f.Key, type).Value = f.Value.Substring(colon + 1);
                        }
                        break;
                    default:
                        throw new FormatException("Line " + b.Line + ": unknown block [" + b.Kind + "]");
                }
            }

            if (draft)
            {
                DraftDocument dd = (DraftDocument)doc;
                foreach (Sheet s in dd.SheetList)
                {
                    if (s.Layers.Count == 0) s.Layers.Add("Default");
                    string active;
                    s.Layers.ActiveLayerOrNull = activeLayers.TryGetValue(s, out active) ? s.Layers.Item(active) : s.Layers.List[0];
                    foreach (Dimension d in s.Dimensions.List) if (d.Layer == "") d.Layer = s.ActiveLayerName;
                    foreach (TextBox t in s.TextBoxes.List) if (t.Layer == "") t.Layer = s.ActiveLayerName;
                    foreach (Line2d l in s.Lines2d.List) if (l.Layer == "") l.Layer = s.ActiveLayerName;
                }
                if (activeSheet != null) dd.ActiveSheet = activeSheet;
                else if (dd.ActiveSheetOrNull == null && dd.SheetList.Count > 0) dd.ActiveSheet = dd.SheetList[0];
            }
            return doc;
        }

        private static Sheet NeedSheet(Sheet sheet, Block b)
        {
            if (sheet == null) throw new FormatException("Line " + b.Line + ": [" + b.Kind + "] needs a [Sheet] before it");
            return sheet;
        }

        private static List<Block> Parse(string[] lines)
        {
            List<Block> blocks = new List<Block>();
            Block current = null;
            for (int i = 0; i < lines.Length; i++)
            {
                string line = lines[i].Trim();
                if (line == "" || line.StartsWith(";") || line.StartsWith("#")) continue;
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    current = new Block { Kind = line.Substring(1, line.Length - 2).Trim(), Line = i + 1 };
                    blocks.Add(current);
                    continue;
                }
                int eq = line.IndexOf('=');
                if (current == null || eq <= 0) throw new FormatException("Line " + (i + 1) + ": expected [Block] or Key=Value: " + line);
                current.Fields.Add(new KeyValuePair<string, string>(line.Substring(0, eq).Trim(), Unescape(lines[i].TrimStart().Substring(eq + 1))));
            }
            return blocks;
        }

        private static string Unescape(string s)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] == '\\' && i + 1 < s.Length && (s[i + 1] == 'n' || s[i + 1] == '\\'))
                {
                    sb.Append(s[i + 1] == 'n' ? '\n' : '\\');
                    i++;
                }
                else sb.Append(s[i]);
            }
            return sb.ToString();
        }

        private static string Escape(string s)
        {
            return (s ?? "").Replace("\\", "\\\\").Replace("\r\n", "\n").Replace("\r", "\n").Replace("\n", "\\n");
        }

        private static string N(double v) { return v.ToString("R", Inv); }
        private static string B(bool v) { return v ? "1" : "0"; }

        /// <summary>Writes a document in the format above.</summary>
        public static void Write(SolidEdgeDocument doc, string fileName)
        {
            StringBuilder sb = new StringBuilder();
            Action<string, string> field = (k, v) => sb.Append(k).Append('=').Append(Escape(v)).Append('\n');
            UnitOfMeasure dist = doc.UnitsOfMeasure.Item((int)UnitTypeConstants.igUnitDistance);
            sb.Append("; Solid Edge stand-in document (see stubs/SolidEdge/DocumentFile.cs)\n[Document]\n");
            field("Type", doc.Type == DocumentTypeConstants.igDraftDocument ? "Draft" : "Part");
            field("DistanceUnits", dist.Units.ToString(Inv));
            field("Precision", ((DistancePrecisionConstants)dist.Precision).ToString());
            if (doc.SummaryInfo.Comments != "") field("Comments", doc.SummaryInfo.Comments);
            WriteAttributeSets(sb, field, doc);
            foreach (Variable v in doc.Variables.UserVariables)
            {
                sb.Append("\n[Variable]\n");
                field("Name", v.Name);
                if (v.DisplayName != "") field("DisplayName", v.DisplayName);
                field("Value", N(v.Value));
                if (v.Formula != "") field("Formula", v.Formula);
                WriteAttributeSets(sb, field, v);
            }
            if (doc is PartDocument part)
            {
                foreach (Dimension d in part.DimensionList) WriteDimension(sb, field, d, false);
            }
            else
            {
                DraftDocument draft = (DraftDocument)doc;
                foreach (Sheet s in draft.SheetList)
                {
                    sb.Append("\n[Sheet]\n");
                    field("Name", s.Name);
                    field("Section", s.SectionType == SheetSectionTypeConstants.igBackgroundSection ? "Background" : "Working");
                    if (s.BackgroundName != "") field("Background", s.BackgroundName);
                    field("BackgroundVisible", B(s.BackgroundVisible));
                    field("Width", N(s.SheetSetup.SheetWidth));
                    field("Height", N(s.SheetSetup.SheetHeight));
                    if (draft.ActiveSheetOrNull == s) field("Active", "1");
                    if (s.ActiveLayerName != "") field("ActiveLayer", s.ActiveLayerName);
                    WriteAttributeSets(sb, field, s);
                    foreach (Layer l in s.Layers.List)
                    {
                        sb.Append("\n[Layer]\n");
                        field("Name", l.Name);
                        field("Show", B(l.Show));
                        field("Locatable", B(l.Locatable));
                    }
                    foreach (Dimension d in s.Dimensions.List) WriteDimension(sb, field, d, true);
                    foreach (TextBox t in s.TextBoxes.List)
                    {
                        sb.Append("\n[TextBox]\n");
                        field("X", N(t.x)); field("Y", N(t.y)); field("Z", N(t.z));
                        field("Text", t.Text);
                        field("Font", t.Edit.Font);
                        field("TextSize", N(t.Edit.TextSize));
                        field("Color", t.Edit.Color.ToString(Inv));
                        field("BorderOffset", N(t.BorderOffset));
                        field("PlacementType", t.PlacementType.ToString());
                        field("Layer", t.Layer);
                        WriteAttributeSets(sb, field, t);
                    }
                    foreach (Line2d l in s.Lines2d.List)
                    {
                        sb.Append("\n[Line]\n");
                        field("X1", N(l.X1)); field("Y1", N(l.Y1)); field("X2", N(l.X2)); field("Y2", N(l.Y2));
                        field("Width", N(l.Style.Width));
                        field("Color", l.Style.LinearColor.ToString(Inv));
                        field("Layer", l.Layer);
                        WriteAttributeSets(sb, field, l);
                    }
                }
            }
            File.WriteAllText(fileName, sb.ToString(), new UTF8Encoding(false));
        }

        private static void WriteDimension(StringBuilder sb, Action<string, string> field, Dimension d, bool withLayer)
        {
            sb.Append("\n[Dimension]\n");
            field("Name", d.Name);
            if (d.DisplayName != "") field("DisplayName", d.DisplayName);
            if (d.SystemName != "") field("SystemName", d.SystemName);
            if (d.VariableTableName != "") field("VariableTableName", d.VariableTableName);
            if (d.Formula != "") field("Formula", d.Formula);
            field("Type", d.DimensionType.ToString());
            field("DisplayType", d.DisplayType.ToString());
            field("Status", d.StatusOfDimension.ToString());
            field("Value", N(d.Value));
            if (d.PrimaryUpperTolerance != "") field("Upper", d.PrimaryUpperTolerance);
            if (d.PrimaryLowerTolerance != "") field("Lower", d.PrimaryLowerTolerance);
            if (d.PrimaryToleranceSymbol != "") field("Class", d.PrimaryToleranceSymbol);
            if (d.HoleClassString != "") field("Hole", d.HoleClassString);
            if (d.ShaftClassString != "") field("Shaft", d.ShaftClassString);
            field("StandardFit", B(d.UseStandardLimitAndFitTolerance));
            if (d.DisplayTexts.Count > 0) field("Text", string.Join("|", d.DisplayTexts));
            field("Style", d.Style.Name);
            field("AutoSuppressDiameter", B(d.Style.AutoSuppressDiameter));
            if (d.Synchronous) field("Synchronous", B(true));
            if (withLayer) field("Layer", d.Layer);
            WriteAttributeSets(sb, field, d);
        }

        private static void WriteAttributeSets(StringBuilder sb, Action<string, string> field, AttributedObject owner)
        {
            if (!owner.HasAttributeSets) return;
            foreach (AttributeSet set in owner.AttributeSets.List)
            {
                sb.Append("\n[AttributeSet]\n");
                field("Name", set.SetName);
                foreach (SolidEdgeFramework_VALRETIA.Attribute a in set.List)
                    field(a.Name, a.Type + ":" + Convert.ToString(a.Value, Inv));
            }
        }
    }
}
