/*
 * Drives the export through frmMain's ribbon and its frmSave dialog, then checks what was written
 * to disk. Prepare brings frmMain to a scanned part with classes and tolerances checked and the
 * maximum chosen. Export arms a WhenShown timer before it clicks, so the modal dialog is worked
 * from inside its own message loop and then closed. The tests check the values written, that the
 * source part is unchanged, how the target is named, the prompt before replacing a file and the
 * prompt when no rows are checked.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Dimension = SolidEdgeFrameworkSupport_VALRETIA.Dimension;
using Xunit;

namespace SyvoVel.Tests
{
    /// <summary>
    /// CamMod's export: frmMain's Export item opens frmSave, which names the target and writes the
    /// part with the computed values (SetNewDimValuesToTradPart).
    /// </summary>
    public class ExportTests
    {
        /// <summary>frmMain with the part scanned, all toleranced rows but Welle checked, maximum.</summary>
        private static frmMain Prepare(string part)
        {
            // Closes any frmMain left open and deletes the stored options, so options saved by an
            // earlier test cannot change the names or choices expected here.
            Ui.ResetOptions();
            VALRETIATool tool;
            frmMain form = Ui.Start(Ui.NewApp(part), out tool);
            Ui.Click(form, "qRibbonItemScanDim");
            Ui.Click(form, "qRibbonItemCheckClassAndTol");
            // Rows are keyed by the name column; the value check in the first test still expects
            // Welle at 0.01.
            Ui.Rows(form)["Welle"].Checked = false;
            Ui.Get<RadioButton>(form, "radioButtonMax").PerformClick();
            return form;
        }

        /// <summary>Clicks Export in frmMain; the action works the export dialog, which is closed after it.</summary>
        private static bool Export(frmMain form, Action<frmSave> action)
        {
            // The helper must exist before the click, because the click blocks in the modal
            // dialog. Closing f ends that dialog so the click can return.
            using (var dialog = new WhenShown<frmSave>(f => { action(f); f.Close(); }))
            {
                Ui.Click(form, "qRibbonItemShowExport");
                // This stays false when frmSave never became visible, as when the export is
                // stopped before the dialog opens.
                return dialog.Done;
            }
        }

        /// <summary>
        /// The asserts tie the file-type indexes to extensions: 0 gives .par, 1 gives .x_t and 8
        /// gives .stp.
        /// </summary>
        private static void Choose(frmSave f, string radioButton, int fileType)
        {
            Ui.Get<RadioButton>(f, radioButton).PerformClick();
            Ui.Get<ComboBox>(f, "cboExportFileType").SelectedIndex = fileType;
        }

        private static string Result(frmSave f)
        {
            return Ui.Get<Label>(f, "lblResultFile").Text;
        }

        [Fact]
        public void Export_WritesThePartWithTheComputedValues()
        {
            // Each test works on its own copy in a new temp folder, so targets from other tests
            // cannot collide.
            string part = Ui.CopyPart();
            string original = File.ReadAllText(part);
            frmMain form = Prepare(part);
            // The expected name is the part name, "_CAM_", the suffix and the extension, e.g.
            // Welle + _CAM_ + Höchstmaß + .x_t.
            string target = Path.Combine(Path.GetDirectoryName(part), "Welle_CAM_Höchstmaß.x_t");

            Assert.True(Export(form, f =>
            {
                Choose(f, "RadioButtonHöchstmaß", 1);
                Assert.Equal("Welle_CAM_Höchstmaß.x_t", Result(f));
                // For .x_t the comment box is disabled; the second test shows that .par keeps the
                // comment.
                Assert.False(Ui.Get<RichTextBox>(f, "rtbComment").Enabled);
                Ui.Get<Button>(f, "buttonSaveCAMPart").PerformClick();
            }));

            var doc = (SolidEdgePart_VALRETIA.PartDocument)Ui.NewApp(target).ActiveDocument;
            Func<string, double> value = n => ((Dimension)doc.Variables.Item(n)).Value;
            Assert.Equal(0.0501, value("Laenge"), 9);
            Assert.Equal(0.020021, value("Bohrung"), 9);
            // The angle is held in radians: 45.5 × π/180 ≈ 0.794124. All values are compared to 9
            // decimal places.
            Assert.Equal(45.5 * Math.PI / 180, value("Winkel"), 9);
            Assert.Equal(0.01, value("Welle"), 9);
            Assert.Equal(0.03, value("Referenz"), 9);
            // The export writes a separate file, and it must leave no CAM_Temp.par behind in the
            // part's folder.
            Assert.Equal(original, File.ReadAllText(part));
            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(part), "CAM_Temp.par")));
            Assert.Contains(target, Ui.Get<StatusStrip>(form, "statusStripMainForm").Items[1].Text.Replace('\\', '/'));
            Ui.Close(form);
        }

        [Fact]
        public void Export_NamesTheTargetAndAsksBeforeReplacingOrWithoutRows()
        {
            string part = Ui.CopyPart();
            string dir = Path.GetDirectoryName(part);
            string other = Path.Combine(dir, "cam");
            Directory.CreateDirectory(other);
            frmMain form = Prepare(part);

            // While this lives, every message box gets No, and its caption and text are recorded.
            using (var boxes = new MessageBoxes(DialogResult.No))
            {
                Assert.True(Export(form, f =>
                {
                    // suffix "none", a custom suffix, another folder
                    Choose(f, "RadioButtonKeine", 8);
                    Assert.Equal("Welle_CAM.stp", Result(f));
                    Choose(f, "RadioButtonFreieDateikennung", 8);
                    Ui.Get<TextBox>(f, "tbxUserFileSuffix").Text = "Fräse";
                    // The Leave handler is called directly because no focus change happens here;
                    // only after it does the result name carry the new suffix.
                    Ui.Invoke(f, "tbxUserFileSuffix_Leave", f, EventArgs.Empty);
                    Assert.Equal("Welle_CAM_Fräse.stp", Result(f));
                    // With this unchecked, the output folder is taken from tbxOutPath.
                    Ui.Get<CheckBox>(f, "chkSaveToSourcePath").Checked = false;
                    Ui.Get<TextBox>(f, "tbxOutPath").Text = other;

                    // .par carries the comment
                    Choose(f, "RadioButtonMittenmaß", 0);
                    Assert.Equal("Welle_CAM_Mittenmaß.par", Result(f));
                    Ui.Get<RichTextBox>(f, "rtbComment").Text = "CAM Modell";
                    Ui.Invoke(f, "rtbComment_Leave", f, EventArgs.Empty);
                    Ui.Get<Button>(f, "buttonSaveCAMPart").PerformClick();
                }));
                string target = Path.Combine(other, "Welle_CAM_Mittenmaß.par");
                Assert.Contains("Comments=CAM Modell", File.ReadAllLines(target));
                // The first export met no existing file, so no box was shown.
                Assert.Empty(boxes.Seen);

                // an existing target: "No" keeps it and returns to the dialog, "Yes" replaces it
                File.WriteAllText(target, "alt");
                // Only the folder is set; the expected name and comment line rely on the dialog
                // showing the earlier choices again.
                Action<frmSave> again = f =>
                {
                    Ui.Get<TextBox>(f, "tbxOutPath").Text = other;
                    Ui.Get<Button>(f, "buttonSaveCAMPart").PerformClick();
                };
                bool backInDialog = false;
                // The state is read before the helper closes the dialog: after No, it must still
                // be shown and enabled.
                Assert.True(Export(form, f => { again(f); backInDialog = f.Visible && f.Enabled; }));
                Assert.True(backInDialog);
                Assert.Equal("Error: Soll die vorhandene Datei überschrieben werden\n" + target + "\n", boxes.Seen.Single().Replace('\\', '/'));
                Assert.Equal("alt", File.ReadAllText(target));
                boxes.Answer = DialogResult.Yes;
                Assert.True(Export(form, again));
                Assert.Contains("Comments=CAM Modell", File.ReadAllLines(target));

                // no rows checked: the export asks first, Cancel stops it
                Ui.Click(form, "qRibbonItemCheckClear");
                boxes.Seen.Clear();
                boxes.Answer = DialogResult.Cancel;
                // After Cancel, frmSave is never shown, so Export returns false.
                Assert.False(Export(form, f => { }));
                Assert.Equal(new[] { "CAM Modeller: Keine Maße für den Export ausgewählt" }, boxes.Seen);
            }
            Ui.Close(form);
        }
    }
}
