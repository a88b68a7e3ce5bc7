/*
 * Wraps an ADOCE properties collection, reached from AdoConnection or AdoRecordset. Both indexers
 * and the enumerator turn each COM element into an AdoProperty, which adopts that element's handle
 * and disposes its wrapper.
 */
using System.Collections;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	public class AdoProperties : Selmelin.CFCOM.ComObject
	{
		internal AdoProperties(Selmelin.CFCOM.ComObject o) : base(o.Handle)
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

		public AdoProperty this[int index]
		{
			get
			{
				return new AdoProperty((ComObject) Invoke("Item", InvokeFlags.Method | InvokeFlags.PropertyGet, index));
			}
		}

		public AdoProperty this[string index]
		{
			get
			{
				return new AdoProperty((ComObject) Invoke("Item", InvokeFlags.Method | InvokeFlags.PropertyGet, index));
			}
		}

		/// <summary>
		/// Overriding lets foreach yield AdoProperty objects, built from each element through
		/// AdoPropertyEnumerator.Current.
		/// </summary>
		public override IEnumerator GetEnumerator()
		{
			return new AdoPropertyEnumerator(this);
		}
	}

	public class AdoPropertyEnumerator : Selmelin.CFCOM.ComEnumerator
	{
		public AdoPropertyEnumerator(AdoProperties p) : base(p) { }

		public override object Current
		{
			get
			{
				return new AdoProperty((Selmelin.CFCOM.ComObject) base.Current);
			}
		}
	}

}
