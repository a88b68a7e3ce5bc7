/*
 * Wraps a recipient collection, forwarding each member to the COM object by name through Invoke
 * and wrapping returned objects as OlRecipient or OlApplication; enumeration goes through
 * OlRecipientsEnumerator.
 */
using System.Collections;
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlRecipients
	public class OlRecipients: Selmelin.CFCOM.ComObject
	{
		/// <summary>
		/// Takes over the handle of o and then disposes o, so the caller must not use o afterwards.
		/// </summary>
		public OlRecipients(ComObject o):base(o.Handle)
		{
			o.Dispose();
		}
		
		public OlRecipient Add(string name)
		{
			return new OlRecipient((ComObject)Invoke("Add", InvokeFlags.Method, name));
		}
		
		public void Remove(int index)
		{
			Invoke("Remove", InvokeFlags.Method, index);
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
		
		public OlRecipient this[int index]
		{
			get
			{
				return new OlRecipient((ComObject)Invoke("Item", InvokeFlags.Getter, index));
			}
		}
		
		public override IEnumerator GetEnumerator()
		{
			return new OlRecipientsEnumerator(this);
		}
	}
}
