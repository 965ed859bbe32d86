/*
 * A read-only, scrolling text window that clears its text selection on load and, each time it is
 * shown or hidden, also moves the caret back to the start.
 */
using System;
using System.Windows.Forms;

namespace VALRETIA.SETool.DraftBackground.View
{
    public partial class InfoForm : Form
    {
        public InfoForm()
        {
            InitializeComponent();
        }

        private void Form1_Load(object sender, EventArgs e)
        {
            InfoText.SelectionLength = 0;
        }

        private void InfoForm_VisibleChanged(object sender, EventArgs e)
        {
            InfoText.SelectionLength = 0;
            InfoText.SelectionStart = 0;
        }

    }
}
