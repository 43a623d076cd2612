/*
 * Drives the CAM tool through the calls its host makes and through the controls of frmMain. The Ui
 * helpers create an application from a copy of the part, start the command, click ribbon items and
 * read the rows of listViewNF1. Most tests begin with Ui.ResetOptions, because options are saved
 * when the form closes and read again at the next start. Without the reset, one test's choices
 * would leak into the next. The expected rows follow the part's dimensions: Laenge 50 +0.10/-0.05,
 * Bohrung 20 H7, Welle 10 h6, Winkel 45 ±0.5 and Referenz 30 without tolerance.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace SyvoVel.Tests
{
    /// <summary>
    /// CamMod through its host calls: tool info, InitializeTool, StartCommand opening frmMain, the
    /// list of the part's dimensions (scan, filter, calculation) and the persisted options.
    /// </summary>
    public class CamModTests
    {
        /// <summary>
        /// These are the environment identifiers for which GetEnvironmentCommands must return
        /// command 0.
        /// </summary>
        private const string EnvPart = "{26618396-09D6-11d1-BA07-080036230602}";
        private const string EnvSync = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}";

        [Fact]
        public void ToolInfoAndInitializeTool_ReadTextsAndCheckTheVersion()
        {
            var info = new VALRETIAToolInfo();
            // The tool name reads the same before and after switching language, while the
            // description is checked after SetLanguage("en-US").
            Assert.Equal("de-DE", info.GetLanguage());
            Assert.Equal("CAM Modeller", info.GetToolName());
            info.SetLanguage("en-US");
            Assert.Equal("en-US", info.GetLanguage());
            Assert.Equal("Build a minimum/maximum/middle model from dimension tolerances", info.GetToolDescription());
            Assert.Equal("CamMod", info.GetToolShortName());
            // 107 is the major version the tool expects, and further down the application is
            // lowered to 106 to lock the command.
            Assert.Equal(107, info.GetToolSEVersion());

            var app = Ui.NewApp(Ui.CopyPart());
            var tool = new VALRETIATool();
            object a = app;
            // InitializeTool receives the application by ref as an object and returns true when
            // the version matches.
            Assert.True(tool.InitializeTool("en-US", ref a));
            Assert.Equal(1, tool.GetCommandCount());
            Assert.Equal("CAM Modeller", tool.GetCommandText(0));
            Assert.StartsWith("Read the part's dimensions", tool.GetCommandDescription(0));
            Assert.Equal("VALRETIA Tools", tool.GetCommandGroup(0));
            Assert.Equal(0, tool.GetCommandStyle(0));
            // The upper-cased identifier still matches, and an environment not in the list gets
            // null rather than an empty array.
            Assert.Equal(new[] { 0 }, tool.GetEnvironmentCommands(EnvPart.ToUpper()));
            Assert.Equal(new[] { 0 }, tool.GetEnvironmentCommands(EnvSync));
            Assert.Null(tool.GetEnvironmentCommands("{08244193-B78D-11d2-9216-00C04F79BE98}"));

            // another major version keeps the command locked: StartCommand opens nothing
            app.Version = "106.0.0.0";
            // With version 106, InitializeTool returns false, yet the command texts stay available
            // and StartCommand shows no form.
            var locked = new VALRETIATool();
            a = app;
            Assert.False(locked.InitializeTool("de-DE", ref a));
            Assert.Equal("CAM Modeller", locked.GetCommandText(0));
            object doc = app.ActiveDocument;
            locked.StartCommand(0, ref doc);
            Ui.Pump();
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType<frmMain>());
        }

        [Fact]
        public void StartCommand_OpensFrmMainWithADocument_AndWarnsWithout()
        {
            Ui.ResetOptions();
            var app = Ui.NewApp(Ui.CopyPart());
            VALRETIATool tool;
            frmMain form = Ui.Start(app, out tool);
            Assert.True(form.Visible);
            Assert.Equal("CAM Modeller", form.Text);
            // While the form is open, the command reports state 1 to the host.
            Assert.Equal(1, tool.GetUpdatedUICommand(0));
            Ui.Close(form);
            Assert.True(tool.TerminateTool());

            var other = new VALRETIATool();
            object a = app;
            other.InitializeTool("de-DE", ref a);
            // The MessageBoxes scope answers with OK and collects the texts shown, so the warning
            // can be checked without a user.
            using (var boxes = new MessageBoxes(DialogResult.OK))
            {
                object none = null;
                other.StartCommand(0, ref none);
                // Without a document, only this warning appears and no form opens.
                Assert.Equal(new[] { "CAM Modeller: Keine Referenz auf SE Dokument" }, boxes.Seen);
            }
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType<frmMain>());
        }

        [Fact]
        public void Scan_FillsTheListFromTheActivePart()
        {
            Ui.ResetOptions();
            VALRETIATool tool;
            frmMain form = Ui.Start(Ui.NewApp(Ui.CopyPart()), out tool);
            Ui.Click(form, "qRibbonItemScanDim");

            var rows = Ui.Rows(form);
            // Right after a reset, all dimensions are listed, including Breite and Referenz
            // without tolerance or class.
            Assert.Equal(new[] { "Bohrung", "Breite", "Laenge", "Referenz", "Welle", "Winkel" }, rows.Keys.OrderBy(k => k));
            // Texts includes the item text as entry 0, so the nine entries map to: empty, name,
            // value, class, upper and lower tolerance, option "-", empty result and system name.
            Assert.Equal(new[] { "", "Laenge", "50.00", "", "+0.10", "-0.05", "-", "", "V101" }, Texts(rows["Laenge"]));
            // The default two decimals round H7's +0.021 to +0.02.
            Assert.Equal(new[] { "20.00", "H7", "+0.02", "0.00" }, Texts(rows["Bohrung"]).Skip(2).Take(4));
            Assert.Equal(new[] { "10.00", "h6", "0.00", "-0.01" }, Texts(rows["Welle"]).Skip(2).Take(4));
            Assert.Equal(new[] { "45.00", "", "+0.50", "-0.50" }, Texts(rows["Winkel"]).Skip(2).Take(4));
            Assert.Equal(new[] { "30.00", "", "", "" }, Texts(rows["Referenz"]).Skip(2).Take(4));
            // Green marks a driving dimension with tolerance and dark blue one with a class, while
            // Referenz, having no valid tolerance, stays black.
            Assert.Equal(System.Drawing.Color.Green, rows["Laenge"].ForeColor);
            Assert.Equal(System.Drawing.Color.DarkBlue, rows["Bohrung"].ForeColor);
            Assert.Equal(System.Drawing.Color.Black, rows["Referenz"].ForeColor);

            // the chosen decimals: tolerance 3, value 1
            Ui.Get<ComboBox>(form, "comboBoxGenauigkeitToleranz").SelectedIndex = 3;
            // Index 3 of the tolerance box yields three decimals and index 1 of the length box one
            // decimal, so Bohrung reads 20.0 with +0.021 and 0.000.
            Ui.Get<ComboBox>(form, "comboBoxDecLength").SelectedIndex = 1;
            rows = Ui.Rows(form);
            Assert.Equal(new[] { "20.0", "H7", "+0.021", "0.000" }, Texts(rows["Bohrung"]).Skip(2).Take(4));

            // synchronous dimensions are read only with their option; without "all dimensions"
            // the dimensions without tolerance or class are left out
            Ui.Get<CheckBox>(form, "chbDoSynch").Checked = true;
            // Absatz appears only once synchronous dimensions are read.
            Assert.Contains("Absatz", Ui.Rows(form).Keys);
            Ui.Get<CheckBox>(form, "chbShowAllDims").Checked = false;
            // With all-dimensions off, Breite and Referenz drop out.
            Assert.Equal(new[] { "Absatz", "Bohrung", "Laenge", "Welle", "Winkel" }, Ui.Rows(form).Keys.OrderBy(k => k));
            Ui.Close(form);
        }

        [Fact]
        public void FilterButtons_CheckTheRowsTheySelect()
        {
            Ui.ResetOptions();
            VALRETIATool tool;
            frmMain form = Ui.Start(Ui.NewApp(Ui.CopyPart()), out tool);
            Ui.Click(form, "qRibbonItemScanDim");
            // A fresh scan leaves every row unchecked.
            Assert.Empty(Ui.Checked(form));

            Ui.Click(form, "qRibbonItemCheckClass");
            Assert.Equal(new[] { "Bohrung", "Welle" }, Ui.Checked(form));
            Assert.True(Ui.Get<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, "qRibbonItemCheckClass").Checked);
            Ui.Click(form, "qRibbonItemCheckTol");
            Assert.Equal(new[] { "Laenge", "Winkel" }, Ui.Checked(form));
            // The filter items act as a group, so choosing the tolerance filter unchecks the class
            // item.
            Assert.False(Ui.Get<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, "qRibbonItemCheckClass").Checked);
            Ui.Click(form, "qRibbonItemCheckClassAndTol");
            Assert.Equal(new[] { "Bohrung", "Laenge", "Welle", "Winkel" }, Ui.Checked(form));
            // The chosen filter is kept in the options as its number, 3 for class and tolerance.
            Assert.Equal((int)clsDimListView.FilterOptionConstants.FilterClassAndTol, form.MyUserOptions.Config.DimFilter);

            // a row that can't be calculated doesn't stay checked
            Ui.Rows(form)["Referenz"].Checked = true;
            // Referenz can't be calculated, so the form takes the check away again as soon as it
            // is set.
            Assert.False(Ui.Rows(form)["Referenz"].Checked);

            Ui.Click(form, "qRibbonItemCheckClear");
            Assert.Empty(Ui.Checked(form));
            Ui.Close(form);
        }

        [Fact]
        public void CalculationOptions_FillTheResultsOfTheCheckedRows()
        {
            Ui.ResetOptions();
            VALRETIATool tool;
            frmMain form = Ui.Start(Ui.NewApp(Ui.CopyPart()), out tool);
            Ui.Click(form, "qRibbonItemScanDim");
            Ui.Click(form, "qRibbonItemCheckClassAndTol");
            // Welle is unchecked so the results show that only checked rows are calculated; the
            // others get "-" and an empty result.
            Ui.Rows(form)["Welle"].Checked = false;

            Ui.Get<RadioButton>(form, "radioButtonMax").PerformClick();
            // Maximum adds the upper tolerance: 50 + 0.1 = 50.1, 20 + 0.021 = 20.021 and 45 + 0.5
            // = 45.5.
            Assert.Equal(new[] { "Höchstmaß:50.1", "Höchstmaß:20.021", "-:", "Höchstmaß:45.5" }, Results(form));
            Ui.Get<RadioButton>(form, "radioButtonMittel").PerformClick();
            // Middle adds half the sum of both tolerances: 50 + (0.1 - 0.05) / 2 = 50.025, 20 +
            // 0.021 / 2 = 20.0105 and 45 + 0 = 45.
            Assert.Equal(new[] { "Mittenmaß:50.025", "Mittenmaß:20.0105", "-:", "Mittenmaß:45" }, Results(form));
            Ui.Get<RadioButton>(form, "radioButtonMin").PerformClick();
            // Minimum adds the lower tolerance: 50 - 0.05 = 49.95, 20 + 0 = 20 and 45 - 0.5 =
            // 44.5.
            Assert.Equal(new[] { "Mindestmaß:49.95", "Mindestmaß:20", "-:", "Mindestmaß:44.5" }, Results(form));
            Ui.Get<RadioButton>(form, "radioButtonNOP").PerformClick();
            Assert.Equal(new[] { "-:", "-:", "-:", "-:" }, Results(form));
            // The no-calculation button is stored as TypeOfCalculationValue.none.
            Assert.Equal(Configuration.TypeOfCalculationValue.none, form.MyUserOptions.Config.CalculationValueType);

            // one row's option through the combo box in its option cell
            ListView list = Ui.Get<ListView>(form, "listViewNF1");
            ListViewItem row = Ui.Rows(form)["Bohrung"];
            // Summing the widths of columns 0 to 5 and adding 5 pixels places the click inside
            // column 6, the option cell, at the height of the Bohrung row.
            int x = Enumerable.Range(0, 6).Sum(i => list.Columns[i].Width) + 5;
            // The mouse-up handler is called directly with these coordinates, and it shows
            // comboBox1 over the cell.
            Ui.Invoke(form, "listViewNF1_MouseUp", list, new MouseEventArgs(MouseButtons.Left, 1, x, row.Bounds.Top + 2, 0));
            ComboBox combo = Ui.Get<ComboBox>(form, "comboBox1");
            Assert.True(combo.Visible);
            combo.SelectedIndex = 1;
            // Index 1 is Höchstmaß and applies to Bohrung alone, while the other rows keep "-"
            // from the previous button.
            Assert.Equal(new[] { "-:", "Höchstmaß:20.021", "-:", "-:" }, Results(form));
            Ui.Close(form);
        }

        [Fact]
        public void Options_SurviveClosingAndReopening()
        {
            Ui.ResetOptions();
            var app = Ui.NewApp(Ui.CopyPart());
            VALRETIATool tool;
            frmMain form = Ui.Start(app, out tool);
            Ui.Click(form, "qRibbonItemScanDim");
            Ui.Click(form, "qRibbonItemCheckTol");
            Ui.Get<RadioButton>(form, "radioButtonMittel").PerformClick();
            Ui.Get<ComboBox>(form, "comboBoxDecLength").SelectedIndex = 3;
            Ui.Get<ComboBox>(form, "comboBoxDecimal").SelectedIndex = 2;
            Ui.Get<ListView>(form, "listViewNF1").Columns[1].Width = 120;
            // SetBounds takes x before y, so Left is 40 and Top is 30, which come back below as
            // Top 30 and Left 40.
            form.SetBounds(40, 30, 700, 550);
            // ResizeEnd normally follows only a user's drag, so the handler is called here to
            // store the new bounds.
            Ui.Invoke(form, "frmMain_ResizeEnd", form, EventArgs.Empty);
            Ui.Click(form, "qRibbonFloat");
            Assert.False(form.MyUserOptions.Config.FormFloating);
            Ui.Close(form);

            object doc = app.ActiveDocument;
            // Starting the command again on the same tool opens a new form that reads the saved
            // options.
            tool.StartCommand(0, ref doc);
            Ui.Pump();
            form = System.Windows.Forms.Application.OpenForms.OfType<frmMain>().Single();
            Assert.True(Ui.Get<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, "qRibbonItemCheckTol").Checked);
            Assert.True(Ui.Get<RadioButton>(form, "radioButtonMittel").Checked);
            Assert.Equal(3, Ui.Get<ComboBox>(form, "comboBoxDecLength").SelectedIndex);
            Assert.Equal(2, Ui.Get<ComboBox>(form, "comboBoxDecimal").SelectedIndex);
            Assert.Equal(120, Ui.Get<ListView>(form, "listViewNF1").Columns[1].Width);
            // Top and Left are compared from the saved options, width and height from the form
            // itself.
            Assert.Equal(new[] { 30, 40, 700, 550 }, new[] { form.MyUserOptions.Config.Top, form.MyUserOptions.Config.Left, form.Width, form.Height });
            Assert.True(Ui.Get<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, "qRibbonFloat").Checked);
            Assert.Equal("Dialog von Solid Edge Fenster lösen", Ui.Get<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, "qRibbonFloat").ToolTipText);
            Ui.Close(form);
        }

        private static string[] Texts(ListViewItem row)
        {
            // The item's own text is sub-item 0, so the array lines up with the list's columns.
            return row.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text).ToArray();
        }

        /// <summary>Option and result of the rows Laenge, Bohrung, Welle, Winkel.</summary>
        internal static string[] Results(frmMain form)
        {
            var rows = Ui.Rows(form);
            // Each entry joins the option text (column 6) and the result (column 7) with a colon,
            // e.g. "Höchstmaß:50.1", and an uncalculated row gives "-:".
            return new[] { "Laenge", "Bohrung", "Welle", "Winkel" }.Select(n => rows[n].SubItems[6].Text + ":" + rows[n].SubItems[7].Text).ToArray();
        }
    }
}
