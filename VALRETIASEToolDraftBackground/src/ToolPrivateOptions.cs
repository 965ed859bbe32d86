/*
 * Holds the tool's per-user settings: whether the dialog floats, its position and size, and the
 * column widths and visibility of the sheet list. The constructor fills in defaults. The Category
 * and Description attributes group and label the properties in a property grid.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace VALRETIA.SETool.DraftBackground
{
    /// <summary>
    /// Private (per user) settings of the tool: dialog position and list columns.
    /// </summary>
    public class ToolPrivateOptions
    {
        /// <summary>
        /// The form floats at ToolBase.FORM_DEF_X and FORM_DEF_Y with a size of 600 by 420.
        /// </summary>
        public ToolPrivateOptions()
        {
            ToolForm1Floating = true;
            ToolForm1Left = ToolBase.FORM_DEF_X;
            ToolForm1Top = ToolBase.FORM_DEF_Y;
            ToolForm1Width = 600;
            ToolForm1Height = 420;
            // Both lists start empty rather than null, so Count is 0 until column values are
            // stored.
            ColWidthList = new List<int>();
            ColVisibleList = new List<bool>();
        }

        [Category("Form1"), Description("Form floating or bound")]
        public bool ToolForm1Floating { get; set; }

        [Category("Form1"), Description("Form left position")]
        public int ToolForm1Left { get; set; }

        [Category("Form1"), Description("Form top position")]
        public int ToolForm1Top { get; set; }

        [Category("Form1"), Description("Form width")]
        public int ToolForm1Width { get; set; }

        [Category("Form1"), Description("Form height")]
        public int ToolForm1Height { get; set; }

        [Category("List"), Description("Column widths of the sheet list")]
        public List<int> ColWidthList { get; set; }

        [Category("List"), Description("Column visibility of the sheet list")]
        public List<bool> ColVisibleList { get; set; }
    }
}
