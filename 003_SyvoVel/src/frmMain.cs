/*
 * Hosts a dialog that reads the dimensions of the active Solid Edge part document into a checkbox
 * list, lets the user filter which rows are marked for export, choose a calculation value
 * (maximum, average, minimum or none) for all rows or per row, and open a separate export dialog.
 * Settings come from a CustomOptions object created in Load and are saved in FormClosing. FillList
 * is the central path: DimList.ReadPartDims reads from the document, DimListView.FillDimInfoToList
 * builds the rows, then FilterLines and RechneAlle run. The dialog either floats on the screen or
 * is reparented into the Solid Edge window, and TopDelta/LeftDelta translate between the two
 * coordinate spaces. MainSEAppl must be set before the form loads when it starts docked, and
 * MainSECommand before it closes.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SyvoVel {
	public class frmMain : System.Windows.Forms.Form {

		#region Shared (static) Declarations

		/// <summary>
		/// Passed unchanged to the export dialog as SaveFormNLS.
		/// </summary>
		internal VALRETIA.Framework.Text.NLS MainNLS;		// NLS Object
		/// <summary>
		/// Created in frmMain_Load; every handler reads or writes its Config, so handlers that
		/// touch it assume Load has already run.
		/// </summary>
		internal CustomOptions MyUserOptions;			// Benutzeroptionen
		/// <summary>
		/// Row under the last mouse-up in the list; comboBox1_SelectedIndexChanged recalculates
		/// this row. GetItemAt leaves it null when the click hit no row.
		/// </summary>
		private System.Windows.Forms.ListViewItem lvSelectedItem;	// Selektierter Eintrag
		/// <summary>
		/// Solid Edge application; its window handle is the parent when docked and its size bounds
		/// the docked position.
		/// </summary>
		private SolidEdgeFramework_VALRETIA.Application _SEAppl;			// Solid Edge API
		/// <summary>
		/// Its Done flag is set in FormClosing.
		/// </summary>
		private SolidEdgeFramework_VALRETIA.Command _SECommand;			// Solid Edge API
		/// <summary>
		/// Stays false through Load so that GetColumnWidth restoring widths does not fire
		/// SetColumnWidth and write them straight back.
		/// </summary>
		private bool flagStart;		//	Wird gesetzt wenn Dialog gestartet worden ist	
		/// <summary>
		/// Config.Top minus the Top the form reports after docking. Example: Config.Top 100 but Top
		/// reads back 80 gives 20, so a later Top of 90 is stored as 110.
		/// </summary>
		private int TopDelta;		// Abweichung von SEAppl.Top, Left
		private int LeftDelta;

		/// <summary>
		/// Wraps listViewNF1 (bound in Load) and owns filtering and the per-row calculations.
		/// </summary>
		internal clsDimListView DimListView = new clsDimListView();	// ListView mit den Bemassungsdaten
		/// <summary>
		/// Raw dimension data read from the part; the list view is filled from it.
		/// </summary>
		internal DimDictionary DimList = new DimDictionary();			// Dictionary mit den Bemassungsdaten

		/// <summary>
		/// Only builds the controls; options, list headers and position are applied in Load.
		/// </summary>
		public frmMain() {
			InitializeComponent();
		}

		#endregion

		#region Properties

		//      SEAppl  -----------------------------------------
		public SolidEdgeFramework_VALRETIA.Application MainSEAppl {
			get { return _SEAppl; }
			set { _SEAppl = value; }
		}

		//      SEApplCommand  ----------------------------------
		public SolidEdgeFramework_VALRETIA.Command MainSECommand {
			get { return _SECommand; }
			// Both branches store the value as given, so assigning null clears the command.
			set {
				if(value == null) {
					_SECommand = null;
				} else {
					_SECommand = value;
				}
			}
		}

		#endregion

		#region UI Handler

		//      Formular Load  ----------------------------------
		private void frmMain_Load(System.Object sender, System.EventArgs e) {
			// Any exception is shown with its full text and the form still opens with whatever was
			// set up before it.
			try {

				// Must come first: every later step reads Config, and the list view must be bound
				// before any filtering.
				MyUserOptions = new CustomOptions();
				DimListView.ListView = this.listViewNF1;

				// Overrides the designer title.
				this.Text = "CAM Modeller";

				// Dialog am Bildschirm platzieren
				this.Top = MyUserOptions.Config.Top;
				// These are the stored, possibly out-of-range values; CorrectFormPosition below
				// only clamps Config, and the clamped position reaches the form through
				// SetFormMode at the end of Load. When docked, it reads _SEAppl's size, so the
				// application must already be set.
				this.Left = MyUserOptions.Config.Left;
				this.Width = MyUserOptions.Config.Width;
				this.Height = MyUserOptions.Config.Height;

				CorrectFormPosition();

				// ListView initilaisieren
				GetColumnWidth();
				listViewNF1.Columns[0].Text = "";
				// Header 1 becomes the dimension name and header 8 the system name, replacing the
				// designer texts.
				listViewNF1.Columns[1].Text = "Maß Name";
				listViewNF1.Columns[2].Text = "Wert";
				listViewNF1.Columns[3].Text = "Klasse";
				listViewNF1.Columns[4].Text = "Obere Toleranz";
				listViewNF1.Columns[5].Text = "Untere Toleranz";
				listViewNF1.Columns[6].Text = "Rechenoption";
				listViewNF1.Columns[7].Text = "Rechenwert";
				listViewNF1.Columns[8].Text = "System Name";

				// Interface beschriften
				qRibbonItemScanDim.ToolTipText = "Maße des Teils abrufen";
				qRibbonItemCheckClassAndTol.ToolTipText = "Maße mit Passung oder Toleranz auswählen";
				qRibbonItemCheckTol.ToolTipText = "Maße mit Toleranz auswählen";
				qRibbonItemCheckClass.ToolTipText = "Maße mit Passung auswählen";
				qRibbonItemShowExport.ToolTipText = "Maße mit Passung oder Toleranz auswählen";
				qRibbonItemCheckClear.ToolTipText = "Nichts auswählen";

				// werte dekadisch (Einheiten im Wertefeld)
				checkBoxWertefeld.Checked = MyUserOptions.Config.ShowUnits;
				checkBoxWertefeld.ForeColor = this.qCompositeText1.ColorScheme.CompositeText.Current;

				// Dezimal Auswahl
				comboBoxDecLength.SelectedIndex = MyUserOptions.Config.UnitLengthDec;
				comboBoxGenauigkeitToleranz.SelectedIndex = MyUserOptions.Config.UnitLengthDecTolerance;
				comboBoxDecimal.SelectedIndex = MyUserOptions.Config.ResultDecimals;

				// werte inkl synchroner Dimensions a
				chbDoSynch.Checked = MyUserOptions.Config.ProcessSynchrDimensions;
				chbDoSynch.ForeColor = this.qCompositeText1.ColorScheme.CompositeText.Current;

				// alle Werte anzeigen
				chbShowAllDims.Checked = MyUserOptions.Config.ShowAllDimensions;
				chbShowAllDims.ForeColor = this.qCompositeText1.ColorScheme.CompositeText.Current;

				// Maßfilter
				DimListView.FilterOption = (clsDimListView.FilterOptionConstants)MyUserOptions.Config.DimFilter;

				// The three filter ribbon items behave like one radio group; NoFilter and unknown
				// values leave all unchecked.
				switch(DimListView.FilterOption) {
					case clsDimListView.FilterOptionConstants.FilterClass:
						qRibbonItemCheckClass.Checked = true;
						qRibbonItemCheckTol.Checked = false;
						qRibbonItemCheckClassAndTol.Checked = false;
						break;
					case clsDimListView.FilterOptionConstants.FilterTol:
						qRibbonItemCheckTol.Checked = true;
						qRibbonItemCheckClass.Checked = false;
						qRibbonItemCheckClassAndTol.Checked = false;
						break;
					case clsDimListView.FilterOptionConstants.FilterClassAndTol:
						qRibbonItemCheckClassAndTol.Checked = true;
						qRibbonItemCheckClass.Checked = false;
						qRibbonItemCheckTol.Checked = false;
						break;
					default:
						qRibbonItemCheckClass.Checked = false;
						qRibbonItemCheckTol.Checked = false;
						qRibbonItemCheckClassAndTol.Checked = false;
						break;
				}

				// Option Rechenwert
				switch(MyUserOptions.Config.CalculationValueType) {
					case Configuration.TypeOfCalculationValue.maximum:
						radioButtonMax.Checked = true;
						break;
					case Configuration.TypeOfCalculationValue.average:
						radioButtonMittel.Checked = true;
						break;
					case Configuration.TypeOfCalculationValue.minimum:
						radioButtonMin.Checked = true;
						break;
					case Configuration.TypeOfCalculationValue.none:
						radioButtonNOP.Checked = true;
						break;
					default:
						radioButtonNOP.Checked = true;
						MyUserOptions.Config.CalculationValueType = Configuration.TypeOfCalculationValue.none;
						break;
				}
				
				// Calculation, filter and export panels stay hidden until FillList has read
				// dimensions and shows them again.
				qRibbonPanelCalcOptions.Visible = false;
				qRibbonPanelFilter.Visible = false;
				qRibbonPanelSaveAs.Visible = false;
				// Items 0 and 1 are the progress bar and status label in designer order.
				statusStripMainForm.Items[0].Visible = false;
				statusStripMainForm.Items[1].Visible = false;

				// qRibbonFloat checked means docked, the inverse of FormFloating; SetFormMode then
				// applies mode and clamped position.
				qRibbonFloat.Checked = !MyUserOptions.Config.FormFloating;
				SetFormMode();

			} catch(System.Exception ex) {
				MessageBox.Show(ex.ToString());
			}
		}

		//      Nach OnShown  -----------------------------------
		private void frmMain_Shown(System.Object sender, System.EventArgs e) {
			// From here on user column resizes are saved into Config.
			flagStart = true;
		}

		//      Dialog vor Schließen  ---------------------------
		private void frmMain_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e) {

			// Ausführung des zugeordneten Befehl abbrechen
			_SECommand.Done = true;

			// Bei Beenden Einstellungen in INI Datei speichern
			MyUserOptions.SaveMyUserChanges();
		}

		//     Dialog verschoben/skaliert  ----------------------
		private void frmMain_ResizeEnd(System.Object sender, System.EventArgs e) {

			// Floating: the screen position goes to Config as is. Docked: the delta converts the
			// form's reported position back to Config's coordinates, and it is recomputed after a
			// clamped position is applied.
			if(MyUserOptions.Config.FormFloating) {
				MyUserOptions.Config.Top = this.Top;
				MyUserOptions.Config.Left = this.Left;

				if(CorrectFormPosition()) {
					this.Top = MyUserOptions.Config.Top;
					this.Left = MyUserOptions.Config.Left;
				}
			} else {
				MyUserOptions.Config.Top = this.Top + TopDelta;
				MyUserOptions.Config.Left = this.Left + LeftDelta;

				if(CorrectFormPosition()) {
					this.Top = MyUserOptions.Config.Top;
					this.Left = MyUserOptions.Config.Left;
					TopDelta = MyUserOptions.Config.Top - this.Top;
					LeftDelta = MyUserOptions.Config.Left - this.Left;
				}
			}

			// Size is stored in both modes without clamping.
			MyUserOptions.Config.Width = this.Width;
			MyUserOptions.Config.Height = this.Height;

		}

		//     Position  ----------------------------------------
		private bool CorrectFormPosition() {

			// Only adjusts Config, never the form; returns true when Top or Left changed so the
			// caller reapplies them.
			bool FlagChanged = false;

			// Negative coordinates go to 0; values past the limit go to half of it. Example:
			// floating with a working area 1040 high, Top 1200 becomes 520. Only the top-left
			// corner is checked, not the far edges of the form.
			if(MyUserOptions.Config.Top < 0) {
				MyUserOptions.Config.Top = 0;
				FlagChanged = true;
			}

			if(MyUserOptions.Config.Left < 0) {
				MyUserOptions.Config.Left = 0;
				FlagChanged = true;
			}

			if(MyUserOptions.Config.FormFloating) {
				System.Drawing.Rectangle rect = Screen.PrimaryScreen.WorkingArea;

				if(MyUserOptions.Config.Top > rect.Height) {
					MyUserOptions.Config.Top = rect.Height / 2;
					FlagChanged = true;
				}

				if(MyUserOptions.Config.Left > rect.Width) {
					MyUserOptions.Config.Left = rect.Width / 2;
					FlagChanged = true;
				}
			} else {
				// When docked, the limit is the Solid Edge window's height and width instead of
				// the screen.
				if(MyUserOptions.Config.Top > _SEAppl.Height) {
					MyUserOptions.Config.Top = _SEAppl.Height / 2;
					FlagChanged = true;
				}
				if(MyUserOptions.Config.Left > _SEAppl.Width) {
					MyUserOptions.Config.Left = _SEAppl.Width / 2;
					FlagChanged = true;
				}
			}

			return FlagChanged;
		}

		//     Einlesen  ----------------------------------------
		private void qRibbonItemScanDim_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e) {
			// Full re-read: both lists are cleared and rebuilt from the document.
			FillList(true);
		}

		//     Maßfilter  ---------------------------------------
		private void qRibbonCheckClassAndTol_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e) {
			// Each filter handler stores the choice in Config.DimFilter, marks only its own ribbon
			// item and refilters the existing rows without re-reading.
			DimListView.FilterOption = clsDimListView.FilterOptionConstants.FilterClassAndTol;
			MyUserOptions.Config.DimFilter = (int)DimListView.FilterOption;
			qRibbonItemCheckTol.Checked = false;
			qRibbonItemCheckClass.Checked = false;
			qRibbonItemCheckClassAndTol.Checked = true;
			DimListView.FilterLines(false);
		}

		private void qRibbonCheckTol_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e) {
			DimListView.FilterOption = clsDimListView.FilterOptionConstants.FilterTol;
			MyUserOptions.Config.DimFilter = (int)DimListView.FilterOption;
			qRibbonItemCheckTol.Checked = true;
			qRibbonItemCheckClass.Checked = false;
			qRibbonItemCheckClassAndTol.Checked = false;
			DimListView.FilterLines(false);
		}

		private void qRibbonCheckClass_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e) {
			DimListView.FilterOption = clsDimListView.FilterOptionConstants.FilterClass;
			MyUserOptions.Config.DimFilter = (int)DimListView.FilterOption;
			qRibbonItemCheckTol.Checked = false;
			qRibbonItemCheckClass.Checked = true;
			qRibbonItemCheckClassAndTol.Checked = false;
			DimListView.FilterLines(false);
		}

		private void qRibbonUncheckAll_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e) {
			DimListView.FilterOption = clsDimListView.FilterOptionConstants.NoFilter;
			MyUserOptions.Config.DimFilter = (int)DimListView.FilterOption;
			qRibbonItemCheckTol.Checked = false;
			qRibbonItemCheckClass.Checked = false;
			qRibbonItemCheckClassAndTol.Checked = false;
			DimListView.FilterLines(false);
		}

		//     Export  ------------------------------------------
		private void qRibbonCallExport_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e) {
			DialogResult Result;

			// With nothing checked the user is warned but OK still opens the export dialog; only
			// Cancel stops it.
			if(DimListView.IsAnyListItemChecked() == false) {
				Result = System.Windows.Forms.MessageBox.Show("Keine Maße für den Export ausgewählt", "CAM Modeller",
					MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk);
				if(Result == DialogResult.Cancel) return;
			}

			// Disabled while the modal dialog runs; DoEvents lets the ribbon repaint before
			// ShowDialog blocks.
			qRibbonItemShowExport.Enabled = false;
			frmSave frm = new frmSave();
			frm.SaveSEApp = _SEAppl;
			frm.SaveDimListView = DimListView;
			frm.userOptions = MyUserOptions;
			frm.SaveFormNLS = MainNLS;
			frm.SaveStatusStrip = this.statusStripMainForm;
			System.Windows.Forms.Application.DoEvents();
			frm.ShowDialog();
			qRibbonItemShowExport.Enabled = true;
			// Releases the COM reference held in the dialog's SaveSEApp, which was set from
			// _SEAppl above.
			ToolBase.ReleaseCOM(frm.SaveSEApp);
			frm.Dispose();
			System.Windows.Forms.Application.DoEvents();
		}

		//     Rechenwert Optionen  -----------------------------
		private void radioButtonMax_Click(object sender, EventArgs e) {
			// RechneAlle codes used by these four handlers: 1 maximum, 2 average, 3 minimum, 0
			// none.
			MyUserOptions.Config.CalculationValueType = Configuration.TypeOfCalculationValue.maximum;
			DimListView.RechneAlle(1, MyUserOptions.Config.ResultDecimals, MyUserOptions.Config.ShowUnits);
		}

		private void radioButtonMittel_Click(object sender, EventArgs e) {
			MyUserOptions.Config.CalculationValueType = Configuration.TypeOfCalculationValue.average;
			DimListView.RechneAlle(2, MyUserOptions.Config.ResultDecimals, MyUserOptions.Config.ShowUnits);
		}

		private void radioButtonMin_Click(object sender, EventArgs e) {
			MyUserOptions.Config.CalculationValueType = Configuration.TypeOfCalculationValue.minimum;
			DimListView.RechneAlle(3, MyUserOptions.Config.ResultDecimals, MyUserOptions.Config.ShowUnits);
		}

		private void radioButtonNOP_Click(object sender, EventArgs e) {
			MyUserOptions.Config.CalculationValueType = Configuration.TypeOfCalculationValue.none;
			DimListView.RechneAlle(0, MyUserOptions.Config.ResultDecimals, MyUserOptions.Config.ShowUnits);
		}

		//     ListView  ----------------------------------------
		private void listViewNF1_ColumnWidthChanged(System.Object sender, System.Windows.Forms.ColumnWidthChangedEventArgs e) {
			// Ignored until Shown so that widths applied during Load are not saved back.
			if(flagStart == true) SetColumnWidth();
		}

		private void listViewNF1_ItemChecked(System.Object sender, System.Windows.Forms.ItemCheckedEventArgs e) {

			// A row DoCalculate rejects cannot stay checked. Unchecking it raises ItemCheck and
			// ItemChecked again; the second pass finds it already unchecked.
			if(ToolBase.DoCalculate(e.Item) == false) {
				e.Item.BackColor = System.Drawing.Color.White;
				e.Item.Checked = false;
			}
		}

		private void listViewNF1_ItemCheck(System.Object sender, System.Windows.Forms.ItemCheckEventArgs e) {

			// Alten Status überprüfen 
			switch(e.CurrentValue) {
				case CheckState.Checked:
					listViewNF1.Items[e.Index].BackColor = System.Drawing.Color.White;
					break;
				case CheckState.Unchecked:
					listViewNF1.Items[e.Index].BackColor = System.Drawing.Color.SkyBlue;
					break;
			}

		}

		//     Rechenoption ändern  -----------------------------
		private void listViewNF1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e) {
			// Places comboBox1 as an editor over column 6 of the clicked row, only for a row
			// DoCalculate accepts, with both tolerance columns filled, when the click lies within
			// column 6. Every other case, including any exception, hides the editor.
			try {

				lvSelectedItem = null;
				lvSelectedItem = listViewNF1.GetItemAt((e.X), (e.Y));

				if(ToolBase.DoCalculate(lvSelectedItem)) {
					int ColDimXPos;
					int ColUseXPos;
					// Left edge of column 6 is the sum of widths 0 to 5. With designer widths
					// 25+101+104+57+91+91 this is 469, and column 6's right edge is 469+94 = 563,
					// so clicks at X 469 to 562 open the editor.
					ColDimXPos = listViewNF1.Columns[0].Width + listViewNF1.Columns[1].Width + listViewNF1.Columns[2].Width + listViewNF1.Columns[3].Width + listViewNF1.Columns[4].Width + listViewNF1.Columns[5].Width;
					ColUseXPos = ColDimXPos + listViewNF1.Columns[6].Width;

					// The non-short-circuit & evaluates both sides; both sub-items must be
					// non-empty.
					if((lvSelectedItem.SubItems[4].Text != string.Empty) & (lvSelectedItem.SubItems[5].Text != string.Empty)) {
						if((e.X >= ColDimXPos) & (e.X < ColUseXPos)) {
							System.Drawing.Rectangle getWidthTest;
							getWidthTest = lvSelectedItem.Bounds;
							// A negative row Left means the list is scrolled horizontally; when
							// even column 6's width cannot bring it back past 0 the editor is
							// hidden.
							if((getWidthTest.Left + listViewNF1.Columns[6].Width) < 0) {
								comboBox1.Visible = false;
								return;
							} else if(getWidthTest.Left < 0) {
								if((getWidthTest.Left + listViewNF1.Columns[6].Width) > listViewNF1.Width) {
									getWidthTest.Width = listViewNF1.Width;
									getWidthTest.X = ColDimXPos;
								} else {
									// Partly scrolled: the width shrinks by the hidden part.
									// Example: Left -30 with width 94 gives 64.
									getWidthTest.Width = listViewNF1.Columns[6].Width + getWidthTest.Left;
									getWidthTest.X = ColDimXPos;
								}
							} else {
								getWidthTest.Width = listViewNF1.Columns[6].Width;
								getWidthTest.X = ColDimXPos;
							}
							// Bounds are in list coordinates, but comboBox1 is a child of the
							// form, so the list's offset is added.
							getWidthTest.Y = getWidthTest.Y + listViewNF1.Top;
							getWidthTest.X = getWidthTest.X + listViewNF1.Left;
							this.comboBox1.Bounds = getWidthTest;
							// Starts from the row's current option text.
							this.comboBox1.Text = lvSelectedItem.SubItems[6].Text;
							this.comboBox1.Visible = true;
							this.comboBox1.BringToFront();
							this.comboBox1.Focus();
						} else this.comboBox1.Visible = false;
					} else this.comboBox1.Visible = false;
				} else this.comboBox1.Visible = false;
			} catch(Exception) {
				this.comboBox1.Visible = false;
			}
		}

		private void comboBox1_SelectedIndexChanged(object sender, EventArgs e) {
			// Indexes 0 to 3 follow the items "-", maximum, average, minimum, the same order as
			// the RechneAlle codes.
			int selectedIndex = comboBox1.SelectedIndex;

			DimListView.RechneCell(lvSelectedItem, selectedIndex, MyUserOptions.Config.ResultDecimals, MyUserOptions.Config.ShowUnits);
		}

		//     Float  -------------------------------------------
		private void qRibbonFloat_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e) {
			// Toggles the check by hand, then derives FormFloating from it; checked means docked.
			qRibbonFloat.Checked = !qRibbonFloat.Checked;
			MyUserOptions.Config.FormFloating = !qRibbonFloat.Checked;
			SetFormMode();
		}

		//     Einheiten werden dekadisch  ----------------------
		private void checkBoxWertefeld_CheckedChanged(System.Object sender, System.EventArgs e) {
			// Only stored; it takes effect at the next RechneAlle or RechneCell.
			MyUserOptions.Config.ShowUnits = checkBoxWertefeld.Checked;
		}

		private void comboBoxDecLength_SelectedIndexChanged(System.Object sender, System.EventArgs e) {
			// These precision handlers store the index and, once rows exist, re-read the
			// dimensions with the new decimals.
			MyUserOptions.Config.UnitLengthDec = comboBoxDecLength.SelectedIndex;
			FillList(false);
		}

		private void comboBoxGenauigkeitToleranz_SelectedIndexChanged(System.Object sender, System.EventArgs e) {
			MyUserOptions.Config.UnitLengthDecTolerance = comboBoxGenauigkeitToleranz.SelectedIndex;
			FillList(false);
		}

		private void comboBoxDecimal_SelectedIndexChanged(System.Object sender, System.EventArgs e) {
			MyUserOptions.Config.ResultDecimals = comboBoxDecimal.SelectedIndex;
			FillList(false);
		}

		//     Auch synchrone Maße zulassen  --------------------
		private void chbDoSynch_CheckedChanged(System.Object sender, System.EventArgs e) {
			// Changing which dimensions are read needs a full re-read.
			MyUserOptions.Config.ProcessSynchrDimensions = chbDoSynch.Checked;
			FillList(true);
		}

		//     Alle Maße anzeigen  ------------------------------
		private void chbShowAllDims_CheckedChanged(System.Object sender, System.EventArgs e) {
			MyUserOptions.Config.ShowAllDimensions = chbShowAllDims.Checked;
			FillList(true);
		}

		#endregion

		#region Functions, Subs

		//     Maße einlesen und mit Liste verknüpfen  ----------
		private void FillList(bool Initalize) {
			// Initalize true clears everything and reads from scratch. False rebuilds only when
			// rows already exist, calling ReadPartDims again without clearing DimList first.
			try {

				// bestehende Bemassungen löschen
				if(Initalize == true) {
					DimList.Clear();
					DimListView.ClearList();
				} else {
					// keine Neueinlesung der Maße
					if(DimListView.LinesCount == 0) {
						return;
					} else {
						DimListView.ClearList();
					}
				}

				// The wait cursor is reset on both the normal and the exception path.
				this.Cursor = Cursors.WaitCursor;

				DimList.DecimalsValue = MyUserOptions.Config.UnitLengthDec;
				DimList.DecimalsTolerance = MyUserOptions.Config.UnitLengthDecTolerance;

				// ProcessOption 2 includes synchronous dimensions, 1 leaves them out; the list
				// view gets the same value below.
				if(chbDoSynch.Checked) {
					DimList.ProcessOption = 2;
				} else {
					DimList.ProcessOption = 1;
				}
				// The active document is cast to a part document; any other document type throws
				// and ends in the message box.
				DimList.ReadPartDims((SolidEdgePart_VALRETIA.PartDocument)this._SEAppl.ActiveDocument);

				DimListView.ClearList();
				if(chbDoSynch.Checked) {
					DimListView.ProcessOption = 2;
				} else {
					DimListView.ProcessOption = 1;
				}

				DimListView.ShowAllDims = chbShowAllDims.Checked;
				DimListView.FillDimInfoToList(DimList, _SEAppl);

				DimListView.FilterLines(false);

				// ProcessOption was set to 1 or 2 just above, so the panels are shown and all rows
				// recalculated with the stored option.
				if(DimListView.ProcessOption > 0) {
					qRibbonPanelCalcOptions.Visible = true;
					qRibbonPanelFilter.Visible = true;
					qRibbonPanelSaveAs.Visible = true;
					DimListView.RechneAlle((int)MyUserOptions.Config.CalculationValueType, MyUserOptions.Config.ResultDecimals, MyUserOptions.Config.ShowUnits);
				}

				this.Cursor = Cursors.Default;

			} catch(Exception ex) {
				this.Cursor = Cursors.Default;
				MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}

		}

		//     Floating/Docking  --------------------------------
		private void SetFormMode() {

			// Floating passes a zero parent handle to ToolBase.SetParent and places the form at
			// the stored screen position. Docked uses the Solid Edge window as parent and computes
			// the offsets ResizeEnd relies on; with no application set, only the tooltip changes.
			if(MyUserOptions.Config.FormFloating) {
				// Dialog lösen
				qRibbonFloat.ToolTipText = "Dialog an Solid Edge Fenster binden";
				ToolBase.SetParent(this.Handle, (IntPtr)0);
				this.Top = MyUserOptions.Config.Top;
				this.Left = MyUserOptions.Config.Left;

			} else {
				// Dialog binden
				qRibbonFloat.ToolTipText = "Dialog von Solid Edge Fenster lösen";

				if(this._SEAppl != null) {
					// Set parent to SE window

					ToolBase.SetParent(this.Handle, (IntPtr)this._SEAppl.hWnd);

					this.Top = MyUserOptions.Config.Top;
					this.Left = MyUserOptions.Config.Left;

					TopDelta = MyUserOptions.Config.Top - this.Top;
					LeftDelta = MyUserOptions.Config.Left - this.Left;
				}
			}
		}

		//     ListView-Spalten Breite speichern  ---------------
		private void SetColumnWidth() {
			// Columns 0 to 7 are stored, so ListColumnWidth needs at least eight entries; column 8
			// is not stored.
			for (int i = 0; i <= 7; i++) {
				MyUserOptions.Config.ListColumnWidth[i] = listViewNF1.Columns[i].Width;
			}
		}

		//     ListView-Spalten Breite setzen  ------------------
		private void GetColumnWidth() {
			// Same range as SetColumnWidth; runs during Load while flagStart is false.
			for (int i = 0; i <= 7; i++) {
				listViewNF1.Columns[i].Width = MyUserOptions.Config.ListColumnWidth[i];
			}
		}

		#endregion

		#region Windows Form Designer generated code 
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			// components owns the image lists and the context menu created with it.
			if(disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Container for the components created with it in InitializeComponent.
		/// </summary>
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
			this.qRibbon1 = new Qios.DevSuite.Components.Ribbon.QRibbon();
			this.qRibbonPageHome = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
			this.qRibbonPanelRead = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
			this.qRibbonItemScanDim = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
			this.qRibbonPanelFilter = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
			this.qRibbonItemCheckClassAndTol = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
			this.qRibbonItemCheckTol = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
			this.qRibbonItemCheckClass = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
			this.qRibbonItemCheckClear = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
			this.qRibbonPanelCalcOptions = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
			this.qCompositeGroup4 = new Qios.DevSuite.Components.QCompositeGroup();
			this.qCompositeItemControl8 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.radioButtonNOP = new System.Windows.Forms.RadioButton();
			this.qCompositeItemControl5 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.radioButtonMax = new System.Windows.Forms.RadioButton();
			this.qCompositeItemControl6 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.radioButtonMittel = new System.Windows.Forms.RadioButton();
			this.qCompositeItemControl7 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.radioButtonMin = new System.Windows.Forms.RadioButton();
			this.qRibbonPanelSaveAs = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
			this.qRibbonItemShowExport = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
			this.qRibbonPageOptions = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
			this.qRibbonPanelDialog = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
			this.qCompositeItemControl1 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.qRibbonFloat = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
			this.qRibbonPanelList = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
			this.qCompositeGroup1 = new Qios.DevSuite.Components.QCompositeGroup();
			this.qCompositeGroup2 = new Qios.DevSuite.Components.QCompositeGroup();
			this.qCompositeText1 = new Qios.DevSuite.Components.QCompositeText();
			this.qCompositeItemControl2 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.comboBoxDecLength = new System.Windows.Forms.ComboBox();
			this.qCompositeGroup3 = new Qios.DevSuite.Components.QCompositeGroup();
			this.qCompositeText2 = new Qios.DevSuite.Components.QCompositeText();
			this.qCompositeItemControl3 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.comboBoxGenauigkeitToleranz = new System.Windows.Forms.ComboBox();
			this.qCompositeItemC_ProcSync = new Qios.DevSuite.Components.QCompositeItemControl();
			this.chbDoSynch = new System.Windows.Forms.CheckBox();
			this.qCompositeItemC_AllDims = new Qios.DevSuite.Components.QCompositeItemControl();
			this.chbShowAllDims = new System.Windows.Forms.CheckBox();
			this.qRibbonPanelExport = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
			this.qRibbonItemGroup1 = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
			this.qCompositeGroup5 = new Qios.DevSuite.Components.QCompositeGroup();
			this.qCompositeTextAbrunden = new Qios.DevSuite.Components.QCompositeText();
			this.qCompositeItemControl9 = new Qios.DevSuite.Components.QCompositeItemControl();
			this.comboBoxDecimal = new System.Windows.Forms.ComboBox();
			this.checkBoxWertefeld = new System.Windows.Forms.CheckBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.statusStripMainForm = new System.Windows.Forms.StatusStrip();
			this.toolStripProgressBar = new System.Windows.Forms.ToolStripProgressBar();
			this.toolStripStatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
			this.comboBox1 = new System.Windows.Forms.ComboBox();
			this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.vorzeichenÄndernToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripMenuItem3 = new System.Windows.Forms.ToolStripMenuItem();
			this.listViewNF1 = new ListViewNF();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader9 = new System.Windows.Forms.ColumnHeader();
			this.imageListFloat = new System.Windows.Forms.ImageList(this.components);
			((System.ComponentModel.ISupportInitialize)(this.qRibbon1)).BeginInit();
			this.qRibbon1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.qRibbonPageHome)).BeginInit();
			this.qRibbonPageHome.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.qRibbonPageOptions)).BeginInit();
			this.qRibbonPageOptions.SuspendLayout();
			this.statusStripMainForm.SuspendLayout();
			this.contextMenuStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// qRibbon1
			// 
			this.qRibbon1.ActiveTabPage = this.qRibbonPageHome;
			this.qRibbon1.Controls.Add(this.qRibbonPageHome);
			this.qRibbon1.Controls.Add(this.qRibbonPageOptions);
			this.qRibbon1.Cursor = System.Windows.Forms.Cursors.Default;
			this.qRibbon1.Dock = System.Windows.Forms.DockStyle.Top;
			this.qRibbon1.Location = new System.Drawing.Point(0, 0);
			this.qRibbon1.Name = "qRibbon1";
			this.qRibbon1.PersistGuid = new System.Guid("842b7588-8589-48a2-9edc-8a6719ed9e19");
			this.qRibbon1.Size = new System.Drawing.Size(647, 160);
			this.qRibbon1.TabIndex = 0;
			// 
			// 
			// 
			this.qRibbon1.TabStripConfiguration.HelpButtonVisible = false;
			this.qRibbon1.TabStripConfiguration.MdiCloseButtonVisible = false;
			this.qRibbon1.TabStripConfiguration.MdiMinimizeButtonVisible = false;
			this.qRibbon1.TabStripConfiguration.MdiRestoreButtonVisible = false;
			this.qRibbon1.Text = "CAM Modeller";
			this.qRibbon1.ToolTipConfiguration.AnimateWindow = false;
			// 
			// 
			// 
			this.qRibbon1.ToolTipConfiguration.AutoPopDelay = 5000;
			this.qRibbon1.ToolTipConfiguration.FlipWindow = false;
			// 
			// qRibbonPageHome
			// 
			this.qRibbonPageHome.ButtonOrder = 0;
			this.qRibbonPageHome.Cursor = System.Windows.Forms.Cursors.Default;
			this.qRibbonPageHome.Items.Add(this.qRibbonPanelRead);
			this.qRibbonPageHome.Items.Add(this.qRibbonPanelFilter);
			this.qRibbonPageHome.Items.Add(this.qRibbonPanelCalcOptions);
			this.qRibbonPageHome.Items.Add(this.qRibbonPanelSaveAs);
			this.qRibbonPageHome.Location = new System.Drawing.Point(2, 31);
			this.qRibbonPageHome.Name = "qRibbonPageHome";
			this.qRibbonPageHome.PersistGuid = new System.Guid("afe2161e-6119-46fb-9e67-7260d22b3e25");
			this.qRibbonPageHome.Size = new System.Drawing.Size(641, 125);
			this.qRibbonPageHome.Text = "Maße";
			// 
			// 
			// 
			this.qRibbonPageHome.ToolTipConfiguration.FlipWindow = true;
			// 
			// qRibbonPanelRead
			// 
			// 
			// 
			// 
			this.qRibbonPanelRead.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
			// 
			// 
			// 
			this.qRibbonPanelRead.Configuration.CollapsedConfiguration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
			this.qRibbonPanelRead.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonPanelRead.Icon");
			this.qRibbonPanelRead.Items.Add(this.qRibbonItemScanDim);
			this.qRibbonPanelRead.Title = "Einlesen";
			// 
			// qRibbonItemScanDim
			// 
			// 
			// 
			// 
			this.qRibbonItemScanDim.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
			this.qRibbonItemScanDim.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonItemScanDim.Icon");
			this.qRibbonItemScanDim.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(qRibbonItemScanDim_ItemActivated);
			// 
			// qRibbonPanelFilter
			// 
			// 
			// 
			// 
			this.qRibbonPanelFilter.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
			// 
			// 
			// 
			this.qRibbonPanelFilter.Configuration.CollapsedConfiguration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
			this.qRibbonPanelFilter.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonPanelFilter.Icon");
			this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClassAndTol);
			this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckTol);
			this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClass);
			this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClear);
			this.qRibbonPanelFilter.Title = "Export Filter";
			// 
			// qRibbonItemCheckClassAndTol
			// 
			// 
			// 
			// 
			this.qRibbonItemCheckClassAndTol.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
			this.qRibbonItemCheckClassAndTol.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonItemCheckClassAndTol.Icon");
			this.qRibbonItemCheckClassAndTol.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(qRibbonCheckClassAndTol_ItemActivated);
			// 
			// qRibbonItemCheckTol
			// 
			// 
			// 
			// 
			this.qRibbonItemCheckTol.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
			this.qRibbonItemCheckTol.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonItemCheckTol.Icon");
			this.qRibbonItemCheckTol.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(qRibbonCheckTol_ItemActivated);
			// 
			// qRibbonItemCheckClass
			// 
			// 
			// 
			// 
			this.qRibbonItemCheckClass.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
			this.qRibbonItemCheckClass.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonItemCheckClass.Icon");
			this.qRibbonItemCheckClass.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(qRibbonCheckClass_ItemActivated);
			// 
			// qRibbonItemCheckClear
			// 
			// 
			// 
			// 
			this.qRibbonItemCheckClear.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
			this.qRibbonItemCheckClear.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonItemCheckClear.Icon");
			this.qRibbonItemCheckClear.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(qRibbonUncheckAll_ItemActivated);
			// 
			// qRibbonPanelCalcOptions
			// 
			// 
			// 
			// 
			this.qRibbonPanelCalcOptions.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
			// 
			// 
			// 
			this.qRibbonPanelCalcOptions.Configuration.ItemAreaConfiguration.ShrinkVertical = false;
			this.qRibbonPanelCalcOptions.Configuration.Layout = Qios.DevSuite.Components.QCompositeItemLayout.CaptionAtBottom;
			this.qRibbonPanelCalcOptions.Configuration.ShrinkVertical = false;
			this.qRibbonPanelCalcOptions.Items.Add(this.qCompositeGroup4);
			this.qRibbonPanelCalcOptions.Title = "Option Rechenwert";
			// 
			// qCompositeGroup4
			// 
			this.qCompositeGroup4.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Down;
			this.qCompositeGroup4.Configuration.Layout = Qios.DevSuite.Components.QCompositeItemLayout.CaptionAtBottom;
			// 
			// 
			// 
			this.qCompositeGroup4.Configuration.Padding = new Qios.DevSuite.Components.QPadding(7, 1, 1, 1);
			this.qCompositeGroup4.Items.Add(this.qCompositeItemControl8);
			this.qCompositeGroup4.Items.Add(this.qCompositeItemControl5);
			this.qCompositeGroup4.Items.Add(this.qCompositeItemControl6);
			this.qCompositeGroup4.Items.Add(this.qCompositeItemControl7);
			// 
			// qCompositeItemControl8
			// 
			this.qCompositeItemControl8.Control = this.radioButtonNOP;
			this.qCompositeItemControl8.ControlSize = new System.Drawing.Size(28, 17);
			// 
			// radioButtonNOP
			// 
			this.radioButtonNOP.AutoSize = true;
			this.radioButtonNOP.BackColor = System.Drawing.Color.Transparent;
			this.radioButtonNOP.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.radioButtonNOP.Location = new System.Drawing.Point(325, 7);
			this.radioButtonNOP.Name = "radioButtonNOP";
			this.radioButtonNOP.Size = new System.Drawing.Size(28, 17);
			this.radioButtonNOP.TabIndex = 4;
			this.radioButtonNOP.TabStop = true;
			this.radioButtonNOP.Text = "-";
			this.radioButtonNOP.UseVisualStyleBackColor = false;
			this.radioButtonNOP.Click += new System.EventHandler(this.radioButtonNOP_Click);
			// 
			// qCompositeItemControl5
			// 
			this.qCompositeItemControl5.Control = this.radioButtonMax;
			this.qCompositeItemControl5.ControlSize = new System.Drawing.Size(79, 17);
			// 
			// radioButtonMax
			// 
			this.radioButtonMax.AutoSize = true;
			this.radioButtonMax.BackColor = System.Drawing.Color.Transparent;
			this.radioButtonMax.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.radioButtonMax.Location = new System.Drawing.Point(325, 26);
			this.radioButtonMax.Name = "radioButtonMax";
			this.radioButtonMax.Size = new System.Drawing.Size(79, 17);
			this.radioButtonMax.TabIndex = 3;
			this.radioButtonMax.TabStop = true;
			this.radioButtonMax.Text = "Höchstmaß";
			this.radioButtonMax.UseVisualStyleBackColor = false;
			this.radioButtonMax.Click += new System.EventHandler(this.radioButtonMax_Click);
			// 
			// qCompositeItemControl6
			// 
			this.qCompositeItemControl6.Control = this.radioButtonMittel;
			this.qCompositeItemControl6.ControlSize = new System.Drawing.Size(74, 17);
			// 
			// radioButtonMittel
			// 
			this.radioButtonMittel.AutoSize = true;
			this.radioButtonMittel.BackColor = System.Drawing.Color.Transparent;
			this.radioButtonMittel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.radioButtonMittel.Location = new System.Drawing.Point(325, 45);
			this.radioButtonMittel.Name = "radioButtonMittel";
			this.radioButtonMittel.Size = new System.Drawing.Size(74, 17);
			this.radioButtonMittel.TabIndex = 4;
			this.radioButtonMittel.TabStop = true;
			this.radioButtonMittel.Text = "Mittenmaß";
			this.radioButtonMittel.UseVisualStyleBackColor = false;
			this.radioButtonMittel.Click += new System.EventHandler(this.radioButtonMittel_Click);
			// 
			// qCompositeItemControl7
			// 
			this.qCompositeItemControl7.Control = this.radioButtonMin;
			this.qCompositeItemControl7.ControlSize = new System.Drawing.Size(82, 17);
			// 
			// radioButtonMin
			// 
			this.radioButtonMin.AutoSize = true;
			this.radioButtonMin.BackColor = System.Drawing.Color.Transparent;
			this.radioButtonMin.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.radioButtonMin.Location = new System.Drawing.Point(325, 64);
			this.radioButtonMin.Name = "radioButtonMin";
			this.radioButtonMin.Size = new System.Drawing.Size(82, 17);
			this.radioButtonMin.TabIndex = 5;
			this.radioButtonMin.TabStop = true;
			this.radioButtonMin.Text = "Mindestmaß";
			this.radioButtonMin.UseVisualStyleBackColor = false;
			this.radioButtonMin.Click += new System.EventHandler(this.radioButtonMin_Click);
			// 
			// qRibbonPanelSaveAs
			// 
			// 
			// 
			// 
			this.qRibbonPanelSaveAs.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
			// 
			// 
			// 
			this.qRibbonPanelSaveAs.Configuration.CaptionConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.False;
			this.qRibbonPanelSaveAs.Items.Add(this.qRibbonItemShowExport);
			this.qRibbonPanelSaveAs.Title = "Export";
			// 
			// qRibbonItemShowExport
			// 
			// 
			// 
			// 
			this.qRibbonItemShowExport.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
			this.qRibbonItemShowExport.Icon = (System.Drawing.Icon)resources.GetObject("qRibbonItemShowExport.Icon");
			this.qRibbonItemShowExport.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(qRibbonCallExport_ItemActivated);
			// 
			// qRibbonPageOptions
			// 
			this.qRibbonPageOptions.ButtonOrder = 1;
			this.qRibbonPageOptions.Items.Add(this.qRibbonPanelDialog);
			this.qRibbonPageOptions.Items.Add(this.qRibbonPanelList);
			this.qRibbonPageOptions.Items.Add(this.qRibbonPanelExport);
			this.qRibbonPageOptions.Location = new System.Drawing.Point(2, 31);
			this.qRibbonPageOptions.Name = "qRibbonPageOptions";
			this.qRibbonPageOptions.PersistGuid = new System.Guid("2a65a7d8-a336-450c-a060-2a0ccfe15f9e");
			this.qRibbonPageOptions.Size = new System.Drawing.Size(641, 125);
			this.qRibbonPageOptions.Text = "Einstellungen";
			// 
			// qRibbonPanelDialog
			// 
			// 
			// 
			// 
			this.qRibbonPanelDialog.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
			this.qRibbonPanelDialog.Items.Add(this.qCompositeItemControl1);
			this.qRibbonPanelDialog.Items.Add(this.qRibbonFloat);
			this.qRibbonPanelDialog.Title = "Fenster";
			// 
			// qRibbonFloat
			// 
			this.qRibbonFloat.Checked = true;
			this.qRibbonFloat.CheckedIcon = ((System.Drawing.Icon)(resources.GetObject("qRibbonFloat.CheckedIcon")));
			// 
			// 
			// 
			this.qRibbonFloat.Configuration.Appearance.Shape = new Qios.DevSuite.Components.QShape(Qios.DevSuite.Components.QBaseShapeType.InPushPinTool);
			this.qRibbonFloat.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
			// 
			// 
			// 
			this.qRibbonFloat.Configuration.IconConfiguration.Padding = new Qios.DevSuite.Components.QPadding(0, 0, 0, 0);
			this.qRibbonFloat.Configuration.Layout = Qios.DevSuite.Components.QCompositeItemLayout.IconBesideCaption;
			// 
			// 
			// 
			this.qRibbonFloat.Configuration.MinimumSize = new System.Drawing.Size(48, 48);
			this.qRibbonFloat.ContentType = Qios.DevSuite.Components.QCompositeMenuItemContentType.CheckBox;
			this.qRibbonFloat.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonFloat.Icon")));
			this.qRibbonFloat.Shortcut = System.Windows.Forms.Shortcut.F12;
			this.qRibbonFloat.Title = "title";
			this.qRibbonFloat.ToolTipText = "xxxx";
			this.qRibbonFloat.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(qRibbonFloat_ItemActivated);
			// 
			// qRibbonPanelList
			// 
			// 
			// 
			// 
			this.qRibbonPanelList.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
			// 
			// 
			// 
			this.qRibbonPanelList.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Down;
			this.qRibbonPanelList.Items.Add(this.qCompositeGroup1);
			this.qRibbonPanelList.Items.Add(this.qCompositeItemC_ProcSync);
			this.qRibbonPanelList.Items.Add(this.qCompositeItemC_AllDims);
			this.qRibbonPanelList.Title = "Liste";
			// 
			// qCompositeGroup1
			// 
			// 
			// 
			// 
			this.qCompositeGroup1.ColorScheme.CompositeScrollButtonHotBackground1.SetColor("Default", System.Drawing.Color.Transparent, false);
			// 
			// 
			// 
			this.qCompositeGroup1.ColorScheme.CompositeScrollButtonHotBackground2.SetColor("Default", System.Drawing.Color.Transparent, false);
			this.qCompositeGroup1.ColorScheme.InheritCurrentThemeFromGlobal = false;
			// 
			// 
			// 
			this.qCompositeGroup1.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Down;
			// 
			// 
			this.qCompositeGroup1.Configuration.Visible = Qios.DevSuite.Components.QTristateBool.False;
			this.qCompositeGroup1.Items.Add(this.qCompositeGroup2);
			this.qCompositeGroup1.Items.Add(this.qCompositeGroup3);
			// 
			// qCompositeGroup2
			// 
			this.qCompositeGroup2.Items.Add(this.qCompositeText1);
			this.qCompositeGroup2.Items.Add(this.qCompositeItemControl2);
			// 
			// qCompositeText1
			// 
			// 
			// 
			// 
			this.qCompositeText1.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Center;
			// 
			// 
			// 
			this.qCompositeText1.Configuration.Padding = new Qios.DevSuite.Components.QPadding(0, 0, 0, 26);
			this.qCompositeText1.Title = "Genauigkeit Maß";
			// 
			// qCompositeItemControl2
			// 
			this.qCompositeItemControl2.Control = this.comboBoxDecLength;
			this.qCompositeItemControl2.ControlSize = new System.Drawing.Size(75, 23);
			// 
			// comboBoxDecLength
			// 
			this.comboBoxDecLength.FormattingEnabled = true;
			this.comboBoxDecLength.Items.AddRange(new object[] {
            "1",
            "0.1",
            "0.12",
            "0.123",
            "0.1234",
            "0.12345",
            "0.123456",
            "0.1234567"});
			this.comboBoxDecLength.Location = new System.Drawing.Point(187, 8);
			this.comboBoxDecLength.Name = "comboBoxDecLength";
			this.comboBoxDecLength.Size = new System.Drawing.Size(75, 23);
			this.comboBoxDecLength.TabIndex = 5;
			this.comboBoxDecLength.Text = "0.1";
			this.comboBoxDecLength.SelectedIndexChanged += new System.EventHandler(this.comboBoxDecLength_SelectedIndexChanged);
			// 
			// qCompositeGroup3
			// 
			this.qCompositeGroup3.Items.Add(this.qCompositeText2);
			this.qCompositeGroup3.Items.Add(this.qCompositeItemControl3);
			// 
			// qCompositeText2
			// 
			// 
			// 
			// 
			this.qCompositeText2.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Center;
			// 
			// 
			// 
			this.qCompositeText2.Configuration.Padding = new Qios.DevSuite.Components.QPadding(0, 0, 0, 5);
			this.qCompositeText2.Title = "Genauigkeit Toleranz";
			// 
			// qCompositeItemControl3
			// 
			this.qCompositeItemControl3.Control = this.comboBoxGenauigkeitToleranz;
			this.qCompositeItemControl3.ControlSize = new System.Drawing.Size(75, 23);
			// 
			// comboBoxGenauigkeitToleranz
			// 
			this.comboBoxGenauigkeitToleranz.FormattingEnabled = true;
			this.comboBoxGenauigkeitToleranz.Items.AddRange(new object[] {
            "1",
            "0.1",
            "0.12",
            "0.123",
            "0.1234",
            "0.12345",
            "0.123456",
            "0.1234567"});
			this.comboBoxGenauigkeitToleranz.Location = new System.Drawing.Point(189, 35);
			this.comboBoxGenauigkeitToleranz.Name = "comboBoxGenauigkeitToleranz";
			this.comboBoxGenauigkeitToleranz.Size = new System.Drawing.Size(75, 23);
			this.comboBoxGenauigkeitToleranz.TabIndex = 6;
			this.comboBoxGenauigkeitToleranz.Text = "0.1";
			this.comboBoxGenauigkeitToleranz.SelectedIndexChanged += new System.EventHandler(this.comboBoxGenauigkeitToleranz_SelectedIndexChanged);
			// 
			// qCompositeItemC_ProcSync
			// 
			this.qCompositeItemC_ProcSync.Control = this.chbDoSynch;
			this.qCompositeItemC_ProcSync.ControlSize = new System.Drawing.Size(145, 19);
			// 
			// chbDoSynch
			// 
			this.chbDoSynch.AutoSize = true;
			this.chbDoSynch.BackColor = System.Drawing.Color.Transparent;
			this.chbDoSynch.Checked = true;
			this.chbDoSynch.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chbDoSynch.Location = new System.Drawing.Point(62, 62);
			this.chbDoSynch.Name = "chbDoSynch";
			this.chbDoSynch.Size = new System.Drawing.Size(145, 19);
			this.chbDoSynch.TabIndex = 2;
			this.chbDoSynch.Text = "Auch synchrone Maße";
			this.chbDoSynch.UseVisualStyleBackColor = false;
			this.chbDoSynch.CheckedChanged += new System.EventHandler(this.chbDoSynch_CheckedChanged);
			// 
			// qCompositeItemC_AllDims
			// 
			this.qCompositeItemC_AllDims.Control = this.chbShowAllDims;
			this.qCompositeItemC_AllDims.ControlSize = new System.Drawing.Size(129, 19);
			// 
			// chbShowAllDims
			// 
			this.chbShowAllDims.AutoSize = true;
			this.chbShowAllDims.BackColor = System.Drawing.Color.Transparent;
			this.chbShowAllDims.Checked = true;
			this.chbShowAllDims.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chbShowAllDims.Location = new System.Drawing.Point(62, 83);
			this.chbShowAllDims.Name = "chbShowAllDims";
			this.chbShowAllDims.Size = new System.Drawing.Size(129, 19);
			this.chbShowAllDims.TabIndex = 7;
			this.chbShowAllDims.Text = "Alle Maße anzeigen";
			this.chbShowAllDims.UseVisualStyleBackColor = false;
			this.chbShowAllDims.CheckedChanged += new System.EventHandler(this.chbShowAllDims_CheckedChanged);
			// 
			// qRibbonPanelExport
			// 
			// 
			// 
			// 
			this.qRibbonPanelExport.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = Qios.DevSuite.Components.QTristateBool.True;
			// 
			// 
			// 
			this.qRibbonPanelExport.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Down;
			this.qRibbonPanelExport.Items.Add(this.qRibbonItemGroup1);
			this.qRibbonPanelExport.Title = "Export";
			// 
			// qRibbonItemGroup1
			// 
			this.qRibbonItemGroup1.Items.Add(this.qCompositeGroup5);
			// 
			// qCompositeGroup5
			// 
			this.qCompositeGroup5.Items.Add(this.qCompositeTextAbrunden);
			this.qCompositeGroup5.Items.Add(this.qCompositeItemControl9);
			// 
			// qCompositeTextAbrunden
			// 
			// 
			// 
			// 
			this.qCompositeTextAbrunden.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Center;
			this.qCompositeTextAbrunden.ItemName = "Abrunden";
			this.qCompositeTextAbrunden.Title = "Runden";
			// 
			// qCompositeItemControl9
			// 
			this.qCompositeItemControl9.Control = this.comboBoxDecimal;
			this.qCompositeItemControl9.ControlSize = new System.Drawing.Size(81, 23);
			// 
			// comboBoxDecimal
			// 
			this.comboBoxDecimal.DropDownHeight = 120;
			this.comboBoxDecimal.FormattingEnabled = true;
			this.comboBoxDecimal.IntegralHeight = false;
			this.comboBoxDecimal.Items.AddRange(new object[] {
            "1",
            "0,1",
            "0,12",
            "0,123",
            "0,1234",
            "0,12345",
            "0,123456",
            "0,1234567"});
			this.comboBoxDecimal.Location = new System.Drawing.Point(322, 7);
			this.comboBoxDecimal.Name = "comboBoxDecimal";
			this.comboBoxDecimal.Size = new System.Drawing.Size(81, 23);
			this.comboBoxDecimal.TabIndex = 2;
			this.comboBoxDecimal.SelectedIndexChanged += new System.EventHandler(this.comboBoxDecimal_SelectedIndexChanged);
			// 
			// checkBoxWertefeld
			// 
			this.checkBoxWertefeld.AutoSize = true;
			this.checkBoxWertefeld.BackColor = System.Drawing.Color.Transparent;
			this.checkBoxWertefeld.Location = new System.Drawing.Point(62, 104);
			this.checkBoxWertefeld.Name = "checkBoxWertefeld";
			this.checkBoxWertefeld.Size = new System.Drawing.Size(142, 19);
			this.checkBoxWertefeld.TabIndex = 8;
			this.checkBoxWertefeld.Text = "Einheiten in Wertefeld";
			this.checkBoxWertefeld.UseVisualStyleBackColor = false;
			this.checkBoxWertefeld.CheckedChanged += new System.EventHandler(this.checkBoxWertefeld_CheckedChanged);
			// 
			// groupBox1
			// 
			this.groupBox1.BackColor = System.Drawing.Color.Transparent;
			this.groupBox1.Location = new System.Drawing.Point(318, 6);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Padding = new System.Windows.Forms.Padding(3, 0, 3, 3);
			this.groupBox1.Size = new System.Drawing.Size(311, 79);
			this.groupBox1.TabIndex = 3;
			this.groupBox1.TabStop = false;
			// 
			// imageList1
			// 
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList1.Images.SetKeyName(0, "Lin_16.ico");
			this.imageList1.Images.SetKeyName(1, "Durch_16.ico");
			this.imageList1.Images.SetKeyName(2, "R_16.ico");
			this.imageList1.Images.SetKeyName(3, "Cor_16.ico");
			// 
			// statusStripMainForm
			// 
			this.statusStripMainForm.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripProgressBar,
            this.toolStripStatusLabel});
			this.statusStripMainForm.Location = new System.Drawing.Point(0, 480);
			this.statusStripMainForm.Name = "statusStripMainForm";
			this.statusStripMainForm.Size = new System.Drawing.Size(647, 22);
			this.statusStripMainForm.TabIndex = 2;
			this.statusStripMainForm.Text = "statusStrip1";
			// 
			// toolStripProgressBar
			// 
			this.toolStripProgressBar.CausesValidation = false;
			this.toolStripProgressBar.Name = "toolStripProgressBar";
			this.toolStripProgressBar.Size = new System.Drawing.Size(300, 16);
			this.toolStripProgressBar.Visible = false;
			// 
			// toolStripStatusLabel
			// 
			this.toolStripStatusLabel.Name = "toolStripStatusLabel";
			this.toolStripStatusLabel.Size = new System.Drawing.Size(112, 17);
			this.toolStripStatusLabel.Text = "toolStripStatusLabel";
			this.toolStripStatusLabel.Visible = false;
			// 
			// comboBox1
			// 
			this.comboBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.comboBox1.FormattingEnabled = true;
			this.comboBox1.Items.AddRange(new object[] {
            "-",
            "Höchstmaß",
            "Mittenmaß",
            "Mindestmaß"});
			this.comboBox1.Location = new System.Drawing.Point(390, 375);
			this.comboBox1.Name = "comboBox1";
			this.comboBox1.Size = new System.Drawing.Size(121, 20);
			this.comboBox1.TabIndex = 3;
			this.comboBox1.Visible = false;
			this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
			// 
			// contextMenuStrip1
			// 
			this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.vorzeichenÄndernToolStripMenuItem});
			this.contextMenuStrip1.Name = "contextMenuStrip1";
			this.contextMenuStrip1.Size = new System.Drawing.Size(173, 26);
			// 
			// vorzeichenÄndernToolStripMenuItem
			// 
			this.vorzeichenÄndernToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItem2,
            this.toolStripMenuItem3});
			this.vorzeichenÄndernToolStripMenuItem.Name = "vorzeichenÄndernToolStripMenuItem";
			this.vorzeichenÄndernToolStripMenuItem.Size = new System.Drawing.Size(172, 22);
			this.vorzeichenÄndernToolStripMenuItem.Text = "Vorzeichen ändern";
			// 
			// toolStripMenuItem2
			// 
			this.toolStripMenuItem2.Name = "toolStripMenuItem2";
			this.toolStripMenuItem2.Size = new System.Drawing.Size(82, 22);
			this.toolStripMenuItem2.Text = "+";
			// 
			// toolStripMenuItem3
			// 
			this.toolStripMenuItem3.Name = "toolStripMenuItem3";
			this.toolStripMenuItem3.Size = new System.Drawing.Size(82, 22);
			this.toolStripMenuItem3.Text = "- ";
			// 
			// listViewNF1
			// 
			this.listViewNF1.CheckBoxes = true;
			this.listViewNF1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7,
            this.columnHeader8,
            this.columnHeader9});
			this.listViewNF1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listViewNF1.FullRowSelect = true;
			this.listViewNF1.GridLines = true;
			this.listViewNF1.Location = new System.Drawing.Point(0, 160);
			this.listViewNF1.Name = "listViewNF1";
			this.listViewNF1.Size = new System.Drawing.Size(647, 342);
			this.listViewNF1.SmallImageList = this.imageList1;
			this.listViewNF1.TabIndex = 1;
			this.listViewNF1.UseCompatibleStateImageBehavior = false;
			this.listViewNF1.View = System.Windows.Forms.View.Details;
			this.listViewNF1.ColumnWidthChanged += new System.Windows.Forms.ColumnWidthChangedEventHandler(this.listViewNF1_ColumnWidthChanged);
			this.listViewNF1.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.listViewNF1_ItemCheck);
			this.listViewNF1.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listViewNF1_ItemChecked);
			this.listViewNF1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.listViewNF1_MouseUp);
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "";
			this.columnHeader1.Width = 25;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "System Name";
			this.columnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.columnHeader2.Width = 101;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "Wert";
			this.columnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.columnHeader3.Width = 104;
			// 
			// columnHeader4
			// 
			this.columnHeader4.Text = "Klasse";
			this.columnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.columnHeader4.Width = 57;
			// 
			// columnHeader5
			// 
			this.columnHeader5.Text = "Obere Toleranz";
			this.columnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.columnHeader5.Width = 91;
			// 
			// columnHeader6
			// 
			this.columnHeader6.Text = "Untere Toleranz";
			this.columnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.columnHeader6.Width = 91;
			// 
			// columnHeader7
			// 
			this.columnHeader7.Text = "Rechenoption";
			this.columnHeader7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.columnHeader7.Width = 94;
			// 
			// columnHeader8
			// 
			this.columnHeader8.Text = "Rechenwert";
			this.columnHeader8.Width = 87;
			// 
			// columnHeader9
			// 
			this.columnHeader9.Text = "Name";
			// 
			// imageListFloat
			// 
			this.imageListFloat.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListFloat.ImageStream")));
			this.imageListFloat.TransparentColor = System.Drawing.Color.Transparent;
			this.imageListFloat.Images.SetKeyName(0, "Pushpin_out.ico");
			this.imageListFloat.Images.SetKeyName(1, "Pushpin_Pushed.ico");
			// 
			// frmMain
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(647, 502);
			this.Controls.Add(this.comboBox1);
			this.Controls.Add(this.statusStripMainForm);
			this.Controls.Add(this.listViewNF1);
			this.Controls.Add(this.qRibbon1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmMain";
			this.ShowInTaskbar = false;
			this.Text = "CAM Modeller ??";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMain_FormClosing);
			this.Load += new System.EventHandler(this.frmMain_Load);
			this.Shown += new System.EventHandler(this.frmMain_Shown);
			this.ResizeEnd += new System.EventHandler(this.frmMain_ResizeEnd);
			((System.ComponentModel.ISupportInitialize)(this.qRibbon1)).EndInit();
			this.qRibbon1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.qRibbonPageHome)).EndInit();
			this.qRibbonPageHome.ResumeLayout(false);
			this.qRibbonPageHome.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.qRibbonPageOptions)).EndInit();
			this.qRibbonPageOptions.ResumeLayout(false);
			this.qRibbonPageOptions.PerformLayout();
			this.statusStripMainForm.ResumeLayout(false);
			this.statusStripMainForm.PerformLayout();
			this.contextMenuStrip1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		private Qios.DevSuite.Components.Ribbon.QRibbon qRibbon1;
		private Qios.DevSuite.Components.Ribbon.QRibbonPage qRibbonPageHome;
		private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelRead;
		private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemScanDim;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.ColumnHeader columnHeader7;
		private System.Windows.Forms.ColumnHeader columnHeader8;
		private Qios.DevSuite.Components.Ribbon.QRibbonPage qRibbonPageOptions;
		private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelDialog;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl1;
		private System.Windows.Forms.CheckBox checkBoxWertefeld;
		private System.Windows.Forms.ComboBox comboBoxDecLength;
		private Qios.DevSuite.Components.QCompositeGroup qCompositeGroup1;
		private Qios.DevSuite.Components.QCompositeGroup qCompositeGroup2;
		private Qios.DevSuite.Components.QCompositeText qCompositeText1;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl2;
		private System.Windows.Forms.ImageList imageList1;
		private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelFilter;
		private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckClassAndTol;
		private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckTol;
		private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckClass;
		private Qios.DevSuite.Components.QCompositeGroup qCompositeGroup3;
		private Qios.DevSuite.Components.QCompositeText qCompositeText2;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl3;
		private System.Windows.Forms.ComboBox comboBoxGenauigkeitToleranz;
		private System.Windows.Forms.StatusStrip statusStripMainForm;
		private System.Windows.Forms.GroupBox groupBox1;
		private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemCheckClear;
		private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelCalcOptions;
		private System.Windows.Forms.RadioButton radioButtonMax;
		private System.Windows.Forms.RadioButton radioButtonMittel;
		private System.Windows.Forms.RadioButton radioButtonMin;
		private Qios.DevSuite.Components.QCompositeGroup qCompositeGroup4;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl5;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl6;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl7;
		/// <summary>
		/// Floating editor for the calculation option, positioned over a row by
		/// listViewNF1_MouseUp.
		/// </summary>
		private System.Windows.Forms.ComboBox comboBox1;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl8;
		private System.Windows.Forms.RadioButton radioButtonNOP;
		private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelSaveAs;
		private Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonItemShowExport;
		private System.Windows.Forms.ComboBox comboBoxDecimal;
		private Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelExport;
		private Qios.DevSuite.Components.Ribbon.QRibbonItemGroup qRibbonItemGroup1;
		private Qios.DevSuite.Components.QCompositeGroup qCompositeGroup5;
		private Qios.DevSuite.Components.QCompositeText qCompositeTextAbrunden;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemControl9;
		/// <summary>
		/// Public, like the status strip it sits in, which is also handed to the export dialog.
		/// </summary>
		public System.Windows.Forms.ToolStripProgressBar toolStripProgressBar;
		/// <summary>
		/// Columns 0 to 8: check, name, value, class, upper and lower tolerance, calculation
		/// option, calculation value, system name.
		/// </summary>
		private ListViewNF listViewNF1;
		private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
		private System.Windows.Forms.ToolStripMenuItem vorzeichenÄndernToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem2;
		private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem3;
		/// <summary>
		/// Public; its Checked state means docked and is the inverse of Config.FormFloating.
		/// </summary>
		public Qios.DevSuite.Components.Ribbon.QRibbonItem qRibbonFloat;
		private System.Windows.Forms.ImageList imageListFloat;
		private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel;
		private System.Windows.Forms.ColumnHeader columnHeader9;
		private System.Windows.Forms.CheckBox chbDoSynch;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemC_ProcSync;
		private System.Windows.Forms.CheckBox chbShowAllDims;
		private Qios.DevSuite.Components.QCompositeItemControl qCompositeItemC_AllDims;
		/// <summary>
		/// Holds the precision group and the two checkboxes that drive re-reads.
		/// </summary>
		protected Qios.DevSuite.Components.Ribbon.QRibbonPanel qRibbonPanelList;
		#endregion
	}
}
