// Stand-in for the command object of Solid Edge (SolidEdgeFramework.Command with its DISECommand
// interface and ISECommandEvents events) and the command's Mouse. Start raises Activate (a
// command already running ends first: it gets Terminate); setting Done to True raises Terminate
// once; Application.DoIdle raises Idle; RaiseDeactivate / RaiseActivate do what the user's
// switching away and back would do.
using System;
using SolidEdgeStandIn;

namespace SolidEdgeFramework_VALRETIA
{
    public delegate void ISECommandEvents_ActivateEventHandler();
    public delegate void ISECommandEvents_DeactivateEventHandler();
    public delegate void ISECommandEvents_TerminateEventHandler();
    public delegate void ISECommandEvents_IdleEventHandler(int lCount, ref bool pbMore);

    public interface ISECommandEvents_Event
    {
        event ISECommandEvents_ActivateEventHandler Activate;
        event ISECommandEvents_DeactivateEventHandler Deactivate;
        event ISECommandEvents_TerminateEventHandler Terminate;
        event ISECommandEvents_IdleEventHandler Idle;
    }

    public interface DISECommand
    {
        bool Done { get; set; }
        void Start();
        Mouse Mouse { get; }
    }

    public class Command : SEObject, DISECommand, ISECommandEvents_Event
    {
        private bool m_Done;
        private bool m_Started;
        private int m_IdleCount;
        private Mouse m_Mouse;

        internal Command(Application application, int cmdFlags) : base(application)
        {
            CommandFlags = cmdFlags;
        }

        public event ISECommandEvents_ActivateEventHandler Activate;
        public event ISECommandEvents_DeactivateEventHandler Deactivate;
        public event ISECommandEvents_TerminateEventHandler Terminate;
        public event ISECommandEvents_IdleEventHandler Idle;

        /// <summary>The flags given to CreateCommand.</summary>
        public int CommandFlags { get; private set; }

        /// <summary>Stand-in: True between Start and the end of the command.</summary>
        public bool IsRunning { get { return m_Started && !m_Done; } }

        public Mouse Mouse
        {
            get
            {
                if (m_Mouse == null) m_Mouse = new Mouse(App);
                return m_Mouse;
            }
        }

        public void Start()
        {
            if (m_Started) return;
            Command running = App.RunningCommand;
            if (running != null && running != this) running.Done = true;
            m_Started = true;
            App.RunningCommand = this;
            Activate?.Invoke();
        }

        /// <summary>Setting True ends the command: Terminate is raised once.</summary>
        public bool Done
        {
            get { return m_Done; }
            set
            {
                if (!value || m_Done) { m_Done = m_Done || value; return; }
                m_Done = true;
                if (App.RunningCommand == this) App.RunningCommand = null;
                if (m_Started) Terminate?.Invoke();
            }
        }

        /// <summary>Stand-in: the user leaves the command (another window gets the focus).</summary>
        public void RaiseDeactivate()
        {
            if (IsRunning) Deactivate?.Invoke();
        }

        /// <summary>Stand-in: the user comes back to the command.</summary>
        public void RaiseActivate()
        {
            if (IsRunning) Activate?.Invoke();
        }

        internal void RaiseIdle()
        {
            if (!IsRunning) return;
            bool more = false;
            Idle?.Invoke(++m_IdleCount, ref more);
        }
    }

    /// <summary>The mouse of a command (settings only; the stand-in has no graphic window).</summary>
    public class Mouse : SEObject
    {
        internal Mouse(Application application) : base(application) { }

        public int ScaleMode { get; set; }
        public bool EnabledMove { get; set; }
        public bool EnabledDrag { get; set; }
        public int LocateMode { get; set; }
        public int WindowTypes { get; set; }
    }
}
