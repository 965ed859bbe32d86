/*
 * Event data for a progress report: a status key, the current step index and the maximum, which
 * the dialog logs as a 1-based step.
 */
using System;

namespace VALRETIA.SETool.DraftBackground.View
{
    internal class ProgressEventArgs : EventArgs
    {
        public string Status { get; private set; }
        public int Index { get; private set; }
        public int Maximum { get; private set; }

        public ProgressEventArgs(string status, int index, int maxIndex)
        {
            Status = status;
            Index = index;
            Maximum = maxIndex;
        }
    }
}
