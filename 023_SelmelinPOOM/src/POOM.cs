/*
 * Declares the enumerations used by the typed wrappers. Members without a value count up from 0,
 * or from the previous member's value.
 */
using Selmelin.CFCOM;


namespace Selmelin.POOM
{
	// OlBusyStatus
	public enum OlBusyStatus
	{
		olFree,
		olTentative,
		olBusy,
		olOutOfOffice,
	}
	
	// OlCurrentCity
	public enum OlCurrentCity
	{
		olHomeCity,
		olVisitingCity,
	}
	
	// OlDaysOfWeek
	public enum OlDaysOfWeek
	{
		/// <summary>
		/// Each day is a single bit so that days can be combined. All seven ORed together give
		/// 0x7F, which is 127.
		/// </summary>
		olSunday = 0x00000001,
		olMonday = 0x00000002,
		olTuesday = 0x00000004,
		olWednesday = 0x00000008,
		olThursday = 0x00000010,
		olFriday = 0x00000020,
		olSaturday = 0x00000040,
	}
	
	// OlDefaultFolders
	public enum OlDefaultFolders
	{
		olFolderCalendar = 9,
		olFolderContacts = 10,
		olFolderTasks = 13,
		olFolderCities = 101,
		olFolderInfrared = 102,
	}
	
	// OlImportance
	public enum OlImportance
	{
		olImportanceLow,
		olImportanceNormal,
		olImportanceHigh,
	}
	
	// OlItemType
	public enum OlItemType
	{
		olAppointmentItem = 1,
		/// <summary>
		/// These count on from olAppointmentItem = 1, so olContactItem is 2 and olTaskItem is 3.
		/// </summary>
		olContactItem,
		olTaskItem,
		olCityItem = 102,
	}
	
	// OlMeetingStatus
	public enum OlMeetingStatus
	{
		olNonMeeting,
		olMeeting,
	}
	
	// OlRecurrenceType
	public enum OlRecurrenceType
	{
		olRecursDaily,
		olRecursWeekly,
		olRecursMonthly,
		olRecursMonthNth,
		/// <summary>
		/// This value is set explicitly, so 4 is left unnamed and olRecursYearNth follows as 6.
		/// </summary>
		olRecursYearly = 5,
		olRecursYearNth,
	}
	
	// OlReminderOptions
	public enum OlReminderOptions
	{
		olLED = 0x00000001,
		olVibrate = 0x00000002,
		olDialog = 0x00000004,
		olSound = 0x00000008,
		olRepeat = 0x00000010,
	}
	
	// OlSensitivity
	public enum OlSensitivity
	{
		olNormal,
		olPrivate = 2,
	}
}
