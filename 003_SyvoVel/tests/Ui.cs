using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SyvoVel.Tests
{
    /// <summary>
    /// Does the host's part for the tests (stand-in application with a part, the tool started as
    /// the host starts it) and works the windows: message boxes are answered by a timer, never
    /// waited on.
    /// </summary>
    internal static class Ui
    {
        internal static readonly string BinDir = Path.GetDirectoryName(typeof(Ui).Assembly.Location);

        /// <summary>A fresh copy of data/Welle.par in its own folder; the fits table is set.</summary>
        internal static string CopyPart()
        {
            Environment.SetEnvironmentVariable("VALRETIA_SE_FITSFILE", Path.Combine(BinDir, "data", "SEClasses.txt"));
            string dir = Path.Combine(Path.GetTempPath(), "cammod-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string part = Path.Combine(dir, "Welle.par");
            File.Copy(Path.Combine(BinDir, "data", "Welle.par"), part);
            return part;
        }

        /// <summary>Removes the stored user options, so the defaults of Configuration apply.</summary>
        internal static void ResetOptions()
        {
            foreach (frmMain left in System.Windows.Forms.Application.OpenForms.OfType<frmMain>().ToList()) left.Close();
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\" + ToolBase.RegistryPath(), false);
        }

        internal static SolidEdgeFramework_VALRETIA.Application NewApp(string partFile)
        {
            var app = new SolidEdgeFramework_VALRETIA.Application();
            if (partFile != null) app.Documents.Open(partFile);
            return app;
        }

        /// <summary>InitializeTool and StartCommand(0) as the host calls them; returns frmMain.</summary>
        internal static frmMain Start(SolidEdgeFramework_VALRETIA.Application app, out VALRETIATool tool)
        {
            // a window a failed test left open is closed first
            foreach (frmMain left in System.Windows.Forms.Application.OpenForms.OfType<frmMain>().ToList()) left.Close();
            tool = new VALRETIATool();
            object a = app;
            Assert.True(tool.InitializeTool("de-DE", ref a));
            object doc = app.ActiveDocument;
            tool.StartCommand(0, ref doc);
            Pump();
            return System.Windows.Forms.Application.OpenForms.OfType<frmMain>().Single();
        }

        /// <summary>Closes frmMain as the user does and checks it is gone.</summary>
        internal static void Close(frmMain form)
        {
            form.Close();
            Pump();
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType<frmMain>());
        }

        internal static void Pump()
        {
            for (int i = 0; i < 5; i++) System.Windows.Forms.Application.DoEvents();
        }

        internal static T Get<T>(object owner, string field)
        {
            return (T)owner.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(owner);
        }

        internal static void Invoke(object owner, string method, params object[] args)
        {
            owner.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(owner, args);
        }

        /// <summary>Clicks a ribbon item of frmMain (raises ItemActivated).</summary>
        internal static void Click(frmMain form, string item)
        {
            // the item's ribbon page comes to the front first, as the user's click needs it
            Control ribbonItem = Get<Qios.DevSuite.Components.Ribbon.QRibbonItem>(form, item);
            Control page = ribbonItem;
            while (!(page is TabPage)) page = page.Parent;
            ((TabControl)page.Parent).SelectedTab = (TabPage)page;
            Pump();
            ((Button)ribbonItem).PerformClick();
            Pump();
        }

        /// <summary>The list rows: name (column 1) and the whole row's texts.</summary>
        internal static Dictionary<string, ListViewItem> Rows(frmMain form)
        {
            return Get<ListView>(form, "listViewNF1").Items.Cast<ListViewItem>().ToDictionary(i => i.SubItems[1].Text);
        }

        internal static string[] Checked(frmMain form)
        {
            return Rows(form).Values.Where(i => i.Checked).Select(i => i.SubItems[1].Text).OrderBy(s => s).ToArray();
        }
    }

    /// <summary>
    /// Answers every message box that opens while it lives (a WinForms timer on the test's thread)
    /// and records caption and text.
    /// </summary>
    internal sealed class MessageBoxes : IDisposable
    {
        private readonly Timer m_Timer = new Timer { Interval = 50 };
        internal readonly List<string> Seen = new List<string>();
        internal DialogResult Answer;

        internal MessageBoxes(DialogResult answer)
        {
            Answer = answer;
            m_Timer.Tick += (s, e) =>
            {
                foreach (Form f in System.Windows.Forms.Application.OpenForms.Cast<Form>().ToList())
                {
                    if (f.GetType().Name != "MessageBoxForm" || !f.Visible) continue;
                    FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    Seen.Add(f.Text + ": " + (text == null ? "" : text.GetValue(f)));
                    f.DialogResult = Answer;
                }
            };
            m_Timer.Start();
        }

        public void Dispose()
        {
            m_Timer.Stop();
            m_Timer.Dispose();
        }
    }

    /// <summary>Runs an action once, as soon as a window of type T is shown (e.g. a modal dialog).</summary>
    internal sealed class WhenShown<T> : IDisposable where T : Form
    {
        private readonly Timer m_Timer = new Timer { Interval = 50 };
        internal bool Done;

        internal WhenShown(Action<T> action)
        {
            m_Timer.Tick += (s, e) =>
            {
                T form = System.Windows.Forms.Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                if (form == null) return;
                m_Timer.Stop();
                Done = true;
                action(form);
            };
            m_Timer.Start();
        }

        public void Dispose()
        {
            m_Timer.Stop();
            m_Timer.Dispose();
        }
    }
}
