/*
 * Wraps the ADOCE errors collection and its enumeration. The indexer and the enumerator's Current
 * both turn each COM element into an AdoError, whose constructor disposes the element wrapper it
 * receives. Count, Clear and Refresh forward to the component by name.
 */
using System.Collections;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	public class AdoErrors : Selmelin.CFCOM.ComObject
	{
		public AdoErrors(Selmelin.CFCOM.ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}

		public void Clear()
		{
			Invoke("Clear", InvokeFlags.Method | InvokeFlags.PropertyGet);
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

		public AdoError this[int index]
		{
			get
			{
				return new AdoError((ComObject) Invoke("Item", InvokeFlags.Method | InvokeFlags.PropertyGet, index));
			}
		}

		/// <summary>
		/// Overriding the base enumerator lets foreach over this collection yield AdoError objects
		/// instead of raw ComObject values.
		/// </summary>
		public override IEnumerator GetEnumerator()
		{
			return new AdoErrorEnumerator(this);
		}
	}

	public class AdoErrorEnumerator : Selmelin.CFCOM.ComEnumerator
	{
		public AdoErrorEnumerator(AdoErrors e) : base(e) { }

		public override object Current
		{
			get
			{
				// Each read of Current wraps the base element in a new AdoError, which disposes
				// the wrapper it was given.
				return new AdoError((Selmelin.CFCOM.ComObject) base.Current);
			}
		}
	}

}
