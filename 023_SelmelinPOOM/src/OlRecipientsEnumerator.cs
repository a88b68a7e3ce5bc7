/*
 * Enumerates OlRecipients, wrapping the base element in a new OlRecipient each time Current is
 * read.
 */
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlRecipientsEnumerator
	public class OlRecipientsEnumerator: ComEnumerator
	{
		public OlRecipientsEnumerator(OlRecipients o):base(o)
		{
		}
		
		public override object Current
		{
			get
			{
				return new OlRecipient((ComObject)base.Current);
			}
		}
	}
}
