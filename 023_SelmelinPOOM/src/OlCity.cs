using Selmelin.CFCOM;

namespace Selmelin.POOM
{
	public class OlCity : ComObject
	{
		/// <summary>
		/// Creates a new OlCity instance attached to the given COM object.
		/// Internal use only because the ComObject may not be the right type.
		/// The original COM object passed in will be release'd.
		/// </summary>
		/// <param name="o">the COM object to attach to</param>
		public OlCity(ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}
	
// auto-generated properties and methods for the POOM - do not edit

/// <summary>
/// Gets and sets a four-letter designator (call letters) of the nearest airport with scheduled commercial flights to the current city
/// </summary>
public string AirportCode
{
	get
	{
		return (string)Invoke("AirportCode", InvokeFlags.Getter);
	}
	set
	{
		Invoke("AirportCode", InvokeFlags.Setter, value);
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
/// Gets and sets the three-digit code for the area in which a particular city is located
/// </summary>
public string AreaCode
{
	get
	{
		return (string)Invoke("AreaCode", InvokeFlags.Getter);
	}
	set
	{
		Invoke("AreaCode", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the country in which a particular city is located
/// </summary>
public string Country
{
	get
	{
		return (string)Invoke("Country", InvokeFlags.Getter);
	}
	set
	{
		Invoke("Country", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the code required for calling phone numbers located in the country
/// </summary>
public string CountryPhoneCode
{
	get
	{
		return (string)Invoke("CountryPhoneCode", InvokeFlags.Getter);
	}
	set
	{
		Invoke("CountryPhoneCode", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets a value indicating whether the time zone is stored in the read-only memory
/// </summary>
public bool InROM
{
	get
	{
		return (bool)Invoke("InROM", InvokeFlags.Getter);
	}
	set
	{
		Invoke("InROM", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the latitude of the city
/// </summary>
public int Latitude
{
	get
	{
		return (int)Invoke("Latitude", InvokeFlags.Getter);
	}
	set
	{
		Invoke("Latitude", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the longitude of the city
/// </summary>
public int Longitude
{
	get
	{
		return (int)Invoke("Longitude", InvokeFlags.Getter);
	}
	set
	{
		Invoke("Longitude", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the name of the city
/// </summary>
public string Name
{
	get
	{
		return (string)Invoke("Name", InvokeFlags.Getter);
	}
	set
	{
		Invoke("Name", InvokeFlags.Setter, value);
	}
}
/// <summary>
/// Gets and sets the index number of the time zone
/// </summary>
public int TimezoneIndex
{
	get
	{
		return (int)Invoke("TimezoneIndex", InvokeFlags.Getter);
	}
	set
	{
		Invoke("TimezoneIndex", InvokeFlags.Setter, value);
	}
}

/// <summary>
/// Copies the object
/// </summary>
public OlCity Copy()
{
	return new OlCity((ComObject)Invoke("Copy", InvokeFlags.Method));
}

/// <summary>
/// Deletes the object
/// </summary>
public void Delete()
{
	Invoke("Delete", InvokeFlags.Method);
}

/// <summary>
/// Saves the object
/// </summary>
public void Save()
{
	Invoke("Save", InvokeFlags.Method);
}
	
// end auto-generated properties and methods for the POOM - do not edit
	}
}
