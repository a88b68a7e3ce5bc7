/*
 * Wraps a recordset's fields collection. Both indexers and the enumerator turn each COM element
 * into an AdoField, whose constructor disposes the element wrapper it is given. Count and Refresh
 * forward to the component by name.
 */
using System.Collections;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	public class AdoFields : Selmelin.CFCOM.ComObject
	{
		internal AdoFields(Selmelin.CFCOM.ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}

		public void Refresh()
		{
			Invoke("Refresh", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public int Count
		{
			get
			{
				return (int) Invoke("Count", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}

		public AdoField this[int index]
		{
			get
			{
				return new AdoField((ComObject) Invoke("Item", InvokeFlags.Method | InvokeFlags.PropertyGet, index));
			}
		}

		/// <summary>
		/// The string key goes to the same Item member as the integer index, so the component
		/// resolves the lookup by name.
		/// </summary>
		public AdoField this[string index]
		{
			get
			{
				return new AdoField((ComObject) Invoke("Item", InvokeFlags.Method | InvokeFlags.PropertyGet, index));
			}
		}

		public override IEnumerator GetEnumerator()
		{
			return new AdoFieldEnumerator(this);
		}
	}

	public class AdoFieldEnumerator : Selmelin.CFCOM.ComEnumerator
	{
		public AdoFieldEnumerator(AdoFields f) : base(f) { }

		public override object Current
		{
			get
			{
				return new AdoField((Selmelin.CFCOM.ComObject) base.Current);
			}
		}
	}

}
