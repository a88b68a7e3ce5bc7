// Stands in for the .NET Compact Framework's Microsoft.WindowsCE.Forms: Message and MessageWindow
// as 015 and 019 call them. A window is a number in a table of this process; SendMessage hands
// the message to that window's WndProc on the calling thread.
using System;
using System.Collections.Generic;

namespace Microsoft.WindowsCE.Forms
{
    public struct Message
    {
        public IntPtr HWnd { get; set; }
        public int Msg { get; set; }
        public IntPtr WParam { get; set; }
        public IntPtr LParam { get; set; }
        public IntPtr Result { get; set; }
    }

    public class MessageWindow : IDisposable
    {
        static readonly Dictionary<IntPtr, MessageWindow> windows = new Dictionary<IntPtr, MessageWindow>();
        static int last = 0x1000;

        public MessageWindow()
        {
            lock (windows) { Hwnd = (IntPtr)(++last); windows[Hwnd] = this; }
        }

        public IntPtr Hwnd { get; private set; }

        protected virtual void WndProc(ref Message m)
        {
        }

        /// <summary>Delivers the message to the window it names; a closed or unknown window leaves Result zero.</summary>
        public static void SendMessage(ref Message m)
        {
            MessageWindow w;
            lock (windows) windows.TryGetValue(m.HWnd, out w);
            if (w != null) w.WndProc(ref m);
        }

        public void Dispose()
        {
            lock (windows) windows.Remove(Hwnd);
        }
    }
}
