/*
 * Wraps the collection that OlRecurrencePattern.Exceptions returns, giving a count, indexed access
 * and enumeration, with each element wrapped as an OlRecurrenceException.
 */
using System.Collections;
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlRecurrenceExceptions
	public class OlRecurrenceExceptions: Selmelin.CFCOM.ComObject
	{
		public OlRecurrenceExceptions(ComObject o):base(o.Handle)
		{
			o.Dispose();
		}
		
		public OlApplication Application
		{
			get
			{
				return new OlApplication((ComObject)Invoke("Application", InvokeFlags.Getter));
			}
		}
		
		public int Count
		{
			get
			{
				return (int)Invoke("Count", InvokeFlags.Getter);
			}
		}
		
		/// <summary>
		/// The index goes straight to the COM Item getter, which decides the valid range and base.
		/// </summary>
		public OlRecurrenceException this[int index]
		{
			get
			{
				return new OlRecurrenceException((ComObject)Invoke("Item", InvokeFlags.Getter, index));
			}
		}
		
		public override IEnumerator GetEnumerator()
		{
			return new OlRecurrenceExceptionsEnumerator(this);
		}
	}
}
