/*
 * Wraps one recurrence exception, exposing read-only COM properties: the Deleted flag, the
 * OriginalDate and the AppointmentItem as an OlAppointment.
 */
using System;
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlRecurrenceException
	public class OlRecurrenceException: Selmelin.CFCOM.ComObject
	{
		/// <summary>
		/// Disposes o after taking its handle, so callers must not reuse o.
		/// </summary>
		public OlRecurrenceException(ComObject o):base(o.Handle)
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
		
		public OlAppointment AppointmentItem
		{
			get
			{
				return new OlAppointment((ComObject)Invoke("AppointmentItem", InvokeFlags.Getter));
			}
		}
		
		public bool Deleted
		{
			get
			{
				return (bool)Invoke("Deleted", InvokeFlags.Getter);
			}
		}
		
		public DateTime OriginalDate
		{
			get
			{
				return (DateTime)Invoke("OriginalDate", InvokeFlags.Getter);
			}
		}
	}
}
