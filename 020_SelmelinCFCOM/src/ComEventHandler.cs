namespace Selmelin.CFCOM
{
	/// <summary>
	/// An event handler for COM events.
	/// </summary>
	public delegate void ComEventHandler(object sender, ComEventArgs e);
}
