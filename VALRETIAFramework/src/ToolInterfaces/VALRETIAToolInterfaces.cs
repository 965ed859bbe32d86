// Tool interfaces, version 0.
// One assembly shared by the add-in's loader and every tool DLL.
using System.Collections.ObjectModel;

namespace VALRETIATool.VALRETIAToolInterfaces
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

    /// <summary>Tool commands (v0: initialized with the application).</summary>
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
