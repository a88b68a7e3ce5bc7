/*
 * Carries the new FlashReadyState to ReadyStateChangeEventHandler subscribers. The state is fixed
 * at construction and not validated, so undefined enum values pass through.
 */
using System;

namespace Selmelin.SWFCE
{
    public delegate void ReadyStateChangeEventHandler(object sender, ReadyStateChangeEventArgs e);

    public class ReadyStateChangeEventArgs : EventArgs
    {
        FlashReadyState newState;

        public ReadyStateChangeEventArgs(FlashReadyState newState)
        {
            this.newState = newState;
        }

        public FlashReadyState NewState { get { return this.newState; } }
    }
}
