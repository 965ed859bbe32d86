/*
 * Declares locating a template, with the file name, mode and error message read after
 * FindTemplate.
 */
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
    
    interface ITemplateLoader
    {
        bool FindTemplate();

        string ManagedMode { get; }
        string TemplateFileName { get; }
        string ErrorMessage {get;}

    }
}
