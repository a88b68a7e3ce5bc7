/*
 * Picks a typed wrapper for a COM item by trying one getter per wrapper type and using the first
 * that does not throw ComException; otherwise the input comes back untouched.
 */
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// Internal class holding helper functions
	internal class Helpers
	{
		public static ComObject DowncastItem(ComObject o)
		{
			try
			{
				if(o != null)
				{
					// Order matters, so an item that answers several probes becomes the first
					// match. Null input skips every probe and returns null, and other exception
					// types propagate.
					o.Invoke("AllDayEvent", InvokeFlags.Getter);
					return new OlAppointment(o);
				}
			}
			catch(ComException)
			{
			}
			try
			{
				if(o != null)
				{
					o.Invoke("Birthday", InvokeFlags.Getter);
					return new OlContact(o);
				}
			}
			catch(ComException)
			{
			}
			try
			{
				if(o != null)
				{
					o.Invoke("Complete", InvokeFlags.Getter);
					return new OlTask(o);
				}
			}
			catch(ComException)
			{
			}
			try
			{
				if(o != null)
				{
					o.Invoke("TimezoneIndex", InvokeFlags.Getter);
					return new OlCity(o);
				}
			}
			catch(ComException)
			{
			}
			return o;
		}
	}
}
