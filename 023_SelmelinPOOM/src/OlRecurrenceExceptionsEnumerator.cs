/*
 * Enumerates OlRecurrenceExceptions, wrapping each base element in a new OlRecurrenceException
 * whenever Current is read.
 */
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlRecurrenceExceptionsEnumerator
	public class OlRecurrenceExceptionsEnumerator: ComEnumerator
	{
		public OlRecurrenceExceptionsEnumerator(OlRecurrenceExceptions o):base(o)
		{
		}
		
		public override object Current
		{
			get
			{
				return new OlRecurrenceException((ComObject)base.Current);
			}
		}
	}
}
