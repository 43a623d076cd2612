/*
 * Gives the host installers the tool's short name, display name, description, index, key and
 * required Solid Edge major version. The display name and description start as built-in
 * German-language texts and are replaced from the language file when it loads for the requested
 * culture. The NLS object is created lazily by GetLanguage or SetLanguage, and both go through
 * SetMyLanguage, which shows message boxes on language file errors.
 */
using VALRETIATool.VALRETIAToolInterfaces;
using System.Reflection;
using System.IO;
using System.Windows.Forms;

namespace SyvoVel
{
    public class VALRETIAToolInfo : IPBUToolInfo
    {
        //This class is for VALRETIA_Basics and CAD_Manager_SE to get information about the Tool
        private VALRETIA.Framework.Text.NLS m_Nls = null;
        private string m_culture = null;
        /// <summary>
        /// Kept as defaults when the language file cannot be read, or when a key lookup fails.
        /// </summary>
        private string m_ToolName = "CAM Modeller";
        private string m_ToolDescription = "Aus Maß Toleranzen ein Mindest-/Höchst-/Mittelmodell erzeugen";
        private ToolBase Base = new ToolBase();

    #region IPBUToolInfo Members

        /// <summary>
        /// Only the first call loads a language, always de-DE; later calls return the cached
        /// culture, even if it is an empty string.
        /// </summary>
        public string GetLanguage()
        {
            if (m_Nls == null)
            {
                m_Nls = new VALRETIA.Framework.Text.NLS();
                m_culture = SetMyLanguage("de-DE");
            }
            return m_culture;
        }
        /// <summary>
        /// Reloads on every call and replaces the cached culture with whatever SetMyLanguage
        /// returns.
        /// </summary>
        public void SetLanguage(string Language)
        {
            if (m_Nls == null)
            {
                m_Nls = new VALRETIA.Framework.Text.NLS();
            }
            m_culture = SetMyLanguage(Language);
           
        }
        
        public string GetToolShortName()
        {
		    return "CamMod";
        }

        public string GetToolName()
        {
            return m_ToolName;
        }

        public string GetToolDescription()
        {
	        return m_ToolDescription;

        }

        public int GetToolIndex()
        {
            return 5;	// alle freien IDs werden von der InstallVALRETIATools.exe zugewiesen 
        }

        public string GetToolKey()
        {
            return "{B3CA5138-A622-492d-B9E8-E15FEBFE5B96}";
        }

        public int GetToolSEVersion()
        {
            // Must agree with the major version VALRETIATool.InitializeTool requires of the running
            // application.
            return 107;	
        }
    #endregion	
		
        /// <summary>
        /// Returns the requested culture when it loads, de-DE when it fails but de-DE then loads,
        /// and an empty string when both fail. Tool name and description are read only when the
        /// first attempt succeeds, so after a fallback they keep their previous values.
        /// </summary>
        private string SetMyLanguage(string Culture)
        {
            int RC = 0;
            string LC = "";
            string MyAssemblyFile;
            Module[] MyAssemblyModule = Assembly.GetExecutingAssembly().GetModules();
            MyAssemblyFile = MyAssemblyModule[0].FullyQualifiedName;
            string MyAssemblyDirectory = Path.GetDirectoryName(MyAssemblyFile);

            LC = Culture;

            m_Nls.LangFilePath = "";                            // Pfad zum Sprachverzeichnis
            m_Nls.AppName = "CamMod";                       // evtl. Name der Anwendung
            m_Nls.LangFilePath = ToolBase.GetLanguageSource(MyAssemblyDirectory);
            m_Nls.Language = Culture;                       	// zu konvertierende Sprache
            // Taking the value back from m_Nls means a failed de-DE request returns whatever
            // m_Nls.Language then holds, since no second attempt is made.
            LC = m_Nls.Language;
            if (m_Nls.LastError != "")   // try with de-DE as default
            {
                MessageBox.Show("Language file error: " + m_Nls.LastError, "CAM Modeller", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                if (Culture != "de-DE")
                {
                    m_Nls.Language = "de-DE";
                    if (m_Nls.LastError != "")
                    {
                        MessageBox.Show("Language file error: " + m_Nls.LastError, "CAM Modeller", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        LC = "";
                    }
                    else
                    {
                        LC = "de-DE";
                    }
                }
            }
            else
            {	// read all tool strings
                m_ToolName = m_Nls.GetNLString("VALRETIATool.ToolName", ref RC);
                // A positive return code means the lookup failed, so the built-in text is restored
                // in place of whatever the lookup returned.
                if (RC > 0)
                {
                    m_ToolName = "CAM Modeller";
                }
                m_ToolDescription = m_Nls.GetNLString("VALRETIATool.ToolDesc", ref RC);
                if (RC > 0)
                {
                    m_ToolDescription = "Aus Maß Toleranzen ein Mindest-/Höchst-/Mittelmodell erzeugen";
                }
            }
            return LC;
        }

        /// <summary>
        /// Same code-to-message mapping as in VALRETIATool: any nonzero RC shows a message box and
        /// sets FoundError.
        /// </summary>
        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
	    {
        	string msg="";
        	if(RC!=0)
        	{
        		if(RC==1)
        			msg = "Key: " + Tip + " not found";
        		else if(RC==2)
        			msg = "Substitute error: " + Tip;
        		else if(RC==3)
        			msg = "Value error: " + Tip;
        		MessageBox.Show(msg, "CAM Modeller", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        		FoundError = true;
        	}
	    }
		
		}

}
