using System;
using Selmelin.CFCOM;

namespace Selmelin.POOM
{
	public class OlAppointment : ComObject
	{
		/// <summary>
		/// Creates a new OlAppointment instance attached to the given COM 
		/// object. Internal use only because the ComObject may not be the 
		/// right type. The original COM object passed in will be release'd.
		/// </summary>
		/// <param name="o">the COM object to attach to</param>
		public OlAppointment(ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}
	
// auto-generated properties and methods for the POOM - do not edit

/// <summary>
/// Gets and sets a value that indicates whether the appointment lasts a full day
/// </summary>
public bool AllDayEvent
{
	get
	{
		return (bool)Invoke("AllDayEvent", InvokeFlags.Getter);
	}
	set
	{
		Invoke("AllDayEvent", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Application associated with this object
/// </summary>
public OlApplication Application
{
	get
	{
		return new OlApplication((ComObject)Invoke("Application", InvokeFlags.Getter));
	}
}
/// <summary>
/// Gets and sets the body of the specified item
/// </summary>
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
/// <summary>
/// Gets and sets a value that indicates the appointment's free/busy status
/// </summary>
public OlBusyStatus BusyStatus
{
	get
	{
		return (OlBusyStatus)Invoke("BusyStatus", InvokeFlags.Getter);
	}
	set
	{
		Invoke("BusyStatus", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the application-specific categories assigned to the specified 
/// item (a semicolon separated list)
/// </summary>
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
/// Gets and sets a value indicating the duration of the appointment in minutes
/// </summary>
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
/// <summary>
/// Gets and sets a value that indicates the appointment's last date and time
/// </summary>
public DateTime End
{
	get
	{
		return (System.DateTime)Invoke("End", InvokeFlags.Getter);
	}
	set
	{
		Invoke("End", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets a value that indicates whether the appointment is a single occurrence or 
/// part of a recurring series
/// </summary>
public bool IsRecurring
{
	get
	{
		return (bool)Invoke("IsRecurring", InvokeFlags.Getter);
	}
}
/// <summary>
/// Gets and sets a value indicating the location of the appointment
/// </summary>
public string Location
{
	get
	{
		return (string)Invoke("Location", InvokeFlags.Getter);
	}
	set
	{
		Invoke("Location", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Indicates the status of a meeting
/// </summary>
public OlMeetingStatus MeetingStatus
{
	get
	{
		return (OlMeetingStatus)Invoke("MeetingStatus", InvokeFlags.Getter);
	}
	set
	{
		Invoke("MeetingStatus", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets an identifier that indicates the appointment's index value in the appointment 
/// collection
/// </summary>
public int Oid
{
	get
	{
		return (int)Invoke("Oid", InvokeFlags.Getter);
	}
}
/// <summary>
/// Gets the recipients of the appointment
/// </summary>
public OlRecipients Recipients
{
	get
	{
		return new OlRecipients((ComObject)Invoke("Recipients", InvokeFlags.Getter));
	}
}
/// <summary>
/// Gets and sets the number of minutes before the start of the event when the reminder 
/// is to be displayed
/// </summary>
public int ReminderMinutesBeforeStart
{
	get
	{
		return (int)Invoke("ReminderMinutesBeforeStart", InvokeFlags.Getter);
	}
	set
	{
		Invoke("ReminderMinutesBeforeStart", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the options for reminder dialog box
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
/// <summary>
/// Gets and sets whether a reminder should be set for the item
/// </summary>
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
/// <summary>
/// Gets and sets the path of the custom sound to be played for the reminder when the reminder
/// is to play a custom sound. If none is set, then the default sound is played.
/// </summary>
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
/// <summary>
/// Gets and sets the sensitivity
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
/// <summary>
/// Gets and sets a value that indicates the appoointment's first date and time
/// </summary>
public DateTime Start
{
	get
	{
		return (System.DateTime)Invoke("Start", InvokeFlags.Getter);
	}
	set
	{
		Invoke("Start", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the subject or other short description of the item
/// </summary>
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

/// <summary>
/// Cancels an appointment meeting
/// </summary>
public void Cancel()
{
	Invoke("Cancel", InvokeFlags.Method);
}

/// <summary>
/// Clears the recurrence pattern of the recurring appointment or new recurring
/// appointment
/// </summary>
public void ClearRecurrencePattern()
{
	Invoke("ClearRecurrencePattern", InvokeFlags.Method);
}

/// <summary>
/// Copies an item
/// </summary>
public OlAppointment Copy()
{
	return new OlAppointment((ComObject)Invoke("Copy", InvokeFlags.Method));
}

/// <summary>
/// Deletes a requested item
/// </summary>
public void Delete()
{
	Invoke("Delete", InvokeFlags.Method);
}

/// <summary>
/// Displays the specified Outlook item
/// </summary>
public void Display()
{
	Invoke("Display", InvokeFlags.Method);
}

/// <summary>
/// Gets the recurrence pattern of the recurring appointment, or if the appointment is 
/// new, gets a recurrence pattern that can be used
/// </summary>
public OlRecurrencePattern GetRecurrencePattern()
{
	return new OlRecurrencePattern((ComObject)Invoke("GetRecurrencePattern", InvokeFlags.Method));
}

/// <summary>
/// Saves the specified item
/// </summary>
public void Save()
{
	Invoke("Save", InvokeFlags.Method);
}

/// <summary>
/// Sends the specified item
/// </summary>
public void Send()
{
	Invoke("Send", InvokeFlags.Method);
}
	
// end auto-generated properties and methods for the POOM - do not edit
	}
}
