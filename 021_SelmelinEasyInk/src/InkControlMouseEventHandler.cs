/*
 * Handler signature for InkControl's MouseDown, MouseMove and MouseUp events.
 */
namespace Selmelin.EasyInk {
	public delegate void InkControlMouseEventHandler(object sender, InkControlMouseEventArgs e);
}
