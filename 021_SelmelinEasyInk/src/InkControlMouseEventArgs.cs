/*
 * Read-only event data holding the button, shift, x and y values of a COM mouse event, set once by
 * the constructor.
 */
using System;
namespace Selmelin.EasyInk {
	public class InkControlMouseEventArgs : EventArgs {
		private short button;
		private short shift;
		private int x;
		private int y;
		public InkControlMouseEventArgs(short button, short shift, int x, int y) {
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}
		public short Button { get { return button; } }
		public short Shift { get { return shift; } }
		public int X { get { return x; } }
		public int Y { get { return y; } }
	}
}
