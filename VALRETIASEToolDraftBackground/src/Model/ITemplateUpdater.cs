using VALRETIA.SETool.DraftBackground.View;
using SolidEdgeFramework_VALRETIA;
using System.Collections.Generic;

namespace VALRETIA.SETool.DraftBackground.Model
{

    /// <summary>
    /// Two-step contract: compute proposals, let the user change them, then apply them to the
    /// document.
    /// </summary>
    interface ITemplateUpdater
    {
        /// <summary>
        ///  List of info about all found sheets in template.
        /// </summary>
        List<IReplaceInfo> ReplaceList { get; }
        
        /// <summary>
        /// List with informations about new sheets in thate template.
        /// </summary>
        List<IReplaceInfo> NewNamesInTemplate { get; }
        

        /// <summary>
        /// Gets a list of informations about existing sheets and new sheets in the template.
        /// </summary>
        /// <param name="seDocument"></param>
        /// <param name="templateDocument"></param>
        /// <returns></returns>
        DocumentUpdater.EUpdateResult CalculateReplaceInfos(SolidEdgeDocument seDocument, SolidEdgeDocument templateDocument);

        /// <summary>
        /// Applies the user's choices from the list and rebuilds ReplaceList and NewNamesInTemplate
        /// from them.
        /// </summary>
        void UpdateReplaces(List<IReplaceInfo> ReplaceList);

        /// <summary>
        /// Update documents background sheets from template
        /// </summary>
        /// <param name="seDocument">Current document</param>
        /// <param name="templateFileName">Template document</param>
        /// <returns>Status OK, Failed, ...</returns>
        DocumentUpdater.EUpdateResult UpdateDocumentFromTemplate(SolidEdgeDocument seDocument, string templateFileName);


    }

}
