/*
 * Wraps a task item, forwarding each method and property to the COM object by name through Invoke,
 * with no local state or caching. Recurrence settings are reached through GetRecurrencePattern,
 * which returns an OlRecurrencePattern, alongside ClearRecurrencePattern and SkipRecurrence.
 * Helpers.DowncastItem builds this wrapper for any object whose Complete getter succeeds and whose
 * earlier probes failed.
 */
using System;
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlTask
	public class OlTask: Selmelin.CFCOM.ComObject
	{
		/// <summary>
		/// Disposes o after taking its handle, so the caller must not use o again.
		/// </summary>
		public OlTask(ComObject o):base(o.Handle)
		{
			o.Dispose();
		}
		
		public void ClearRecurrencePattern()
		{
			Invoke("ClearRecurrencePattern", InvokeFlags.Method);
		}
		
		/// <summary>
		/// The COM Copy result is wrapped in a new OlTask, which takes over its handle.
		/// </summary>
		public OlTask Copy()
		{
			return new OlTask((ComObject)Invoke("Copy", InvokeFlags.Method));
		}
		
		public void Delete()
		{
			Invoke("Delete", InvokeFlags.Method);
		}
		
		public void Display()
		{
			Invoke("Display", InvokeFlags.Method);
		}
		
		public OlRecurrencePattern GetRecurrencePattern()
		{
			return new OlRecurrencePattern((ComObject)Invoke("GetRecurrencePattern", InvokeFlags.Method));
		}
		
		public void Save()
		{
			Invoke("Save", InvokeFlags.Method);
		}
		
		public void SkipRecurrence()
		{
			Invoke("SkipRecurrence", InvokeFlags.Method);
		}
		
		public OlApplication Application
		{
			get
			{
				return new OlApplication((ComObject)Invoke("Application", InvokeFlags.Getter));
			}
		}
		
		public string Body
		{
			get
			{
				return (string)Invoke("Body", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Body", InvokeFlags.Setter, value);
			}
		}
		
		public string Categories
		{
			get
			{
				return (string)Invoke("Categories", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Categories", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// Helpers.DowncastItem probes this property to recognise tasks, so renaming it in either
		/// place changes which items become OlTask.
		/// </summary>
		public bool Complete
		{
			get
			{
				return (bool)Invoke("Complete", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Complete", InvokeFlags.Setter, value);
			}
		}
		
		public DateTime DateCompleted
		{
			get
			{
				return (DateTime)Invoke("DateCompleted", InvokeFlags.Getter);
			}
			set
			{
				Invoke("DateCompleted", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// The value is unboxed as DateTime, so COM must return a boxed DateTime or the getter
		/// throws InvalidCastException.
		/// </summary>
		public DateTime DueDate
		{
			get
			{
				return (DateTime)Invoke("DueDate", InvokeFlags.Getter);
			}
			set
			{
				Invoke("DueDate", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// This stays a plain int. OlImportance names 0, 1 and 2, so for example
		/// (int)OlImportance.olImportanceHigh is 2.
		/// </summary>
		public int Importance
		{
			get
			{
				return (int)Invoke("Importance", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Importance", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// There is no setter here, so recurrence is changed only through GetRecurrencePattern or
		/// ClearRecurrencePattern.
		/// </summary>
		public bool IsRecurring
		{
			get
			{
				return (bool)Invoke("IsRecurring", InvokeFlags.Getter);
			}
		}
		
		public int Oid
		{
			get
			{
				return (int)Invoke("Oid", InvokeFlags.Getter);
			}
		}
		
		/// <summary>
		/// OlReminderOptions bits combine: LED plus sound is 0x01 | 0x08, which is 9.
		/// </summary>
		public OlReminderOptions ReminderOptions
		{
			get
			{
				return (OlReminderOptions)Invoke("ReminderOptions", InvokeFlags.Getter);
			}
			set
			{
				Invoke("ReminderOptions", InvokeFlags.Setter, value);
			}
		}
		
		public bool ReminderSet
		{
			get
			{
				return (bool)Invoke("ReminderSet", InvokeFlags.Getter);
			}
			set
			{
				Invoke("ReminderSet", InvokeFlags.Setter, value);
			}
		}
		
		public string ReminderSoundFile
		{
			get
			{
				return (string)Invoke("ReminderSoundFile", InvokeFlags.Getter);
			}
			set
			{
				Invoke("ReminderSoundFile", InvokeFlags.Setter, value);
			}
		}
		
		public DateTime ReminderTime
		{
			get
			{
				return (DateTime)Invoke("ReminderTime", InvokeFlags.Getter);
			}
			set
			{
				Invoke("ReminderTime", InvokeFlags.Setter, value);
			}
		}
		
		/// <summary>
		/// Only olNormal (0) and olPrivate (2) are named, and the getter unboxes whatever int COM
		/// returns, named or not.
		/// </summary>
		public OlSensitivity Sensitivity
		{
			get
			{
				return (OlSensitivity)Invoke("Sensitivity", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Sensitivity", InvokeFlags.Setter, value);
			}
		}
		
		public DateTime StartDate
		{
			get
			{
				return (DateTime)Invoke("StartDate", InvokeFlags.Getter);
			}
			set
			{
				Invoke("StartDate", InvokeFlags.Setter, value);
			}
		}
		
		public string Subject
		{
			get
			{
				return (string)Invoke("Subject", InvokeFlags.Getter);
			}
			set
			{
				Invoke("Subject", InvokeFlags.Setter, value);
			}
		}
		
		public bool TeamTask
		{
			get
			{
				return (bool)Invoke("TeamTask", InvokeFlags.Getter);
			}
			set
			{
				Invoke("TeamTask", InvokeFlags.Setter, value);
			}
		}
	}
}
