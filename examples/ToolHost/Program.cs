// Example host: does the host program's part for one tool. It creates the Solid Edge stand-in with
// the document file active, reads the tool's IPBUToolInfo, initialises its IPBUTool (version 1:
// InitializeToolEx with the preference folder), prints what comes back, starts one command and runs
// the message loop until the command has ended and no window of the tool is open; then TerminateTool.
//   mono ToolHost.exe <tool.dll> <document file | -> <command index> [language] [preference folder]
// Settings: VALRETIA_TOOLHOST_TIMEOUT=<seconds>: from then on the tool's windows and message boxes
// are closed and the command is ended (for unattended runs); VALRETIA_TOOLHOST_SAVEAS=<file> writes the active document there at the end.
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using V0 = VALRETIATool.VALRETIAToolInterfaces;
using V1 = VALRETIATool.VALRETIAToolInterfaces1;
using SE = SolidEdgeFramework_VALRETIA;

namespace ToolHost
{
    internal static class Program
    {
        // Environment ids of Solid Edge: part, synchronous part, draft.
        private static readonly string[] Environments =
            { "{26618396-09D6-11d1-BA07-080036230602}", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}", "{08244193-B78D-11d2-9216-00C04F79BE98}" };

        [STAThread]
        private static int Main(string[] args)
        {
            // Solid Edge is no .NET program, so its tools see no entry assembly (VB's My.Application.Info
            // then names the tool's own folder). The tool runs in an application domain of its own, as there.
            AppDomain toolDomain = AppDomain.CreateDomain("Tool", null, AppDomain.CurrentDomain.SetupInformation);
            return ((Runner)toolDomain.CreateInstanceAndUnwrap(typeof(Runner).Assembly.FullName, typeof(Runner).FullName)).Run(args);
        }

        private sealed class Runner : MarshalByRefObject
        {
            public int Run(string[] args) => Host(args);
        }

        private static int Host(string[] args)
        {
            if (args.Length < 3)
            {
                Console.Error.WriteLine("usage: ToolHost <tool.dll> <document file | -> <command index> [language] [preference folder]");
                return 2;
            }
            string language = args.Length > 3 ? args[3] : "";
            string prefs = args.Length > 4 ? args[4] : "";
            short index = short.Parse(args[2]);

            SE.Application app = new SE.Application();
            object document = args[1] == "-" ? null : app.Documents.Open(args[1]);
            object appObject = app;
            Timer timer = IdleTimer(app);

            // Libraries of the tool (and types named in its resources) are found beside the tool.
            string toolFolder = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(args[0]));
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string file = System.IO.Path.Combine(toolFolder, new AssemblyName(e.Name).Name + ".dll");
                return System.IO.File.Exists(file) ? Assembly.LoadFrom(file) : null;
            };
            Type[] types = Assembly.LoadFrom(args[0]).GetTypes().Where(t => t.IsClass && !t.IsAbstract).ToArray();
            Type infoType = types.FirstOrDefault(t => typeof(V1.IPBUToolInfo).IsAssignableFrom(t) || typeof(V0.IPBUToolInfo).IsAssignableFrom(t));
            Type toolType = types.FirstOrDefault(t => typeof(V1.IPBUTool).IsAssignableFrom(t) || typeof(V0.IPBUTool).IsAssignableFrom(t));
            if (toolType == null)
            {
                Console.Error.WriteLine("no IPBUTool in " + args[0]);
                return 1;
            }

            // Both versions have the same info members; they are called through the interface found.
            // A tool without IPBUToolInfo (MacRun) is driven through its IPBUTool only.
            if (infoType == null) Console.WriteLine("Tool: no IPBUToolInfo");
            else
            {
                object info = Activator.CreateInstance(infoType);
                Type infoInterface = info is V1.IPBUToolInfo ? typeof(V1.IPBUToolInfo) : typeof(V0.IPBUToolInfo);
                Func<string, object[], object> call = (name, a) => infoInterface.GetMethod(name).Invoke(info, a);
                if (language != "") call("SetLanguage", new object[] { language });
                Console.WriteLine("Tool: {0} ({1}) - {2}", call("GetToolName", null), call("GetToolShortName", null), call("GetToolDescription", null));
                Console.WriteLine("Index: {0}  Key: {1}  SE version: {2}  Language: {3}", call("GetToolIndex", null), call("GetToolKey", null), call("GetToolSEVersion", null), call("GetLanguage", null));
            }

            object tool = Activator.CreateInstance(toolType);
            V1.IPBUTool tool1 = tool as V1.IPBUTool;
            V0.IPBUTool tool0 = tool as V0.IPBUTool;
            bool ok = tool1 != null ? tool1.InitializeToolEx(language, ref appObject, prefs) : tool0.InitializeTool(language, ref appObject);
            Console.WriteLine("Interface version {0}, initialized: {1}", tool1 != null ? 1 : 0, ok);
            if (!ok) return 1;  // a host uses no tool that failed to initialize

            int count = tool1 != null ? tool1.GetCommandCount() : tool0.GetCommandCount();
            Console.WriteLine("Commands: " + count);
            for (short i = 0; i < count; i++)
            {
                if (tool1 != null)
                    Console.WriteLine("  {0}: {1} | {2} | {3} | group {4} | icon {5} | style {6} | UI {7} | help {8}", i, tool1.GetCommandText(i), tool1.GetCommandDescription(i),
                        tool1.GetCommandStatusBar(i), tool1.GetCommandGroup(i), tool1.GetCommandIconFile(i), tool1.GetCommandStyle(i), tool1.GetUpdatedUICommand(i), tool1.GetHelpContext(i));
                else
                    Console.WriteLine("  {0}: {1} | {2} | group {3} | icon {4} | style {5} | UI {6}", i, tool0.GetCommandText(i), tool0.GetCommandDescription(i),
                        tool0.GetCommandGroup(i), tool0.GetCommandIconFile(i), tool0.GetCommandStyle(i), tool0.GetUpdatedUICommand(i));
            }
            foreach (string env in Environments)
            {
                var commands = tool1 != null ? tool1.GetEnvironmentCommands(env) : tool0.GetEnvironmentCommands(env);
                Console.WriteLine("Environment {0}: {1}", env, commands == null ? "-" : string.Join(",", commands));
            }

            Console.WriteLine("StartCommand " + index);
            if (tool1 != null) tool1.StartCommand(index, ref document); else tool0.StartCommand(index, ref document);
            timer.Tag = "loop";
            Application.Run();
            Console.WriteLine("Command ended; status bar: " + app.StatusBar);

            string saveAs = Environment.GetEnvironmentVariable("VALRETIA_TOOLHOST_SAVEAS");
            if (!string.IsNullOrEmpty(saveAs) && app.Documents.Count > 0)
            {
                ((SE.SolidEdgeDocument)app.ActiveDocument).SaveCopyAs(saveAs);
                Console.WriteLine("Document written to " + saveAs);
            }
            Console.WriteLine("TerminateTool: " + (tool1 != null ? tool1.TerminateTool() : tool0.TerminateTool()));
            return 0;
        }

        /// <summary>
        /// Idle processing for the message loop (also in the tool's modal dialogs, from the start); once the loop runs
        /// (Tag set) it ends the loop when the command has ended and no window is shown.
        /// </summary>
        private static Timer IdleTimer(SE.Application app)
        {
            string timeoutSetting = Environment.GetEnvironmentVariable("VALRETIA_TOOLHOST_TIMEOUT");
            DateTime deadline = string.IsNullOrEmpty(timeoutSetting) ? DateTime.MaxValue : DateTime.Now.AddSeconds(double.Parse(timeoutSetting));
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                app.DoIdle();
                if (DateTime.Now > deadline)
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Close();
                    if (app.RunningCommand != null) app.RunningCommand.Done = true;
                }
                // Once the user has closed every window of the tool, the host ends its command (Esc in Solid Edge).
                if (timer.Tag != null && app.RunningCommand != null && Application.OpenForms.Count == 0) app.RunningCommand.Done = true;
                if (timer.Tag != null && app.RunningCommand == null && Application.OpenForms.Cast<Form>().All(f => !f.Visible))
                {
                    timer.Stop();
                    Application.ExitThread();
                }
            };
            timer.Start();
            return timer;
        }
    }
}
