using System.Windows.Forms;

namespace SyvoVel
{
    /// <summary>
    /// ListView ohne Flackern: gezeichnet wird doppelt gepuffert, das Löschen des Hintergrunds
    /// (WM_ERASEBKGND) entfällt.
    /// </summary>
    internal class ListViewNF : ListView
    {
        public ListViewNF()
        {
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.EnableNotifyMessage, true);
        }

        protected override void OnNotifyMessage(Message m)
        {
            // WM_ERASEBKGND herausfiltern
            if (m.Msg != 0x14)
            {
                base.OnNotifyMessage(m);
            }
        }
    }
}
