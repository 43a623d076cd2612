// Stand-in for the interface assembly of the host program that loads the tools (the host
// itself is not part of this repository). The host reads each tool through IPBUToolInfo and
// drives it through IPBUTool. Version 0 lives in VALRETIATool.VALRETIAToolInterfaces, version 1
// (InitializeToolEx with a global preference path, status bar texts and help) in
// VALRETIATool.VALRETIAToolInterfaces1. The members are those the tools implement.
using System;
using System.Collections.ObjectModel;

namespace VALRETIATool.VALRETIAToolInterfaces
{
    /// <summary>Information about a tool, read by the host and the licence programs.</summary>
    public interface IPBUToolInfo
    {
        string GetLanguage();
        void SetLanguage(string Language);
        string GetToolShortName();
        string GetToolName();
        string GetToolDescription();
        int GetToolIndex();
        string GetToolKey();
        int GetToolSEVersion();
    }

    /// <summary>The commands of a tool (interface version 0).</summary>
    public interface IPBUTool
    {
        bool InitializeTool(string Language, ref object SEApplication);
        bool TerminateTool();
        int GetCommandCount();
        string GetCommandText(short i);
        string GetCommandDescription(short i);
        string GetCommandGroup(short i);
        string GetCommandIconFile(short i);
        int GetCommandStyle(short i);
        void StartCommand(short CmdIndex, ref object SEDocument);
        int GetUpdatedUICommand(short i);
        Collection<int> GetEnvironmentCommands(string EnvCatid);
    }
}

namespace VALRETIATool.VALRETIAToolInterfaces1
{
    /// <summary>Information about a tool (interface version 1, same members as version 0).</summary>
    public interface IPBUToolInfo
    {
        string GetLanguage();
        void SetLanguage(string Language);
        string GetToolShortName();
        string GetToolName();
        string GetToolDescription();
        int GetToolIndex();
        string GetToolKey();
        int GetToolSEVersion();
    }

    /// <summary>The commands of a tool (interface version 1).</summary>
    public interface IPBUTool
    {
        bool InitializeTool(string Language, ref object SEApplication);
        bool InitializeToolEx(string Language, ref object SEAppl, string GlobalPath);
        bool TerminateTool();
        int GetCommandCount();
        string GetCommandText(short i);
        string GetCommandDescription(short i);
        string GetCommandStatusBar(short i);
        string GetCommandGroup(short i);
        string GetCommandIconFile(short i);
        int GetCommandStyle(short i);
        int GetHelpContext(short i);
        string GetHelpFile(short i);
        void SetHelpFile(string HelpFile);
        void StartCommand(short CmdIndex, ref object SEDocument);
        int GetUpdatedUICommand(short i);
        Collection<int> GetEnvironmentCommands(string EnvCatid);
    }
}
