using BrightIdeasSoftware;
using System.Collections.Generic;

namespace VALRETIA.SETool.DraftBackground.View
{
    /// <summary>
    /// Hook for showing and editing the replace list in an ObjectListView.
    /// </summary>
    interface IReplaceViewer
    {
        /// <summary>
        /// Called after loading plugin. LV is initialized automatic with columns from model.
        /// This function can be used for additional properties in the ObjectListView
        /// or for binding i.g. an combobox to an column.
        /// </summary>
        /// <param name="LV">ObjectViewList to initialize</param>
        void InitializeViewer(ObjectListView LV);

        /// <summary>
        /// Called for write custom properties into user space.
        /// </summary>
        void SaveUserState();

        /// <summary>
        /// Replaces the rows shown in the viewer with the given list.
        /// </summary>
        void SetModelData(List<IReplaceInfo> displayList);
    }
}
