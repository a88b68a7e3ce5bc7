using System;

namespace Selmelin.CFCOM
{
	/// <summary>
	/// Holds event data for a COM event.
	/// </summary>
	public class ComEventArgs : EventArgs
	{
		/// <summary>
		/// Carries no data; COM event arguments are not modelled at design time.
		/// </summary>
		public ComEventArgs()
		{
		}
	}
}
