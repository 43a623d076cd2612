// Stand-in for the Solid Edge application object (SolidEdgeFramework.Application): holds the open
// documents in memory, the window figures the tools read, the status bar text, the global
// parameters (from environment settings) and the running command.
using System;
using System.IO;
using SolidEdgeStandIn;

namespace SolidEdgeFramework_VALRETIA
{
    public class Application : SEObject
    {
        /// <summary>Setting: the folder of the standard files (igStandardFilesDirectory).</summary>
        public const string StdFilesSetting = "VALRETIA_SE_STDFILES";
        /// <summary>Setting: the fits table file (seGlobalStringSystemClasses).</summary>
        public const string FitsFileSetting = "VALRETIA_SE_FITSFILE";
        /// <summary>Setting: the version the application reports, e.g. "107.0.8.0" or "107".</summary>
        public const string VersionSetting = "VALRETIA_SE_APPVERSION";
        /// <summary>File name of the fits table in the standard files folder when VALRETIA_SE_FITSFILE is not set.</summary>
        public const string DefaultFitsFileName = "SEClasses.txt";

        private readonly Documents m_Documents;
        private object m_ActiveDocument;

        public Application() : base(null)
        {
            App = this;
            m_Documents = new Documents(this);
            string v = Environment.GetEnvironmentVariable(VersionSetting);
            if (string.IsNullOrEmpty(v)) v = "107.0.0.0";
            else if (!v.Contains(".")) v = v + ".0.0.0";
            Version = v;
        }

        public string Name { get { return "Solid Edge"; } }
        public string Caption { get; set; } = "Solid Edge";

        /// <summary>Version "major.minor.pack.build"; the stand-in lets a caller set it.</summary>
        public string Version { get; set; }

        /// <summary>The stand-in has no window: 0.</summary>
        public int hWnd { get { return 0; } }
        public int Left { get; set; } = 0;
        public int Top { get; set; } = 0;
        public int Width { get; set; } = 1024;
        public int Height { get; set; } = 768;
        /// <summary>0 normal, 1 minimised, 2 maximised.</summary>
        public int WindowState { get; set; } = 0;
        public bool Visible { get; set; } = true;
        public bool Interactive { get; set; } = true;
        public bool DisplayAlerts { get; set; } = true;
        public string StatusBar { get; set; } = "";
        public bool ScreenUpdating { get; set; } = true;

        public Documents Documents { get { return m_Documents; } }

        /// <summary>Stand-in: the command between Start and its end, Nothing without one.</summary>
        public Command RunningCommand { get; internal set; }

        /// <summary>The active document (PartDocument or DraftDocument), Nothing without one.</summary>
        public object ActiveDocument
        {
            get
            {
                if (m_ActiveDocument == null) throw new System.Runtime.InteropServices.COMException("No active document.", unchecked((int)0x80004005));
                return m_ActiveDocument;
            }
        }

        internal object ActiveDocumentOrNull
        {
            get { return m_ActiveDocument; }
            set { m_ActiveDocument = value; }
        }

        public DocumentTypeConstants ActiveDocumentType
        {
            get
            {
                SolidEdgeDocument doc = m_ActiveDocument as SolidEdgeDocument;
                return doc == null ? DocumentTypeConstants.igUnknownDocument : doc.Type;
            }
        }

        /// <summary>Runs the idle processing: the running command gets its Idle event.</summary>
        public void DoIdle()
        {
            Command cmd = RunningCommand;
            if (cmd != null) cmd.RaiseIdle();
        }

        public void GetGlobalParameter(ApplicationGlobalConstants Parameter, ref object Value)
        {
            string std = Environment.GetEnvironmentVariable(StdFilesSetting) ?? "";
            switch (Parameter)
            {
                case ApplicationGlobalConstants.igStandardFilesDirectory:
                    Value = std;
                    break;
                case ApplicationGlobalConstants.seGlobalStringSystemClasses:
                    string fits = Environment.GetEnvironmentVariable(FitsFileSetting);
                    if (string.IsNullOrEmpty(fits)) fits = std == "" ? "" : Path.Combine(std, DefaultFitsFileName);
                    Value = fits;
                    break;
                default:
                    throw new ArgumentException("Unknown global parameter.", "Parameter");
            }
        }

        public void SetOLERequestPendingTimeout(int Timeout) { }
        public void SetOLEServerBusyTimeout(int Timeout) { }

        /// <summary>Creates a command; Start raises its Activate event.</summary>
        public Command CreateCommand(int CmdFlags)
        {
            return new Command(this, CmdFlags);
        }

        /// <summary>Stand-in: makes an open document the active one.</summary>
        public void Activate(SolidEdgeDocument Document)
        {
            m_ActiveDocument = Document;
        }

        public void Quit()
        {
            Command cmd = RunningCommand;
            if (cmd != null) cmd.Done = true;
            while (m_Documents.Count > 0) ((SolidEdgeDocument)m_Documents.Item(1)).Close(false);
        }
    }

    /// <summary>The open documents of the application (1-based).</summary>
    public class Documents : SEObject, System.Collections.IEnumerable
    {
        internal readonly System.Collections.Generic.List<SolidEdgeDocument> List = new System.Collections.Generic.List<SolidEdgeDocument>();

        internal Documents(Application application) : base(application) { }

        public int Count { get { return List.Count; } }

        public object Item(object Index)
        {
            if (Index is string name)
            {
                foreach (SolidEdgeDocument d in List)
                    if (string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(d.FullName, name, StringComparison.OrdinalIgnoreCase)) return d;
                throw new ArgumentException("No document " + name, "Index");
            }
            return List[Convert.ToInt32(Index) - 1];
        }

        /// <summary>Loads a document file (format: see DocumentFile) and makes it the active document; an open one is only activated.</summary>
        public object Open(string Filename)
        {
            string full = System.IO.Path.GetFullPath(Filename);
            SolidEdgeDocument doc = List.Find(d => string.Equals(d.FullName, full, StringComparison.OrdinalIgnoreCase));
            if (doc != null)
            {
                App.ActiveDocumentOrNull = doc;
                return doc;
            }
            doc = DocumentFile.Load(App, Filename);
            List.Add(doc);
            App.ActiveDocumentOrNull = doc;
            return doc;
        }

        /// <summary>Creates a new empty document of the given kind ("Part" or "Draft") and makes it active.</summary>
        public object Add(string ProgID)
        {
            SolidEdgeDocument doc = DocumentFile.Create(App, ProgID != null && ProgID.IndexOf("Draft", StringComparison.OrdinalIgnoreCase) >= 0 ? DocumentTypeConstants.igDraftDocument : DocumentTypeConstants.igPartDocument);
            List.Add(doc);
            App.ActiveDocumentOrNull = doc;
            return doc;
        }

        public void Close()
        {
            while (List.Count > 0) List[0].Close(false);
        }

        public System.Collections.IEnumerator GetEnumerator() { return List.ToArray().GetEnumerator(); }
    }
}
