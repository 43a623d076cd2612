/*
 * Ties a host command object to the tool's main form. StartCommand needs SEApplication set first;
 * it creates the command, subscribes to its Activate, Deactivate and Terminate events and starts
 * it. Activate builds frmMain on first use and hands it the application, the command and m_NLS.
 * Deactivate hides the form, and Terminate closes, clears and disposes it so the next activation
 * builds a fresh one. TerminateCommand ends the command from outside and releases its COM
 * reference.
 */
using System;
using SolidEdgeFramework_VALRETIA;

namespace SyvoVel
{
    internal class ToolCommands
    {
        // --- Private Daten
        private int m_CommandID = -1;
        internal Application m_SEAppl = null;
        private Command m_SECommand = null;
        private SolidEdgeFramework_VALRETIA.ISECommandEvents_Event m_CommandEvents;
        internal VALRETIA.Framework.Text.NLS m_NLS;
        private frmMain m_Form;

        // ---  Eigenschaften

        public Application SEApplication
        {
            get
            {
                return m_SEAppl;
            }
            set
            {
                m_SEAppl = value;
            }
        }

        // --- Ein Kommando wird gestartet
        public void StartCommand(int CmdID)
        {
            // Without an application no command is created and the stored ID is reset to -1.
            if (m_SEAppl == null)
            {
                m_CommandID = -1;
                return;
            }
            m_CommandID = CmdID;

            // Kommando erzeugen und seine Ereignisse mit den Cmd_-Methoden verbinden
            m_SECommand = m_SEAppl.CreateCommand(2);
            // The command object also implements the event interface; this cast is what makes its
            // events reachable.
            m_CommandEvents = (SolidEdgeFramework_VALRETIA.ISECommandEvents_Event)m_SECommand;
            m_CommandEvents.Activate += Cmd_Activate;
            m_CommandEvents.Deactivate += Cmd_Deactivate;
            m_CommandEvents.Terminate += Cmd_Terminate;

            m_SECommand.Start();
        }

        // --- Ein Kommando wird beendet
		public void TerminateCommand()
		{
            if(m_SECommand != null)
            {
                m_SECommand.Done = true;
            }
            
            // ReleaseCOM skips null, so this line is harmless when StartCommand never created a
            // command.
            ToolBase.ReleaseCOM(m_SECommand);
		}

        public void FormToTop(bool Hide)
        {
            // Only a floating form is moved; switching TopMost on and straight off raises it above
            // other windows without leaving it pinned on top.
            if ((m_Form != null) && m_Form.MyUserOptions.Config.FormFloating)
            {
                if (Hide)
                {
                    m_Form.Hide();
                }
                else
                {
                    m_Form.Show();
                    m_Form.TopMost = true;
                    m_Form.TopMost = false;
                }
            }
        }

        private void Cmd_Activate()
        {
            try
            {             
                // The form is created once and kept across activations, while the references below
                // are copied again on every activation.
                if (m_Form == null)
                {
                    m_Form = new frmMain();
                }
              
                // --- Alle Variablen kopieren
                m_Form.MainSECommand = m_SECommand;
                m_Form.MainSEAppl = m_SEAppl;
                m_Form.MainNLS = m_NLS;

                m_Form.Show();
            }
            catch (Exception ex)
            {
                // Exceptions are caught here so they surface as a message instead of leaving the
                // event handler.
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

        private void Cmd_Deactivate()
        {
            m_Form.Hide();
        }

        private void Cmd_Terminate()
        {
            // Closing comes before the references are cleared and the form disposed; m_Form is
            // then set to null so Cmd_Activate creates a new form next time.
            m_Form.Close();
            m_Form.MainNLS = null;
            m_Form.MainSECommand = null;
            m_Form.MainSEAppl = null;

            m_Form.Dispose();
            m_Form = null;
        }
    }
}
