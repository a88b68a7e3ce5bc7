using System.Runtime.CompilerServices;

using ComInterop.Marshalling;

namespace Selmelin.CFCOM
{
	/// <summary>
	/// Represents the method that handles Com events
	/// </summary>
	public delegate void ComEventHandler(object sender, ComEventArgs e);
}
