/*
 * Holds the settings of one list column: which of the four column kinds it shows (current or
 * template background or description), a source name, a local index, its width and its visibility.
 * After construction only the width and the visibility can change, through SetWidth and
 * SetVisible.
 */
using System;

namespace VALRETIA.SETool.DraftBackground.View
{
    internal class ListColumnInfo
    {
        public ListColumnInfo(EColumns index, string sourceName, int localIndex, int width, bool isVisible)
        {
            Index = index;
            SourceName = sourceName;
            LocalIndex = localIndex;
            Width = width;
            IsVisible = isVisible;
        }

        /// <summary>
        /// Because the parameterless constructor is private, outside code must supply every value.
        /// </summary>
        private ListColumnInfo() { }
        public EColumns Index { get; private set; }
        public string SourceName { get; private set; }
        public int LocalIndex { get; private set; }
        public int Width { get; private set; }
        public bool IsVisible { get; private set; }
        public void SetWidth(int width) { Width = width; }
        public void SetVisible(bool visible) { IsVisible = visible; }
        internal enum EColumns
        {
            CurrentBackground,
            CurrentDescription,
            TemplateBackground,
            TemplateDescription
        }
    }
}
