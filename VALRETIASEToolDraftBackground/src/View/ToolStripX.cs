using System;
using System.Windows.Forms;

namespace VALRETIA.SETool.DraftBackground.View
{
    class ToolStripX : ToolStrip
    {
        private const int WM_MOUSEACTIVATE = 0x21;
        private const int MA_ACTIVATEANDEAT = 2;
        private const int MA_ACTIVATE = 1;

        public ToolStripX()
        {

        }

        // Lets the first click on an inactive window reach the tool strip items
        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);

            // The click that activates the window is normally swallowed; answering plain activate
            // passes it on to the strip item as well.
            if (m.Msg == WM_MOUSEACTIVATE && m.Result == (IntPtr)MA_ACTIVATEANDEAT)
            {
                m.Result = (IntPtr)MA_ACTIVATE;
            }
        }
    }
}
