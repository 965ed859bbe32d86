// Tool interfaces, version 2.
// One assembly shared by the add-in's loader and every tool DLL.
using System.Collections.ObjectModel;

namespace VALRETIATool.VALRETIAToolInterfaces2
{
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

    /// <summary>Tool commands (v2: initialized with the add-in object and the global preferences path).</summary>
    public interface IPBUTool
    {
        /// <summary>GetUpdatedUICommand result for an enabled command.</summary>
        const int cpBaseUIControlEnabled = 1;

        bool InitializeTool(string Language, ref object SEApplication);
        bool InitializeToolEx(string Language, ref object SEApplication, string GlobalPath);
        bool InitializeToolEx2(string Language, ref object SEAddin, string GlobalPath);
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
