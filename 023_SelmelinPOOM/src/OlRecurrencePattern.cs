/*
 * Wraps a recurrence pattern obtained from OlTask.GetRecurrencePattern and reads or writes each
 * setting by COM property name through Invoke. Getters unbox the returned value to the declared
 * type, so a COM value of any other type throws InvalidCastException. Exceptions and GetOccurrence
 * hand back new wrappers, which take over the returned COM object.
 */
using System;
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlRecurrencePattern
	public class OlRecurrencePattern: Selmelin.CFCOM.ComObject
	{
		/// <summary>
		/// Disposes o after taking its handle, so o must not be used afterwards.
		/// </summary>
		public OlRecurrencePattern(ComObject o):base(o.Handle)
		{
			o.Dispose();
		}
		
		/// <summary>
		/// The date goes to the COM GetOccurrence method unchanged, and the matching item comes
		/// back wrapped as an OlAppointment.
		/// </summary>
		public OlAppointment GetOccurrence(DateTime date)
		{
			return new OlAppointment((ComObject)Invoke("GetOccurrence", InvokeFlags.Method, date));
		}
		
		public OlApplication Application
		{
			get
			{
				return new OlApplication((ComObject)Invoke("Application", InvokeFlags.Getter));
			}
		}
		
		public int DayOfMonth
		{
			get
			{
				return (int)Invoke("DayOfMonth", InvokeFlags.Getter);
			}
			set
			{
				Invoke("DayOfMonth", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// A bit mask of OlDaysOfWeek values. For Monday and Wednesday, 0x02 | 0x08 gives 0x0A,
		/// which is 10.
		/// </summary>
		public OlDaysOfWeek DayOfWeekMask
		{
			get
			{
				return (OlDaysOfWeek)Invoke("DayOfWeekMask", InvokeFlags.Getter);
			}
			set
			{
				Invoke("DayOfWeekMask", InvokeFlags.Setter, value);
			}
		}
		
		public int Duration
		{
			get
			{
				return (int)Invoke("Duration", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Duration", InvokeFlags.Setter, value);
			}
		}
		
		public DateTime EndTime
		{
			get
			{
				return (DateTime)Invoke("EndTime", InvokeFlags.Getter);
			}
			set
			{
				Invoke("EndTime", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// Each read calls COM again and builds a new collection wrapper, because nothing is
		/// cached.
		/// </summary>
		public OlRecurrenceExceptions Exceptions
		{
			get
			{
				return new OlRecurrenceExceptions((ComObject)Invoke("Exceptions", InvokeFlags.Getter));
			}
		}
		
		public int Instance
		{
			get
			{
				return (int)Invoke("Instance", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Instance", InvokeFlags.Setter, value);
			}
		}
		
		public int Interval
		{
			get
			{
				return (int)Invoke("Interval", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Interval", InvokeFlags.Setter, value);
			}
		}
		
		public int MonthOfYear
		{
			get
			{
				return (int)Invoke("MonthOfYear", InvokeFlags.Getter);
			}
			set
			{
				Invoke("MonthOfYear", InvokeFlags.Setter, value);
			}
		}
		
		public bool NoEndDate
		{
			get
			{
				return (bool)Invoke("NoEndDate", InvokeFlags.Getter);
			}
			set
			{
				Invoke("NoEndDate", InvokeFlags.Setter, value);
			}
		}
		
		public int Occurrences
		{
			get
			{
				return (int)Invoke("Occurrences", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Occurrences", InvokeFlags.Setter, value);
			}
		}
		
		public DateTime PatternEndDate
		{
			get
			{
				return (DateTime)Invoke("PatternEndDate", InvokeFlags.Getter);
			}
			set
			{
				Invoke("PatternEndDate", InvokeFlags.Setter, value);
			}
		}
		
		public DateTime PatternStartDate
		{
			get
			{
				return (DateTime)Invoke("PatternStartDate", InvokeFlags.Getter);
			}
			set
			{
				Invoke("PatternStartDate", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// The getter unboxes the COM int straight into the enum, so a value such as 4, which no
		/// member names, still comes back as an unnamed OlRecurrenceType.
		/// </summary>
		public OlRecurrenceType RecurrenceType
		{
			get
			{
				return (OlRecurrenceType)Invoke("RecurrenceType", InvokeFlags.Getter);
			}
			set
			{
				Invoke("RecurrenceType", InvokeFlags.Setter, value);
			}
		}
		
		public DateTime StartTime
		{
			get
			{
				return (DateTime)Invoke("StartTime", InvokeFlags.Getter);
			}
			set
			{
				Invoke("StartTime", InvokeFlags.Setter, value);
			}
		}
	}
}
