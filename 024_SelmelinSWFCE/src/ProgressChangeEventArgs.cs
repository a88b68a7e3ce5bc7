/*
 * Carries a load percentage to ProgressChangeEventHandler subscribers. The value is set once in
 * the constructor and passed through without any range check.
 */
using System;

namespace Selmelin.SWFCE
{
    public delegate void ProgressChangeEventHandler(object sender, ProgressChangeEventArgs e);

    public class ProgressChangeEventArgs : EventArgs
    {
        int percentDone;

        public ProgressChangeEventArgs(int percentDone)
        {
            this.percentDone = percentDone;
        }

        public int PercentDone { get { return this.percentDone; } }
    }
}
