using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace SyvoVel
{
    /// <summary>
    /// Verbindet die Bemaßungsdaten (DimDictionary) mit der ListView von frmMain: eine Zeile je Maß,
    /// Spalten wie in frmMain_Load benannt (0 leer, 1 Name, 2 Wert, 3 Klasse, 4 obere, 5 untere
    /// Toleranz, 6 Rechenoption, 7 Rechenwert, 8 System Name). Die Schriftfarbe sagt
    /// ToolBase.DoCalculate, welche Zeilen gerechnet werden: grün ein treibendes Maß mit Toleranz,
    /// dunkelblau eines mit Passung; schwarz ohne gültige Toleranz oder nicht treibend, rot fehlerhaft.
    /// </summary>
    internal class clsDimListView
    {
        /// <summary>
        /// Werte wie in Configuration.DimFilter gespeichert.
        /// </summary>
        internal enum FilterOptionConstants
        {
            NoFilter = 0,
            FilterClass = 1,
            FilterTol = 2,
            FilterClassAndTol = 3
        }

        // Texte der Rechenoptionen; der Index ist der Rechencode (0 keine, 1 Höchst-, 2 Mitten-,
        // 3 Mindestmaß) wie bei comboBox1 in frmMain
        private static readonly string[] OptionTexts = { "-", "Höchstmaß", "Mittenmaß", "Mindestmaß" };

        private SolidEdgeFramework_VALRETIA.Application m_SEAppl;

        internal ListView ListView { get; set; }
        internal FilterOptionConstants FilterOption { get; set; }
        internal int ProcessOption { get; set; }
        internal bool ShowAllDims { get; set; }

        internal int LinesCount
        {
            get { return ListView.Items.Count; }
        }

        internal void ClearList()
        {
            ListView.Items.Clear();
        }

        internal bool IsAnyListItemChecked()
        {
            return ListView.CheckedItems.Count > 0;
        }

        /// <summary>
        /// Eine Zeile je Maß des Dictionary; Maße ohne Toleranz und Passung nur mit ShowAllDims.
        /// </summary>
        internal void FillDimInfoToList(DimDictionary DimList, SolidEdgeFramework_VALRETIA.Application SEAppl)
        {
            m_SEAppl = SEAppl;
            ListView.BeginUpdate();
            foreach (SECompDimTolInfo Info in DimList.Values)
            {
                bool Toleranced = Info.HasClass || Info.HasTolerance;
                if (!Toleranced && !ShowAllDims) continue;

                ListViewItem Item = new ListViewItem("");
                Item.SubItems.Add(Info.Name);
                Item.SubItems.Add(Info.DimValueString);
                Item.SubItems.Add(Info.Class);
                Item.SubItems.Add(Info.ValidTolerance ? Info.UpperTolString : (Toleranced ? "?" : ""));
                Item.SubItems.Add(Info.ValidTolerance ? Info.LowerTolString : (Toleranced ? "?" : ""));
                Item.SubItems.Add(OptionTexts[0]);
                Item.SubItems.Add("");
                Item.SubItems.Add(Info.SystemName);
                Item.Tag = Info;

                // Bild je Maßart: 0 linear, 1 Durchmesser, 2 Radius, 3 Winkel (imageList1)
                switch (Info.DimType)
                {
                    case DimTypeConstants.igDimDiametric: Item.ImageIndex = 1; break;
                    case DimTypeConstants.igDimRadial: Item.ImageIndex = 2; break;
                    case DimTypeConstants.igDimAngular: Item.ImageIndex = 3; break;
                    default: Item.ImageIndex = 0; break;
                }

                if (Info.DimError)
                    Item.ForeColor = Color.Red;
                else if (!Info.ValidTolerance || !Info.IsDriving)
                    Item.ForeColor = Color.Black;
                else if (Info.HasClass)
                    Item.ForeColor = Color.DarkBlue;
                else
                    Item.ForeColor = Color.Green;

                ListView.Items.Add(Item);
            }
            ListView.EndUpdate();
        }

        /// <summary>
        /// Hakt die rechenbaren Zeilen an, die der Filter wählt, und nimmt den Haken von den
        /// übrigen. Mit Additiv bleiben schon angehakte Zeilen angehakt.
        /// </summary>
        internal void FilterLines(bool Additiv)
        {
            foreach (ListViewItem Item in ListView.Items)
            {
                bool Select = false;
                if (ToolBase.DoCalculate(Item))
                {
                    SECompDimTolInfo Info = (SECompDimTolInfo)Item.Tag;
                    switch (FilterOption)
                    {
                        case FilterOptionConstants.FilterClass: Select = Info.HasClass; break;
                        case FilterOptionConstants.FilterTol: Select = Info.HasTolerance; break;
                        case FilterOptionConstants.FilterClassAndTol: Select = true; break;
                        default: Select = false; break;
                    }
                }
                if (Select || !Additiv)
                {
                    Item.Checked = Select;
                }
            }
        }

        /// <summary>
        /// Rechnet alle angehakten Zeilen mit dem Code; die übrigen rechenbaren Zeilen erhalten
        /// keine Rechenoption.
        /// </summary>
        internal void RechneAlle(int Code, int Decimals, bool ShowUnits)
        {
            foreach (ListViewItem Item in ListView.Items)
            {
                RechneCell(Item, Item.Checked ? Code : 0, Decimals, ShowUnits);
            }
        }

        /// <summary>
        /// Setzt Rechenoption und Rechenwert einer Zeile: 1 Nennmaß + obere Toleranz, 2 Mitte der
        /// Toleranz, 3 Nennmaß + untere Toleranz, 0 kein Wert.
        /// </summary>
        internal void RechneCell(ListViewItem Item, int Code, int Decimals, bool ShowUnits)
        {
            if (Item == null || !ToolBase.DoCalculate(Item) || Code < 0 || Code >= OptionTexts.Length) return;

            SECompDimTolInfo Info = (SECompDimTolInfo)Item.Tag;
            Item.SubItems[6].Text = OptionTexts[Code];
            if (Code == 0)
            {
                Item.SubItems[7].Text = "";
                return;
            }
            double Value = Math.Round(CalcValue(Info, Code), Decimals);
            if (Info.IsAngular)
            {
                Item.SubItems[7].Text = Value.ToString("0." + new string('#', Decimals)) + (ShowUnits ? " °" : "");
            }
            else
            {
                UnitsOfMeasure UOM = ((SolidEdgeDocument)m_SEAppl.ActiveDocument).UnitsOfMeasure;
                Item.SubItems[7].Text = DimDictionary.ConvertDoubleToLength(UOM, Value / 1000.0, Decimals, ShowUnits);
            }
        }

        /// <summary>
        /// Rechenwert in mm (Grad bei Winkeln) für den Code 1, 2 oder 3.
        /// </summary>
        private static double CalcValue(SECompDimTolInfo Info, int Code)
        {
            switch (Code)
            {
                case 1: return Info.Value + Info.UpperTolerance;
                case 2: return Info.Value + (Info.UpperTolerance + Info.LowerTolerance) / 2.0;
                case 3: return Info.Value + Info.LowerTolerance;
                default: return Info.Value;
            }
        }

        /// <summary>
        /// Schreibt das CAM Modell: eine Kopie des Teils (TempFullName) wird geöffnet, jedes
        /// angehakte Maß mit Rechenwert erhält den auf Decimals gerundeten Wert (in Meter bzw.
        /// Radiant), die Kopie wird neu aufgebaut, gespeichert und als NewFullName im Typ seiner
        /// Endung gespeichert (mit Kommentar nur, wenn WithComment). Das Teil des Benutzers bleibt
        /// unverändert und aktiv. Fortschritt und Ergebnis zeigt die Statusleiste.
        /// </summary>
        internal void SetNewDimValuesToTradPart(SolidEdgeFramework_VALRETIA.Application SEAppl, PartDocument PartDoc, StatusStrip StatusStrip,
            string TempFullName, string NewFullName, int Decimals, bool WithComment, string Comment)
        {
            ToolStripProgressBar Progress = (ToolStripProgressBar)StatusStrip.Items[0];
            ToolStripStatusLabel Status = (ToolStripStatusLabel)StatusStrip.Items[1];
            PartDocument TempDoc = null;
            Variables SeVars = null;
            int Count = 0;

            Progress.Minimum = 0;
            Progress.Maximum = ListView.CheckedItems.Count + 1;
            Progress.Value = 0;
            Progress.Visible = true;
            Status.Visible = true;
            try
            {
                // --- Kopie des Teils unter dem temporären Namen öffnen
                Status.Text = "Kopie anlegen: " + TempFullName;
                PartDoc.SaveCopyAs(TempFullName);
                TempDoc = (PartDocument)SEAppl.Documents.Open(TempFullName);
                SeVars = (Variables)TempDoc.Variables;

                // --- Rechenwerte setzen
                foreach (ListViewItem Item in ListView.CheckedItems)
                {
                    int Code = Array.IndexOf(OptionTexts, Item.SubItems[6].Text);
                    if (Code > 0 && Item.SubItems[7].Text != "")
                    {
                        SECompDimTolInfo Info = (SECompDimTolInfo)Item.Tag;
                        VariableList SeVarList = SeVars.Query(Info.Name, null, SolidEdgeConstants_VALRETIA.VariableVarType.seDimensionAndRelationshipVariables, false);
                        Dimension SeDim = (Dimension)SeVarList.Item(1);
                        double Value = Math.Round(CalcValue(Info, Code), Decimals);
                        SeDim.Value = Info.IsAngular ? Value * Math.PI / 180.0 : Value / 1000.0;
                        Status.Text = Info.Name + " = " + Item.SubItems[7].Text;
                        Count++;
                        ToolBase.ReleaseCOM(SeDim);
                        ToolBase.ReleaseCOM(SeVarList);
                    }
                    Progress.Value++;
                    System.Windows.Forms.Application.DoEvents();
                }

                // --- neu aufbauen, temporär speichern, im gewählten Typ speichern
                TempDoc.Recompute();
                TempDoc.Save();
                if (WithComment)
                {
                    TempDoc.SummaryInfo.Comments = Comment;
                }
                TempDoc.SaveAs(NewFullName);
                TempDoc.Close(false);
                TempDoc = null;
                File.Delete(TempFullName);
                PartDoc.Activate();

                Progress.Value = Progress.Maximum;
                Status.Text = Count + " Maße geändert, gespeichert: " + NewFullName;
            }
            catch (Exception ex)
            {
                if (TempDoc != null)
                {
                    TempDoc.Close(false);
                }
                PartDoc.Activate();
                Status.Text = "Fehler beim Export: " + ex.Message;
            }
            ToolBase.ReleaseCOM(SeVars);
            ToolBase.ReleaseCOM(TempDoc);
            Progress.Visible = false;
        }
    }
}
