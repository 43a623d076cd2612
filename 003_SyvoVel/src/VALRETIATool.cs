/*
 * Implements the IPBUTool plugin interface through which Solid Edge hosts the CAM Modeller
 * command. InitializeTool stores the application reference, checks that the application's major
 * version is 107 and loads the language file. It also fills one-element arrays with the command
 * text, description, group, icon and style, and records that command 0 is offered in two
 * environments. The host then reads these through the Get methods, and StartCommand hands the
 * application and translations to a ToolCommands object that is created on first use and kept.
 * TerminateTool drops every reference, after which the getters no longer return the stored data.
 */
using System;
using VALRETIATool.VALRETIAToolInterfaces;
using System.Reflection;
using System.IO;
using System.Windows.Forms;
using SolidEdgeFramework_VALRETIA;

namespace SyvoVel
{
    public class VALRETIATool : IPBUTool
    {
        private const int MY_TOOL_COMMAND_COUNT = 1;	// Anzahl von Kommandos, die das plugin hat

        private bool m_CommmandsUnlocked = false;  // enables/disables the commands

        private ToolCommands m_MyCommand;  // enthält die ausführenden Funktionen
        
        private VALRETIA.Framework.Text.NLS m_Nls = null; // enthält die Übersetzungen

        private string m_culture = null;   // enthält Sprache zur Übersetzung

        private SolidEdgeFramework_VALRETIA.Application m_SEApplication; // enthält die Referenz auf die SE Instanz

    #region IPBUTool Members
        /// <summary>
        /// Returns true only if every language string was read without error and the commands are
        /// unlocked. Commands are unlocked when the host's major version matches, or when no
        /// application object was passed.
        /// </summary>
        public bool InitializeTool(string Language, ref object SEAppl)
        {
            bool RetValue = false;
            int RC = 0;
            RetValue = false;

            m_SEApplication = (SolidEdgeFramework_VALRETIA.Application)SEAppl;
            try
            {
                m_SEApplication = (SolidEdgeFramework_VALRETIA.Application)SEAppl;
                // Sets both OLE timeouts to 60000 ms (60 s); failures are ignored so
                // initialization goes on.
                m_SEApplication.SetOLERequestPendingTimeout(60000);
                m_SEApplication.SetOLEServerBusyTimeout(60000);
            }
            catch (Exception){ }

            // With no application object there is nothing to check a version against, so the
            // commands are left unlocked.
            if (m_SEApplication == null)
            {
                m_CommmandsUnlocked = true;
            }// für Lizenzierung !!!
            else
            {
                m_CommmandsUnlocked = CheckSEVersion(m_SEApplication, 107);
            }
            
            if (m_Nls == null)
            {
                m_Nls = new VALRETIA.Framework.Text.NLS();
            }

            // An empty language name falls back to de-DE before the language file is loaded.
            if (Language == "")
            {
                m_culture = "de-DE";
            }
            else
            {
                m_culture = Language;
            }

            // An empty result means no usable language file, which counts as an error for the
            // return value.
            if (SetMyLanguage(m_culture) == "")
            {   // m_culture == "" wenn kein Sprachfile vorhanden
                RetValue = true;
            }

            // strings für jeden Command holen
            m_CommandTexts[0] = m_Nls.GetNLString("Cmd1.CmdText", ref RC);
            // RC is reused by every lookup, so each one is checked right after its call; any
            // nonzero code shows a message and marks the result as failed.
            ShowLangFileError(RC, "Cmd1.CmdText", ref RetValue);

            m_CommandDescriptions[0] = m_Nls.GetNLString("Cmd1.CmdDesc", ref RC);
            ShowLangFileError(RC, "Cmd1.CmdDesc", ref RetValue);

            m_CommandGroups[0] = m_Nls.GetNLString("Cmd1.CmdGroup", ref RC);
            ShowLangFileError(RC, "Cmd1.CmdGroup", ref RetValue);

            m_CommandIcons[0] = m_Nls.GetNLString("Cmd1.CmdIcon", ref RC);
            ShowLangFileError(RC, "Cmd1.CmdIcon", ref RetValue);

            m_CommandStyles[0] = m_Nls.GetNLInt("Cmd1.CmdStyle", ref RC);
            ShowLangFileError(RC, "Cmd1.CmdStyle", ref RetValue);

            // The category ids are stored in lower case because GetEnvironmentCommands lowers its
            // argument before comparing.
            m_Environments[0].EnvCatid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower();
            m_Environments[0].CommandIdxs = new System.Collections.ObjectModel.Collection<int>();
            m_Environments[0].CommandIdxs.Add(0);

            m_Environments[1].EnvCatid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower();
            m_Environments[1].CommandIdxs = new System.Collections.ObjectModel.Collection<int>();
            m_Environments[1].CommandIdxs.Add(0);

            return (!RetValue & m_CommmandsUnlocked); // false, wenn ein Sprachfehler auftrat oder die SE Version nicht passt
        }

        /// <summary>
        /// Clears all stored data. Afterwards GetCommandCount returns 0 and GetEnvironmentCommands
        /// cannot run until InitializeTool is called again.
        /// </summary>
        public bool TerminateTool()
        {
	        m_CommandTexts = null;
	        m_CommandDescriptions = null;
	        m_CommandGroups = null;
	        m_CommandIcons = null;
	        m_CommandStyles = null;
	        for (int i = 0; i < m_Environments.Length - 1; i++)
	        {
	            m_Environments[i].CommandIdxs = null;
	        }
	        m_Environments = null;
	        m_Nls = null;
	        m_SEApplication = null;
	        m_MyCommand = null;
	        return true;
        }

        public int GetCommandCount()
        {
	        if (m_CommandTexts != null)
	        {
	            return m_CommandTexts.Length;
	        }
	        return 0;
        }

        /// <summary>
        /// i must be below MY_TOOL_COMMAND_COUNT, which is 1, so only index 0 is valid; the same
        /// holds for the other per-command getters.
        /// </summary>
        public string GetCommandText(Int16 i)
        {
	        return m_CommandTexts[i];
        }

        public string GetCommandDescription(Int16 i)
        {
	        return m_CommandDescriptions[i];
        }

        public string GetCommandGroup(Int16 i)
        {
	        return m_CommandGroups[i];
        }

        public string GetCommandIconFile(Int16 i)
        {
	        return m_CommandIcons[i];
        }

        public int GetCommandStyle(Int16 i)
        {
	        return m_CommandStyles[i];
        }

        /// <summary>
        /// Does nothing while the commands are locked or when CmdIndex is not below the command
        /// count; a null document only shows a warning.
        /// </summary>
        public void StartCommand(Int16 CmdIndex, ref object SEDocument)
        {
            if (m_CommmandsUnlocked)
            // command code
            if (CmdIndex < MY_TOOL_COMMAND_COUNT)
            {
                if (SEDocument == null)
                {
                    System.Windows.Forms.MessageBox.Show("Keine Referenz auf SE Dokument", "CAM Modeller", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }

                // One ToolCommands instance is kept across starts, but its application and NLS
                // references are set again on every start so they match the current tool state.
                if (m_MyCommand == null)
                {
                    m_MyCommand = new ToolCommands();
                }
                m_MyCommand.SEApplication = this.m_SEApplication;
                m_MyCommand.m_NLS = this.m_Nls;

                m_MyCommand.StartCommand(CmdIndex);
            }
        }

        /// <summary>
        /// Each UI refresh tells the command whether to keep its form on top: true when the
        /// application's WindowState is 1, otherwise false. It always reports the command as
        /// visible and enabled.
        /// </summary>
        public int GetUpdatedUICommand(Int16 i)
        {
            if (m_MyCommand != null)
            {
                if (m_SEApplication != null && m_SEApplication.WindowState == 1)
                {
                    m_MyCommand.FormToTop(true);
                }
                else
                {
                    m_MyCommand.FormToTop(false);
                }
                
            }
            return 1;  // 0=Command visible and disabled, 1=Command visible and enabled, 2=Command invisible (SE)
        }

        /// <summary>
        /// Matches case-insensitively by lowering EnvCatid; an unknown id returns null, not an
        /// empty collection.
        /// </summary>
        public System.Collections.ObjectModel.Collection<int> GetEnvironmentCommands(string EnvCatid)
        {
	        System.Collections.ObjectModel.Collection <int>RetCommands = null;
	
	        for (int i = 0; i < m_Environments.Length; i++)
	        {
	            if (EnvCatid.ToLower() == m_Environments[i].EnvCatid)
	            {
	                RetCommands = m_Environments[i].CommandIdxs;
	                break;
	            }
	        }
	
	        return RetCommands;
        }

    #endregion
		
        /// <summary>
        /// Compares only the part of Application.Version before the first dot with TestVersion,
        /// e.g. text beginning "107." passes for 107. A TestVersion of 0 or a null application
        /// returns false, and a non-numeric leading part makes int.Parse throw to the caller.
        /// </summary>
        private bool CheckSEVersion(SolidEdgeFramework_VALRETIA.Application Application, int TestVersion)
	    {
	        string[] SEVersion;
	
	        if (TestVersion == 0)
            {
                return false;
            }
	        else if (Application == null)
            {
                return false;
            }
            else
	        {
	            string Vtmp = Application.Version;
	            char[] sep = { '.' };
	            SEVersion = Vtmp.Split(sep);
	            return (int.Parse(SEVersion[0]) == TestVersion);
	        }
	    }
		
        /// <summary>
        /// Pairs one environment category id with the indexes of the commands shown in it.
        /// </summary>
        private struct strucEnvCommands // enthält die int der vom tool unterstützten Umgebungen und die dazugehörigen 
        {
            internal string EnvCatid;
            internal System.Collections.ObjectModel.Collection<int> CommandIdxs;
        }
        /// <summary>
        /// Every per-command array has MY_TOOL_COMMAND_COUNT slots, so GetCommandCount reports that
        /// count until termination.
        /// </summary>
        private string[] m_CommandTexts = new string[MY_TOOL_COMMAND_COUNT];
        private string[] m_CommandDescriptions = new string[MY_TOOL_COMMAND_COUNT];
        private string[] m_CommandGroups = new string[MY_TOOL_COMMAND_COUNT];
        private string[] m_CommandIcons = new string[MY_TOOL_COMMAND_COUNT];
        private int[] m_CommandStyles = new int[MY_TOOL_COMMAND_COUNT];
        private strucEnvCommands[] m_Environments = new strucEnvCommands[2];  // this Ex supports 2 environment
        
        /// <summary>
        /// Unlike the one in VALRETIAToolInfo, this shows no message box. It returns whatever
        /// m_Nls.Language holds after the de-DE fallback.
        /// </summary>
        private string SetMyLanguage(string Culture)
        {
            string MyAssemblyFile;
            // The language files are found relative to the folder holding this assembly's first
            // module.
            Module[] MyAssemblyModule = Assembly.GetExecutingAssembly().GetModules();
            MyAssemblyFile = MyAssemblyModule[0].FullyQualifiedName;
            string MyAssemblyDirectory = Path.GetDirectoryName(MyAssemblyFile);

            m_Nls.LangFilePath = "";                            // Pfad zum Sprachverzeichnis
            m_Nls.AppName = "CamMod";                       // evtl. Name der Anwendung
            m_Nls.LangFilePath = ToolBase.GetLanguageSource(MyAssemblyDirectory);
            m_Nls.Language = Culture;                       	// zu konvertierende Sprache
            if (m_Nls.LastError != "")   							// try with de-DE default
            {
                m_Nls.Language = "de-DE";
            }
            return m_Nls.Language;
        }

        /// <summary>
        /// Codes 1, 2 and 3 get their own message; any other nonzero code shows an empty message
        /// but still marks the error.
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
