// Stands in for the Flash player ActiveX control ShockwaveFlash.ShockwaveFlash as 024 hosts it: a
// plain window. 024 keeps the player's settings itself and invokes nothing on the control, so the
// stand-in has no members of its own; nothing is decoded or played.
using System.Drawing;
using System.Windows.Forms;

namespace ComHost.Servers
{
    [ComServer("ShockwaveFlash.ShockwaveFlash", Interface = "IShockwaveFlash")]
    public class FlashWindow : Control
    {
        public FlashWindow()
        {
            BackColor = Color.White;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1);
        }
    }
}
