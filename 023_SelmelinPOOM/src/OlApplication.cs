using Selmelin.CFCOM;

namespace Selmelin.POOM
{
	public class OlApplication : ComObject
	{
		/// <summary>
		/// Creates a new OlApplication instance attached to the Pocket Outlook 
		/// application.
		/// </summary>
		public OlApplication() : base("PocketOutlook.Application")
		{
		}

		/// <summary>
		/// Creates a new OlApplication instance attached to the given COM object.
		/// Internal use only because the ComObject may not be the right type.
		/// The original COM object passed in will be release'd.
		/// </summary>
		/// <param name="o">the COM object to attach to</param>
		public OlApplication(ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}
	
// auto-generated properties and methods for the POOM - do not edit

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
/// Index number of the current city
/// </summary>
public OlCurrentCity CurrentCityIndex
{
	get
	{
		return (OlCurrentCity)Invoke("CurrentCityIndex", InvokeFlags.Getter);
	}
	set
	{
		Invoke("CurrentCityIndex", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets the user's home city
/// </summary>
public OlCity HomeCity
{
	get
	{
		return new OlCity((ComObject)Invoke("HomeCity", InvokeFlags.Getter));
	}
	set
	{
		Invoke("HomeCity", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Tells whether the current application object is outlook compatible
/// </summary>
public bool OutlookCompatible
{
	get
	{
		return (bool)Invoke("OutlookCompatible", InvokeFlags.Getter);
	}
}
/// <summary>
/// Gets the PocketOutlook version
/// </summary>
public string Version
{
	get
	{
		return (string)Invoke("Version", InvokeFlags.Getter);
	}
}
/// <summary>
/// Gets the user's visiting city
/// </summary>
public OlCity VisitingCity
{
	get
	{
		return new OlCity((ComObject)Invoke("VisitingCity", InvokeFlags.Getter));
	}
	set
	{
		Invoke("VisitingCity", InvokeFlags.Setter, value);
	}
}

/// <summary>
/// Creates a new item
/// </summary>
public ComObject CreateItem(OlItemType type)
{
	return Helpers.DowncastItem((ComObject)Invoke("CreateItem", InvokeFlags.Method, type));
}

/// <summary>
/// Returns the requested default folder
/// </summary>
public OlFolder GetDefaultFolder(OlDefaultFolders folder)
{
	return new OlFolder((ComObject)Invoke("GetDefaultFolder", InvokeFlags.Method, folder));
}

/// <summary>
/// Retrieves the specified item
/// </summary>
public ComObject GetItemFromOid(int oid)
{
	return Helpers.DowncastItem((ComObject)Invoke("GetItemFromOid", InvokeFlags.Method, oid));
}

/// <summary>
/// Gets a TimeZone object that represents the time zone information for the time 
/// zone specified by the requested index
/// </summary>
public OlTimeZone GetTimeZoneFromIndex(int index)
{
	return new OlTimeZone((ComObject)Invoke("GetTimeZoneFromIndex", InvokeFlags.Method, index));
}

/// <summary>
/// Logs off the current profile by removing all Contact, Appointment, and Task items 
/// from memory and closing the database
/// </summary>
public void Logoff()
{
	Invoke("Logoff", InvokeFlags.Method);
}

/// <summary>
/// Initializes Pocket Outlook's interface to enable OLE automation
/// </summary>
public void Logon()
{
	Invoke("Logon", InvokeFlags.Method);
}

/// <summary>
/// Initializes Pocket Outlook's interface to enable OLE automation specifying a window 
/// handle for the display
/// </summary>
public void Logon(int hwnd)
{
	Invoke("Logon", InvokeFlags.Method, hwnd);
}

/// <summary>
/// Receives an item from another Pocket PC via infrared
/// </summary>
public void ReceiveFromInfrared()
{
	Invoke("ReceiveFromInfrared", InvokeFlags.Method);
}
	
// end auto-generated properties and methods for the POOM - do not edit
	}
}
