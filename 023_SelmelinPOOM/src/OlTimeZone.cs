/*
 * Wraps a time-zone description as read-only properties, each fetched from the COM object by name
 * through Invoke on every access. The Standard and Daylight properties come in matching sets:
 * bias, date, weekday mask, instance, month of year and name.
 */
using System;
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlTimeZone
	public class OlTimeZone: Selmelin.CFCOM.ComObject
	{
		/// <summary>
		/// Disposes o after taking its handle, so o must not be used afterwards.
		/// </summary>
		public OlTimeZone(ComObject o):base(o.Handle)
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
		
		/// <summary>
		/// Bias values are unboxed as int with no conversion, so they reach the caller exactly as
		/// COM reports them.
		/// </summary>
		public int Bias
		{
			get
			{
				return (int)Invoke("Bias", InvokeFlags.Getter);
			}
		}
		
		public int DaylightBias
		{
			get
			{
				return (int)Invoke("DaylightBias", InvokeFlags.Getter);
			}
		}
		
		public DateTime DaylightDate
		{
			get
			{
				return (DateTime)Invoke("DaylightDate", InvokeFlags.Getter);
			}
		}
		
		/// <summary>
		/// Read as an OlDaysOfWeek mask, for instance 0x01 for olSunday. The cast accepts whatever
		/// int COM gives.
		/// </summary>
		public OlDaysOfWeek DaylightDayOfWeekMask
		{
			get
			{
				return (OlDaysOfWeek)Invoke("DaylightDayOfWeekMask", InvokeFlags.Getter);
			}
		}
		
		public int DaylightInstance
		{
			get
			{
				return (int)Invoke("DaylightInstance", InvokeFlags.Getter);
			}
		}
		
		public int DaylightMonthOfYear
		{
			get
			{
				return (int)Invoke("DaylightMonthOfYear", InvokeFlags.Getter);
			}
		}
		
		public string DaylightName
		{
			get
			{
				return (string)Invoke("DaylightName", InvokeFlags.Getter);
			}
		}
		
		public bool IsDaylightAbsoluteDate
		{
			get
			{
				return (bool)Invoke("IsDaylightAbsoluteDate", InvokeFlags.Getter);
			}
		}
		
		public bool IsStandardAbsoluteDate
		{
			get
			{
				return (bool)Invoke("IsStandardAbsoluteDate", InvokeFlags.Getter);
			}
		}
		
		public int StandardBias
		{
			get
			{
				return (int)Invoke("StandardBias", InvokeFlags.Getter);
			}
		}
		
		public DateTime StandardDate
		{
			get
			{
				return (DateTime)Invoke("StandardDate", InvokeFlags.Getter);
			}
		}
		
		public OlDaysOfWeek StandardDayOfWeekMask
		{
			get
			{
				return (OlDaysOfWeek)Invoke("StandardDayOfWeekMask", InvokeFlags.Getter);
			}
		}
		
		public int StandardInstance
		{
			get
			{
				return (int)Invoke("StandardInstance", InvokeFlags.Getter);
			}
		}
		
		public int StandardMonthOfYear
		{
			get
			{
				return (int)Invoke("StandardMonthOfYear", InvokeFlags.Getter);
			}
		}
		
		public string StandardName
		{
			get
			{
				return (string)Invoke("StandardName", InvokeFlags.Getter);
			}
		}
		
		/// <summary>
		/// None of the members here has a setter, so this wrapper cannot change the time zone
		/// through its own members.
		/// </summary>
		public bool SupportsDST
		{
			get
			{
				return (bool)Invoke("SupportsDST", InvokeFlags.Getter);
			}
		}
	}
}
