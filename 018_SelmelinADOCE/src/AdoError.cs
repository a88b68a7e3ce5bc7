/*
 * Exposes one read-only ADOCE error record. The internal constructor adopts the handle of a COM
 * object returned by AdoErrors and then disposes that temporary wrapper. Each getter invokes the
 * component by name and unboxes the result to the declared type.
 */
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	public class AdoError : Selmelin.CFCOM.ComObject
	{
		internal AdoError(Selmelin.CFCOM.ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}

		public string Description
		{
			get
			{
				return (string) Invoke("Description", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public int NativeError
		{
			get
			{
				return (int) Invoke("NativeError", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public int Number
		{
			get
			{
				return (int) Invoke("Number", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public string Source
		{
			get
			{
				return (string) Invoke("Source", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
	}

}
