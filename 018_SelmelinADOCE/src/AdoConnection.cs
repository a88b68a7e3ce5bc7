/*
 * Wraps an ADOCE connection COM object, forwarding every method and property to the inherited
 * Invoke by member name. Reads pass Method | PropertyGet and writes pass PropertyPut |
 * PropertyPutRef. Results come back as object and are cast or unboxed to the declared type, so a
 * returned value of another type fails with InvalidCastException. Execute, Errors and Properties
 * return other wrappers built on the COM object that Invoke returns, which is how a caller moves
 * from a connection to recordsets and collections.
 */
using System;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{

	public class AdoConnection : Selmelin.CFCOM.ComObject
	{
		/// <summary>
		/// Indexed by the integer value of AdoVersionEnum: 0 selects the 3.0 ProgID and 1 selects
		/// the 3.1 ProgID.
		/// </summary>
		private static readonly string[] progID = { "ADOCE.Connection.3.0", "ADOCE.Connection.3.1" };

		/// <summary>
		/// The array lookup runs before the base constructor, so a version whose integer value is
		/// not 0 or 1 throws IndexOutOfRangeException and no COM object is created.
		/// </summary>
		public AdoConnection(AdoVersionEnum version) : base(progID[(int)version])
		{
		}

		public int BeginTrans()
		{
			return (int) Invoke("BeginTrans", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void Close()
		{
			Invoke("Close", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void CommitTrans()
		{
			Invoke("CommitTrans", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public AdoRecordset Execute(string commandText)
		{
			// If Invoke returned null, the cast would give null and the AdoRecordset constructor
			// would throw NullReferenceException when it reads o.Handle.
			return new AdoRecordset((ComObject) Invoke("Execute", InvokeFlags.Method | InvokeFlags.PropertyGet, commandText));
		}

		public AdoRecordset Execute(string commandText, out int recordsAffected)
		{
			// The OutParameter starts at 0 and is passed after the command text so the component
			// can write the affected-row count into it. It is read only after Invoke returns, and
			// unboxing throws if the written value is not an int.
			Selmelin.CFCOM.OutParameter p = new Selmelin.CFCOM.OutParameter(0);
			AdoRecordset rec = new AdoRecordset((ComObject) Invoke("Execute", InvokeFlags.Method | InvokeFlags.PropertyGet, commandText, p));
			recordsAffected = (int) p.Value;
			return rec;
		}

		public void Open(string connectionString)
		{
			Invoke("Open", InvokeFlags.Method | InvokeFlags.PropertyGet, connectionString);
		}

		public void Open(string connectionString, string userID, string password)
		{ 
			Invoke("Open", InvokeFlags.Method | InvokeFlags.PropertyGet, connectionString, userID, password);
		}

		public void RollbackTrans()
		{
			Invoke("RollbackTrans", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public int Attributes
		{
			get
			{
				return (int) Invoke("Attributes", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				// Setters pass PropertyPut | PropertyPutRef together, the same pair every writable
				// property in these wrappers uses, with the boxed value as the only argument.
				Invoke("Attributes", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public string ConnectionString
		{
			get
			{
				return (string) Invoke("ConnectionString", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("ConnectionString", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public AdoCursorLocationEnum CursorLocation
		{
			get
			{
				return (AdoCursorLocationEnum) Invoke("CursorLocation", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("CursorLocation", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public string DefaultDatabase
		{
			get
			{
				return (string) Invoke("DefaultDatabase", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("DefaultDatabase", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public AdoErrors Errors
		{
			get
			{
				// Each read calls Invoke again and builds a new AdoErrors wrapper; nothing is
				// cached, so hold on to the result when reading it repeatedly.
				return new AdoErrors((ComObject) Invoke("Errors", InvokeFlags.Method | InvokeFlags.PropertyGet));
			}
		}

		public AdoIsolationLevelEnum IsolationLevel
		{
			get
			{
				return (AdoIsolationLevelEnum) Invoke("IsolationLevel", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("IsolationLevel", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public AdoConnectModeEnum Mode
		{
			get
			{
				return (AdoConnectModeEnum) Invoke("Mode", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Mode", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public AdoProperties Properties
		{
			get
			{
				return new AdoProperties((ComObject) Invoke("Properties", InvokeFlags.Method | InvokeFlags.PropertyGet));
			}
		}

		public string Provider
		{
			get
			{
				return (string) Invoke("Provider", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Provider", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public AdoObjectStateEnum State
		{
			get
			{
				return (AdoObjectStateEnum) Invoke("State", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("State", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}

		}

		public string Version
		{
			get
			{
				return (string) Invoke("Version", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
	}

}
