// Tool interfaces, version 1.
// One assembly shared by the add-in's loader and every tool DLL.
using System.Collections.ObjectModel;

namespace VALRETIATool.VALRETIAToolInterfaces1
{
    /// <summary>Result of IPBUTool.GetUpdatedUICommand (a command flag: 1 = enabled).</summary>
    public enum CommandEnable
    {
        Disable = 0,
        Enable = 1
    }

    /// <summary>Tool identity, read by the loader (Licensing SEToolProperties).</summary>
    public interface IPBUToolInfo
    {
        string GetLanguage();
        void SetLanguage(string Language);
        string GetToolShortName();
        string GetToolName();
        string GetToolDescription();
        /// <summary>the tool's GUID in "B" form</summary>
        string GetToolKey();
        int GetToolIndex();
        int GetToolSEVersion();
    }

    /// <summary>Tool commands (v1: initialized with the application and the global preferences path).</summary>
    public interface IPBUTool
    {
        bool InitializeTool(string Language, ref object SEApplication);
        bool InitializeToolEx(string Language, ref object SEApplication, string GlobalPath);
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
