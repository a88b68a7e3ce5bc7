/*
 * Wraps an ADOCE recordset COM object, either created fresh from a version-selected ProgID or
 * adopted from a COM object returned by AdoConnection.Execute or Clone. Navigation, editing and
 * search calls forward their arguments unchanged to the inherited Invoke under the member's name
 * with Method | PropertyGet, and property writes use PropertyPut | PropertyPutRef. The class holds
 * no cursor state of its own, so every read of BOF, EOF, Bookmark or a position asks the component
 * again. Fields and Properties return a new wrapper on each access.
 */
using System;
using Selmelin.CFCOM;

namespace Selmelin.ADOCE
{
	public class AdoRecordset : Selmelin.CFCOM.ComObject
	{
		/// <summary>
		/// Indexed by the integer value of AdoVersionEnum: 0 selects the 3.0 ProgID and 1 selects
		/// the 3.1 ProgID.
		/// </summary>
		private static readonly string[] progID = { "ADOCE.Recordset.3.0", "ADOCE.Recordset.3.1" };

		/// <summary>
		/// Creates a new, unopened recordset object. A version whose integer value is not 0 or 1
		/// throws IndexOutOfRangeException before the base constructor runs.
		/// </summary>
		public AdoRecordset(AdoVersionEnum version) : base(progID[(int)version])
		{
		}

		/// <summary>
		/// Used by Execute, Clone and similar calls: the new wrapper is built on o's handle and o
		/// is then disposed, so callers must not keep using o.
		/// </summary>
		internal AdoRecordset(Selmelin.CFCOM.ComObject o) : base(o.Handle)
		{
			o.Dispose();
		}

		public void AddNew()
		{
			Invoke("AddNew", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void AddNew(string fieldName, object fieldValue)
		{
			Invoke("AddNew", InvokeFlags.Method | InvokeFlags.PropertyGet, fieldName, fieldValue);
		}

		/// <summary>
		/// Both arrays are passed whole as two Invoke arguments; the component pairs names with
		/// values, and no length check happens here.
		/// </summary>
		public void AddNew(string[] fieldNames, object[] fieldValues)
		{
			Invoke("AddNew", InvokeFlags.Method | InvokeFlags.PropertyGet, fieldNames, fieldValues);
		}

		public void CancelUpdate()
		{
			Invoke("CancelUpdate", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public AdoRecordset Clone()
		{
			// The clone comes back as a separate COM object wrapped in its own AdoRecordset.
			return new AdoRecordset((ComObject) Invoke("Clone", InvokeFlags.Method | InvokeFlags.PropertyGet));
		}

		public AdoRecordset Clone(AdoLockTypeEnum lockType)
		{
			return new AdoRecordset((ComObject) Invoke("Clone", InvokeFlags.Method | InvokeFlags.PropertyGet, lockType));
		}

		public void Close()
		{
			Invoke("Close", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void Delete()
		{
			Invoke("Delete", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void Find(string criteria)
		{
			Invoke("Find", InvokeFlags.Method | InvokeFlags.PropertyGet, criteria);
		}

		public void Find(string criteria, int skipRecords, AdoSearchDirectionEnum searchDirection, object start)
		{
			Invoke("Find", InvokeFlags.Method | InvokeFlags.PropertyGet, criteria, skipRecords, searchDirection, start);
		}

		public object[,] GetRows()
		{
			return (object[,]) Invoke("GetRows", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public object[,] GetRows(int rows)
		{
			return (object[,]) Invoke("GetRows", InvokeFlags.Method | InvokeFlags.PropertyGet, rows);
		}

		public object[,] GetRows(int rows, object start, object fields)
		{
			// A null start is replaced by System.Type.Missing, the interop marker for an omitted
			// argument. A null fields argument is passed as it is.
			if(start == null)
				start = System.Type.Missing;
			// The result is unboxed to a two-dimensional object array; any other returned type
			// throws InvalidCastException.
			return (object[,]) Invoke("GetRows", InvokeFlags.Method | InvokeFlags.PropertyGet, rows, start, fields);
		}

		public void Move(int numRecords)
		{
			Invoke("Move", InvokeFlags.Method | InvokeFlags.PropertyGet, numRecords);
		}

		public void Move(int numRecords, object start)
		{
			// Unlike GetRows, start is not substituted, so null is forwarded unchanged.
			Invoke("Move", InvokeFlags.Method | InvokeFlags.PropertyGet, numRecords, start);
		}

		public void MoveFirst()
		{
			Invoke("MoveFirst", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void MoveLast()
		{
			Invoke("MoveLast", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void MoveNext()
		{
			Invoke("MoveNext", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void MovePrevious()
		{
			Invoke("MovePrevious", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void Open(object source)
		{
			Invoke("Open", InvokeFlags.Method | InvokeFlags.PropertyGet, source);
		}

		public void Open(object source, object activeConnection)
		{
			Invoke("Open", InvokeFlags.Method | InvokeFlags.PropertyGet, source, activeConnection);
		}

		public void Open(object source, object activeConnection, AdoCursorTypeEnum cursorType, AdoLockTypeEnum lockType, AdoCommandEnum options)
		{
			// The three enum arguments are passed boxed as their enum types; their numeric values
			// are what reach the component.
			Invoke("Open", InvokeFlags.Method | InvokeFlags.PropertyGet, source, activeConnection, cursorType, lockType, options);
		}

		public void Requery()
		{
			Invoke("Requery", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void RollbackTrans()
		{
			Invoke("RollbackTrans", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void Seek(object[] keyValues)
		{
			Invoke("Seek", InvokeFlags.Method | InvokeFlags.PropertyGet, keyValues);
		}

		public void Seek(object[] keyValues, AdoSeekEnum seekOption)
		{
			Invoke("Seek", InvokeFlags.Method | InvokeFlags.PropertyGet, keyValues, seekOption);
		}

		public bool Supports(AdoCursorOptionEnum cursorOptions)
		{
			// The component's answer must come back as a boxed bool, or the unboxing throws
			// InvalidCastException.
			return (bool) Invoke("Supports", InvokeFlags.Method | InvokeFlags.PropertyGet, cursorOptions);
		}

		public void Update()
		{
			Invoke("Update", InvokeFlags.Method | InvokeFlags.PropertyGet);
		}

		public void Update(string fieldName, object fieldValue)
		{
			Invoke("Update", InvokeFlags.Method | InvokeFlags.PropertyGet, fieldName, fieldValue);
		}

		public void Update(string[] fieldNames, object[] fieldValues)
		{
			Invoke("Update", InvokeFlags.Method | InvokeFlags.PropertyGet, fieldNames, fieldValues);
		}
        
		// Properties
		public int AbsolutePage
		{
			get
			{
				return (int) Invoke("AbsolutePage", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("AbsolutePage", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public int AbsolutePosition
		{
			get
			{
				return (int) Invoke("AbsolutePosition", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("AbsolutePosition", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public object ActiveConnection
		{
			get
			{
				// Returned as raw object and not wrapped in AdoConnection, so callers get whatever
				// Invoke yields.
				return Invoke("ActiveConnection", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("ActiveConnection", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public bool BOF
		{
			get
			{
				// Each read asks the component for the current cursor position; a loop testing EOF
				// or BOF makes one Invoke per test.
				return (bool) Invoke("BOF", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
        
		public object Bookmark
		{
			get
			{
				return Invoke("Bookmark", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Bookmark", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public int CacheSize
		{
			get
			{
				return (int) Invoke("CacheSize", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("CacheSize", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public AdoCursorTypeEnum CursorType
		{
			get
			{
				return (AdoCursorTypeEnum) Invoke("CursorType", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("CursorType", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public AdoEditModeEnum EditMode
		{
			get
			{
				return (AdoEditModeEnum) Invoke("EditMode", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
        
		public bool EOF
		{
			get
			{
				return (bool) Invoke("EOF", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
        
		public AdoFields Fields
		{
			get
			{
				// Each access invokes again and builds a new AdoFields, so code such as
				// rs.Fields["x"] inside a loop creates a fresh collection wrapper every pass.
				return new AdoFields((ComObject) Invoke("Fields", InvokeFlags.Method | InvokeFlags.PropertyGet));
			}
		}
        
		public object Filter
		{
			get
			{
				// Kept as object with no cast, so a criteria string and any other filter value
				// pass through alike.
				return Invoke("Filter", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Filter", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public string Index
		{
			get
			{
				return (string) Invoke("Index", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Index", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		public AdoLockTypeEnum LockType
		{
			get
			{
				return (AdoLockTypeEnum) Invoke("LockType", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("LockType", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public int PageCount
		{
			get
			{
				return (int) Invoke("PageCount", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
        
		public int PageSize
		{
			get
			{
				return (int) Invoke("PageSize", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("PageSize", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}
        
		public AdoProperties Properties
		{
			get
			{
				return new AdoProperties((ComObject) Invoke("Properties", InvokeFlags.Method | InvokeFlags.PropertyGet));
			}
		}

		public int RecordCount
		{
			get
			{
				return (int) Invoke("RecordCount", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
        
		public string Source
		{
			get
			{
				return (string) Invoke("Source", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}

			set
			{
				Invoke("Source", InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
			}
		}

		/// <summary>
		/// Read-only here, whereas AdoConnection.State also has a setter.
		/// </summary>
		public AdoObjectStateEnum State
		{
			get
			{
				return (AdoObjectStateEnum) Invoke("State", InvokeFlags.Method | InvokeFlags.PropertyGet);
			}
		}
	}

}
