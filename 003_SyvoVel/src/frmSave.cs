/*
 * Export dialog for the CAM model: the user picks an output folder, a file-name suffix, an export
 * file type and a comment, and a label previews the resulting file name. Every control handler
 * writes its choice straight into userOptions.Config, so settings persist without a separate save
 * step. The caller must set SaveSEApp, userOptions, SaveDimListView and SaveStatusStrip before the
 * form loads, because Load and Export read them. On Export the dialog clears the fixed temporary
 * part file and any existing target, then hands both names and the options to
 * SaveDimListView.SetNewDimValuesToTradPart.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace SyvoVel
{
    public class frmSave : System.Windows.Forms.Form
    {
        internal SolidEdgeFramework_VALRETIA.Application SaveSEApp;
        internal clsDimListView SaveDimListView;
        internal CustomOptions userOptions = null;
        internal VALRETIA.Framework.Text.NLS SaveFormNLS = null;
        internal StatusStrip SaveStatusStrip;
        /// <summary>
        /// Active part document read on Load; its COM reference is released when the form closes.
        /// </summary>
        private SolidEdgePart_VALRETIA.PartDocument m_TradPartDocument;
        /// <summary>
        /// Name and folder of the active part; both stay empty when the active document cannot be
        /// read as a part.
        /// </summary>
        private string m_PartFileName;
        private string m_PartPath;
        internal GroupBox GroupBox1;
        internal TextBox tbxUserFileSuffix;
        internal RadioButton RadioButtonFreieDateikennung;
        internal RadioButton RadioButtonMix;
        internal RadioButton RadioButtonMittenmaß;
        internal RadioButton RadioButtonHöchstmaß;
        internal TextBox tbxOutPath;
        internal Button ButtonDurchsuchen;
        internal CheckBox chkSaveToSourcePath;
        internal RichTextBox rtbComment;
        internal Label lblComment;
        private ComboBox cboExportFileType;
        private Label lblFileType;
        private Button buttonSaveCAMPart;
        private Button buttonZurück;
        private RadioButton RadioButtonKeine;
        private GroupBox groupBox2;
        private Label lblResultFile;
        private RadioButton RadioButtonMindestmaß;

        public frmSave()
        {
            InitializeComponent();
        }

        private void frmSave_Load(object sender, System.EventArgs e)
        {
            string outFileName = "";

            tbxUserFileSuffix.Enabled = false;
            // An unknown stored suffix falls back to maximum and is written back into the
            // configuration.
            switch (userOptions.Config.SuffixIndex)
            {
                case CustomOptions.Configuration.FileSuffix.maximum:
                    RadioButtonHöchstmaß.Checked = true;
                    break;

                case CustomOptions.Configuration.FileSuffix.average:
                    RadioButtonMittenmaß.Checked = true;
                    break;

                case CustomOptions.Configuration.FileSuffix.minimum:
                    RadioButtonMindestmaß.Checked = true;
                    break;

                case CustomOptions.Configuration.FileSuffix.mixed:
                    RadioButtonMix.Checked = true;
                    break;

                case CustomOptions.Configuration.FileSuffix.custom:
                    RadioButtonFreieDateikennung.Checked = true;
                    tbxUserFileSuffix.Enabled = true;
                    break;

                case CustomOptions.Configuration.FileSuffix.none:
                    RadioButtonKeine.Checked = true;
                    break;

                default:
                    userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.maximum;
                    RadioButtonHöchstmaß.Checked = true;
                    break;
            }

            // --- Ermittlung des PfadenPfades
            try
            {
                // Reset first so that a failed cast or an absent document leaves empty strings
                // rather than values from an earlier load; the empty catch keeps the dialog usable
                // in that case.
                m_PartFileName = "";
                m_PartPath = "";
                m_TradPartDocument = (SolidEdgePart_VALRETIA.PartDocument)SaveSEApp.ActiveDocument;
                m_PartFileName = m_TradPartDocument.Name;
                m_PartPath = m_TradPartDocument.Path;
            }
            catch (Exception)
            {
            }

            rtbComment.Text = userOptions.Config.Comment;
            tbxUserFileSuffix.Text = userOptions.Config.Text;
            this.Text = "CAM Modell exportieren";
            this.Top = userOptions.Config.Top;
            this.Left = userOptions.Config.Left;

            // The combo position is cast to and from the FileType enum, so the item order in
            // InitializeComponent must follow the enum's numbering. The combo starts without a
            // selection, so this assignment raises SelectedIndexChanged, which enables or disables
            // the comment box and refreshes the preview.
            cboExportFileType.SelectedIndex = (int)userOptions.Config.FileExtension;

            // With CheckLocation set, the output folder is the part's own folder and cannot be
            // edited; otherwise the stored Location is shown and can be browsed.
            if (userOptions.Config.CheckLocation)
            {
                chkSaveToSourcePath.Checked = true;
                tbxOutPath.Enabled = false;
                tbxOutPath.Text = m_PartPath;
                ButtonDurchsuchen.Enabled = false;
            }
            else
            {
                chkSaveToSourcePath.Checked = false;
                tbxOutPath.Enabled = true;
                tbxOutPath.Text = userOptions.Config.Location;
                ButtonDurchsuchen.Enabled = true;
            }

            // Only the bare file name is shown in the preview; with no readable part the name
            // starts at "_CAM", for example "_CAM_Höchstmaß.par".
            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void frmSave_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
        {
            // Releases the part document's COM reference and drops the references the caller
            // handed in.
            ToolBase.ReleaseCOM(m_TradPartDocument);
            SaveSEApp = null;
            SaveDimListView = null;
            userOptions = null;
            SaveFormNLS = null;
            SaveStatusStrip = null;
            Aus();
        }

        private void buttonZurück_Click(object sender, System.EventArgs e)
        {
            this.Visible = true;
            Aus();
        }

        /// <summary>
        /// Hides the dialog during the export and shows it again on every exit path. The comment
        /// box's Enabled state is passed as the flag for writing the comment, which is true only
        /// for the par file type.
        /// </summary>
        private void buttonSaveAs_Click(object sender, System.EventArgs e)
        {
            string temp_FullName;
            string new_FileName = "";
            string new_FullName;

            this.Visible = false;
            // Lets the hidden dialog disappear from the screen before the export work starts.
            Application.DoEvents();

            // --- Name des temporären Dokument
            temp_FullName = BuildTempFileName(m_PartFileName, tbxOutPath.Text);

            // --- Name des neuen zu erzeugenden TR-Dokumentes
            new_FullName = BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref new_FileName);

            // --- Ist temporäres Dokument bereits vorhanden
            if (File.Exists(temp_FullName))
            {
                // A leftover temporary file is deleted first; if that fails, the export stops with
                // a message.
                try
                {
                    File.Delete(temp_FullName);
                }
                catch (System.Exception excep)
                {
                    MessageBox.Show("Datei kann nicht gelöscht werden\n" + temp_FullName + "\n" + excep.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    this.Visible = true;
                    return;
                }
            }

            // --- Existiert das neue TR-Dokument bereits
            if (File.Exists(new_FullName))
            {
                String Msg;
                DialogResult result;

                Msg = "Soll die vorhandene Datei überschrieben werden\n" + new_FullName + "\n";
                result = MessageBox.Show(Msg, "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                // Only an explicit Yes deletes the existing target; No, or a failed delete, ends
                // the export without writing anything.
                if (result == DialogResult.Yes)
                {
                    // --- Wenn "Ja", dann vorhandene Datei löschen
                    try
                    {
                        File.Delete(new_FullName);
                    }
                    catch (System.Exception exc)
                    {
                        MessageBox.Show("Datei kann nicht gelöscht werden\n" + new_FullName + "\n" + exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        this.Visible = true;
                        return;
                    }
                }
                else
                {
                    this.Visible = true;
                    return;
                }
            }
            // --- TR-Dokument erzeugen
            SaveDimListView.SetNewDimValuesToTradPart(SaveSEApp, m_TradPartDocument, SaveStatusStrip, temp_FullName, new_FullName, userOptions.Config.ResultDecimals, rtbComment.Enabled, rtbComment.Text);
            this.Visible = true;
        }

        private void ButtonDurchsuchen_Click(object sender, System.EventArgs e)
        {
            // Browsing starts at the root of drive C. OK stores the folder as the configured
            // Location, while Cancel puts the part's folder into the text box and leaves the
            // stored Location as it was.
            FolderBrowserDialog FolderBrowserV1 = new FolderBrowserDialog();
            FolderBrowserV1.Description = "Beschreibung";
            FolderBrowserV1.SelectedPath = "C:\\";

            DialogResult result = FolderBrowserV1.ShowDialog(this);

            if (result == DialogResult.OK)
            {
                tbxOutPath.Text = FolderBrowserV1.SelectedPath;
                userOptions.Config.Location = tbxOutPath.Text;
            }
            else
            {
                // --- Cancel
                tbxOutPath.Text = m_PartPath;
            }
            FolderBrowserV1.Dispose();
        }

        private void cboExportFileType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Every type except par disables the comment box, and that state later decides whether
            // a comment is passed to the export.
            int filetype = cboExportFileType.SelectedIndex;
            string outFileName = "";

            userOptions.Config.FileExtension = (CustomOptions.Configuration.FileType)filetype;
            switch (filetype)
            {
                case (int)CustomOptions.Configuration.FileType.par:       // SE - Teildokument
                    rtbComment.Enabled = true;
                    break;
                default:
                    rtbComment.Enabled = false;
                    break;
            }

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void tbxUserFileSuffix_Leave(object sender, System.EventArgs e)
        {
            string outFileName = "";

            // The custom suffix is stored only when the box loses focus, so the preview updates
            // after leaving it, not on each keystroke.
            userOptions.Config.Text = tbxUserFileSuffix.Text;

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void chkSaveToSourcePath_CheckedChanged(object sender, System.EventArgs e)
        {
            // Checking the box shows the part's folder and unchecking it restores the stored
            // Location; the stored Location itself is not changed here.
            userOptions.Config.CheckLocation = chkSaveToSourcePath.Checked;
            if (userOptions.Config.CheckLocation)
            {
                tbxOutPath.Text = m_PartPath;
                tbxOutPath.Enabled = false;
                ButtonDurchsuchen.Enabled = false;
            }
            else
            {
                tbxOutPath.Text = userOptions.Config.Location;
                tbxOutPath.Enabled = true;
                ButtonDurchsuchen.Enabled = true;
            }
        }

        /// <summary>
        /// Each suffix radio handler follows the same pattern: store the suffix choice, enable the
        /// free text box only for custom, and rebuild the preview.
        /// </summary>
        private void RadioButtonHöchstmaß_Click(object sender, System.EventArgs e)
        {
            string outFileName = "";

            userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.maximum;
            tbxUserFileSuffix.Enabled = false;

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void RadioButtonMittelmaß_Click(object sender, System.EventArgs e)
        {
            string outFileName = "";

            userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.average;
            tbxUserFileSuffix.Enabled = false;

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void RadioButtonKleinstmaß_Click(object sender, System.EventArgs e)
        {
            string outFileName = "";

            userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.minimum;
            tbxUserFileSuffix.Enabled = false;

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void RadioButtonMix_Click(object sender, System.EventArgs e)
        {
            string outFileName = "";

            userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.mixed;
            tbxUserFileSuffix.Enabled = false;

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        /// <summary>
        /// Only this choice enables the free text box, whose text then becomes the suffix.
        /// </summary>
        private void RadioButtonFreieDateikennung_Click(object sender, System.EventArgs e)
        {
            string outFileName = "";

            tbxUserFileSuffix.Enabled = true;
            userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.custom;

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void RadioButtonKeine_Click(object sender, System.EventArgs e)
        {
            string outFileName = "";

            userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.none;
            tbxUserFileSuffix.Enabled = false;

            BuildOutFileFullName(m_PartFileName, tbxOutPath.Text, ref outFileName);
            lblResultFile.Text = outFileName;
        }

        private void rtbComment_Leave(object sender, System.EventArgs e)
        {
            // The comment is stored when the box loses focus.
            userOptions.Config.Comment = rtbComment.Text;
        }

        /// <summary>
        /// Closes this dialog.
        /// </summary>
        private void Aus()
        {
            this.Close();
        }

        private string Zusatzinfo()
        {
            // The suffix is the radio button's displayed text, so relabelling a button changes the
            // file names. A custom suffix with an empty text box still yields "_", giving for
            // example "Welle_CAM_.par". An unknown value is reset to none, whereas Load falls back
            // to maximum.
            switch (userOptions.Config.SuffixIndex)
            {
                case CustomOptions.Configuration.FileSuffix.maximum:
                    return "_" + RadioButtonHöchstmaß.Text;

                case CustomOptions.Configuration.FileSuffix.average:
                    return "_" + RadioButtonMittenmaß.Text;

                case CustomOptions.Configuration.FileSuffix.minimum:
                    return "_" + RadioButtonMindestmaß.Text;

                case CustomOptions.Configuration.FileSuffix.mixed:
                    return "_" + RadioButtonMix.Text;

                case CustomOptions.Configuration.FileSuffix.custom:
                    return "_" + tbxUserFileSuffix.Text;

                case CustomOptions.Configuration.FileSuffix.none:
                    return "";

                default:
                    userOptions.Config.SuffixIndex = CustomOptions.Configuration.FileSuffix.none;
                    return "";
            }
        }

        private string BuildOutFileFullName(string OrigFileName, string FilePath, ref string FileName)
        {
            string suffixtext = Zusatzinfo();
            string extension;
            string[] tempArray = null;

            // Only the part before the first dot is kept, so "Welle.v2.par" becomes "Welle".
            tempArray = OrigFileName.Split('.');

            // Unknown file types fall back to par and are written back into the configuration.
            switch (userOptions.Config.FileExtension)
            {
                case CustomOptions.Configuration.FileType.par:      // SE - Teildokument
                    extension = ".par";
                    break;
                case CustomOptions.Configuration.FileType.x_t:      // Parasolid
                    extension = ".x_t";
                    break;
                case CustomOptions.Configuration.FileType.jt:
                    extension = ".jt";
                    break;
                case CustomOptions.Configuration.FileType.xgl:
                    extension = ".xgl";
                    break;
                case CustomOptions.Configuration.FileType.sat:
                    extension = ".sat";
                    break;
                case CustomOptions.Configuration.FileType.model:
                    extension = ".model";
                    break;
                case CustomOptions.Configuration.FileType.catpart:
                    extension = ".catpart";
                    break;
                case CustomOptions.Configuration.FileType.igs:
                    extension = ".igs";
                    break;
                case CustomOptions.Configuration.FileType.stp:
                    extension = ".stp";
                    break;
                case CustomOptions.Configuration.FileType.stl:
                    extension = ".stl";
                    break;
                case CustomOptions.Configuration.FileType.plmxml:
                    extension = ".plmxml";
                    break;
                default:
                    userOptions.Config.FileExtension = CustomOptions.Configuration.FileType.par;
                    extension = ".par";
                    break;
            }

            // Example: part "Welle.par", suffix maximum and type x_t give
            // "Welle_CAM_Höchstmaß.x_t"; the file name goes out through FileName and the
            // folder-joined path is returned.
            FileName = tempArray[0] + "_CAM" + suffixtext + extension;

            return FilePath + "\\" + FileName;
        }

        private string BuildTempFileName(string OrigFileName, string FilePath)
        {
            // The temporary name is fixed, so every export into the same folder reuses the same
            // CAM_Temp.par.
            string File = "CAM_Temp" + ".par";
            return FilePath + '\\' + File;
        }

        /// <summary>
        /// Designer layout that also wires the handlers above, for example the Mindestmaß button to
        /// RadioButtonKleinstmaß_Click and the Mittenmaß button to RadioButtonMittelmaß_Click.
        /// </summary>
        private void InitializeComponent()
        {
            GroupBox1 = new System.Windows.Forms.GroupBox();
            this.lblResultFile = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.RadioButtonHöchstmaß = new System.Windows.Forms.RadioButton();
            this.RadioButtonKeine = new System.Windows.Forms.RadioButton();
            this.RadioButtonFreieDateikennung = new System.Windows.Forms.RadioButton();
            this.tbxUserFileSuffix = new System.Windows.Forms.TextBox();
            this.RadioButtonMittenmaß = new System.Windows.Forms.RadioButton();
            this.RadioButtonMix = new System.Windows.Forms.RadioButton();
            this.RadioButtonMindestmaß = new System.Windows.Forms.RadioButton();
            this.tbxOutPath = new System.Windows.Forms.TextBox();
            this.ButtonDurchsuchen = new System.Windows.Forms.Button();
            this.chkSaveToSourcePath = new System.Windows.Forms.CheckBox();
            this.rtbComment = new System.Windows.Forms.RichTextBox();
            this.lblComment = new System.Windows.Forms.Label();
            this.cboExportFileType = new System.Windows.Forms.ComboBox();
            this.lblFileType = new System.Windows.Forms.Label();
            this.buttonSaveCAMPart = new System.Windows.Forms.Button();
            this.buttonZurück = new System.Windows.Forms.Button();
            GroupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // GroupBox1
            // 
            GroupBox1.Controls.Add(this.lblResultFile);
            GroupBox1.Controls.Add(this.groupBox2);
            GroupBox1.Controls.Add(this.tbxOutPath);
            GroupBox1.Controls.Add(this.ButtonDurchsuchen);
            GroupBox1.Controls.Add(this.chkSaveToSourcePath);
            GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            GroupBox1.Location = new System.Drawing.Point(6, 12);
            GroupBox1.Name = "GroupBox1";
            GroupBox1.Size = new System.Drawing.Size(424, 164);
            GroupBox1.TabIndex = 5;
            GroupBox1.TabStop = false;
            GroupBox1.Text = " Ausgabeordner";
            // 
            // lblResultFile
            // 
            this.lblResultFile.AutoSize = true;
            this.lblResultFile.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lblResultFile.Location = new System.Drawing.Point(3, 140);
            this.lblResultFile.Name = "lblResultFile";
            this.lblResultFile.Size = new System.Drawing.Size(37, 13);
            this.lblResultFile.TabIndex = 11;
            this.lblResultFile.Text = "Result";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.RadioButtonHöchstmaß);
            this.groupBox2.Controls.Add(this.RadioButtonKeine);
            this.groupBox2.Controls.Add(this.RadioButtonFreieDateikennung);
            this.groupBox2.Controls.Add(this.tbxUserFileSuffix);
            this.groupBox2.Controls.Add(this.RadioButtonMittenmaß);
            this.groupBox2.Controls.Add(this.RadioButtonMix);
            this.groupBox2.Controls.Add(this.RadioButtonMindestmaß);
            this.groupBox2.Location = new System.Drawing.Point(6, 68);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(415, 69);
            this.groupBox2.TabIndex = 10;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = " Dateikennung : ";
            // 
            // RadioButtonHöchstmaß
            // 
            this.RadioButtonHöchstmaß.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.RadioButtonHöchstmaß.Location = new System.Drawing.Point(16, 19);
            this.RadioButtonHöchstmaß.Name = "RadioButtonHöchstmaß";
            this.RadioButtonHöchstmaß.Size = new System.Drawing.Size(86, 24);
            this.RadioButtonHöchstmaß.TabIndex = 3;
            this.RadioButtonHöchstmaß.Text = "Höchstmaß";
            this.RadioButtonHöchstmaß.Click += new System.EventHandler(this.RadioButtonHöchstmaß_Click);
            // 
            // RadioButtonKeine
            // 
            this.RadioButtonKeine.AutoSize = true;
            this.RadioButtonKeine.Location = new System.Drawing.Point(252, 42);
            this.RadioButtonKeine.Name = "RadioButtonKeine";
            this.RadioButtonKeine.Size = new System.Drawing.Size(52, 17);
            this.RadioButtonKeine.TabIndex = 9;
            this.RadioButtonKeine.TabStop = true;
            this.RadioButtonKeine.Text = "Keine";
            this.RadioButtonKeine.UseVisualStyleBackColor = true;
            this.RadioButtonKeine.Click += new System.EventHandler(this.RadioButtonKeine_Click);
            // 
            // RadioButtonFreieDateikennung
            // 
            this.RadioButtonFreieDateikennung.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.RadioButtonFreieDateikennung.Location = new System.Drawing.Point(16, 39);
            this.RadioButtonFreieDateikennung.Name = "RadioButtonFreieDateikennung";
            this.RadioButtonFreieDateikennung.Size = new System.Drawing.Size(120, 24);
            this.RadioButtonFreieDateikennung.TabIndex = 7;
            this.RadioButtonFreieDateikennung.Text = "Freie Dateikennung";
            this.RadioButtonFreieDateikennung.Click += new System.EventHandler(this.RadioButtonFreieDateikennung_Click);
            // 
            // tbxUserFileSuffix
            // 
            this.tbxUserFileSuffix.Enabled = false;
            this.tbxUserFileSuffix.Location = new System.Drawing.Point(142, 41);
            this.tbxUserFileSuffix.Name = "tbxUserFileSuffix";
            this.tbxUserFileSuffix.Size = new System.Drawing.Size(104, 20);
            this.tbxUserFileSuffix.TabIndex = 8;
            this.tbxUserFileSuffix.Text = "TextBox2";
            this.tbxUserFileSuffix.Leave += new System.EventHandler(this.tbxUserFileSuffix_Leave);
            // 
            // RadioButtonMittenmaß
            // 
            this.RadioButtonMittenmaß.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.RadioButtonMittenmaß.Location = new System.Drawing.Point(142, 18);
            this.RadioButtonMittenmaß.Name = "RadioButtonMittenmaß";
            this.RadioButtonMittenmaß.Size = new System.Drawing.Size(104, 24);
            this.RadioButtonMittenmaß.TabIndex = 4;
            this.RadioButtonMittenmaß.Text = "Mittenmaß";
            this.RadioButtonMittenmaß.Click += new System.EventHandler(this.RadioButtonMittelmaß_Click);
            // 
            // RadioButtonMix
            // 
            this.RadioButtonMix.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.RadioButtonMix.Location = new System.Drawing.Point(345, 18);
            this.RadioButtonMix.Name = "RadioButtonMix";
            this.RadioButtonMix.Size = new System.Drawing.Size(63, 24);
            this.RadioButtonMix.TabIndex = 6;
            this.RadioButtonMix.Text = "Mix";
            this.RadioButtonMix.Click += new System.EventHandler(this.RadioButtonMix_Click);
            // 
            // RadioButtonMindestmaß
            // 
            this.RadioButtonMindestmaß.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.RadioButtonMindestmaß.Location = new System.Drawing.Point(250, 18);
            this.RadioButtonMindestmaß.Name = "RadioButtonMindestmaß";
            this.RadioButtonMindestmaß.Size = new System.Drawing.Size(89, 24);
            this.RadioButtonMindestmaß.TabIndex = 5;
            this.RadioButtonMindestmaß.Text = "Mindestmaß";
            this.RadioButtonMindestmaß.Click += new System.EventHandler(this.RadioButtonKleinstmaß_Click);
            // 
            // tbxOutPath
            // 
            this.tbxOutPath.Enabled = false;
            this.tbxOutPath.Location = new System.Drawing.Point(15, 42);
            this.tbxOutPath.Name = "tbxOutPath";
            this.tbxOutPath.Size = new System.Drawing.Size(364, 20);
            this.tbxOutPath.TabIndex = 0;
            this.tbxOutPath.Text = "TextBox1";
            // 
            // ButtonDurchsuchen
            // 
            this.ButtonDurchsuchen.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonDurchsuchen.Location = new System.Drawing.Point(385, 42);
            this.ButtonDurchsuchen.Name = "ButtonDurchsuchen";
            this.ButtonDurchsuchen.Size = new System.Drawing.Size(29, 23);
            this.ButtonDurchsuchen.TabIndex = 2;
            this.ButtonDurchsuchen.Text = ". . .";
            this.ButtonDurchsuchen.Click += new System.EventHandler(this.ButtonDurchsuchen_Click);
            // 
            // chkSaveToSourcePath
            // 
            this.chkSaveToSourcePath.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.chkSaveToSourcePath.Location = new System.Drawing.Point(15, 23);
            this.chkSaveToSourcePath.Name = "chkSaveToSourcePath";
            this.chkSaveToSourcePath.Size = new System.Drawing.Size(345, 16);
            this.chkSaveToSourcePath.TabIndex = 0;
            this.chkSaveToSourcePath.Text = "Ausgabeordner und Eingabeordner sind identisch";
            this.chkSaveToSourcePath.CheckedChanged += new System.EventHandler(this.chkSaveToSourcePath_CheckedChanged);
            // 
            // rtbComment
            // 
            this.rtbComment.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.rtbComment.Location = new System.Drawing.Point(90, 182);
            this.rtbComment.Name = "rtbComment";
            this.rtbComment.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
            this.rtbComment.Size = new System.Drawing.Size(340, 151);
            this.rtbComment.TabIndex = 7;
            this.rtbComment.TabStop = false;
            this.rtbComment.Text = "";
            this.rtbComment.Leave += new System.EventHandler(this.rtbComment_Leave);
            // 
            // lblComment
            // 
            this.lblComment.Location = new System.Drawing.Point(3, 185);
            this.lblComment.Name = "lblComment";
            this.lblComment.Size = new System.Drawing.Size(67, 16);
            this.lblComment.TabIndex = 6;
            this.lblComment.Text = "Kommentar :";
            // 
            // cboExportFileType
            // 
            this.cboExportFileType.FormattingEnabled = true;
            this.cboExportFileType.Items.AddRange(new object[] {
            "Part - Dokumente (*.par)",
            "Parasolid - Dokumente (*.x_t)",
            "JT - Dokumente (*.jt)",
            "XGL - Dokumente (*.xgl)",
            "ACIS - Dokumente (*.sat)",
            "Catia V 4 - Dokumente (*.model)",
            "Catia V 5 Part  - Dokumente (*.catpart)",
            "IGES - Dokumente (*.igs)",
            "STEP - Dokumente (*.stp)",
            "STL - Dokumente (*.stl)",
            "XML - Dokumente (*.plmxml)"});
            this.cboExportFileType.Location = new System.Drawing.Point(90, 341);
            this.cboExportFileType.Name = "cboExportFileType";
            this.cboExportFileType.Size = new System.Drawing.Size(202, 21);
            this.cboExportFileType.TabIndex = 8;
            this.cboExportFileType.SelectedIndexChanged += new System.EventHandler(this.cboExportFileType_SelectedIndexChanged);
            // 
            // lblFileType
            // 
            this.lblFileType.AutoSize = true;
            this.lblFileType.Location = new System.Drawing.Point(3, 341);
            this.lblFileType.Name = "lblFileType";
            this.lblFileType.Size = new System.Drawing.Size(50, 13);
            this.lblFileType.TabIndex = 9;
            this.lblFileType.Text = "File Typ :";
            // 
            // buttonSaveCAMPart
            // 
            this.buttonSaveCAMPart.Location = new System.Drawing.Point(298, 341);
            this.buttonSaveCAMPart.Name = "buttonSaveCAMPart";
            this.buttonSaveCAMPart.Size = new System.Drawing.Size(56, 23);
            this.buttonSaveCAMPart.TabIndex = 10;
            this.buttonSaveCAMPart.Text = "Export";
            this.buttonSaveCAMPart.UseVisualStyleBackColor = true;
            this.buttonSaveCAMPart.Click += new System.EventHandler(this.buttonSaveAs_Click);
            // 
            // buttonZurück
            // 
            this.buttonZurück.Location = new System.Drawing.Point(360, 341);
            this.buttonZurück.Name = "buttonZurück";
            this.buttonZurück.Size = new System.Drawing.Size(67, 23);
            this.buttonZurück.TabIndex = 12;
            this.buttonZurück.Text = "Zurück";
            this.buttonZurück.UseVisualStyleBackColor = true;
            this.buttonZurück.Click += new System.EventHandler(this.buttonZurück_Click);
            // 
            // frmSave
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(437, 369);
            this.Controls.Add(this.buttonZurück);
            this.Controls.Add(this.buttonSaveCAMPart);
            this.Controls.Add(this.lblFileType);
            this.Controls.Add(this.cboExportFileType);
            this.Controls.Add(this.rtbComment);
            this.Controls.Add(this.lblComment);
            this.Controls.Add(GroupBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmSave";
            this.ShowInTaskbar = false;
            this.Text = "frmSave";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.frmSave_Load);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmSave_FormClosed);
            GroupBox1.ResumeLayout(false);
            GroupBox1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
