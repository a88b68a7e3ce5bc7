/*
 * Carries a command string and its argument string to FSCommandEventHandler subscribers; both
 * values are fixed at construction and exposed read-only.
 */
using System;

namespace Selmelin.SWFCE
{
    public delegate void FSCommandEventHandler(object sender, FSCommandEventArgs e);

    public class FSCommandEventArgs : EventArgs
    {
        private string command;
        private string args;

        public FSCommandEventArgs(string command, string args)
        {
            this.command = command;
            this.args = args;
        }

        #region Properties
        public string Command { get { return this.command; } }
        public string Args { get { return this.args; } }
        #endregion
    }
}
