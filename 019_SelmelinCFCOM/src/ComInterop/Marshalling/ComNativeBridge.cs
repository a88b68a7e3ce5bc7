namespace ComInterop.Marshalling
{
	using System;
	using System.Collections;
	using System.Reflection;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	using Selmelin.CFCOM;

	/// <summary>
	/// Static-only bridge over the ordinal exports of the native library. Each wrapper returns the
	/// native status code unchanged, except the string and Guid readers, which discard it.
	/// </summary>
	internal class ComNativeBridge
	{
		private const ushort VT_EMPTY		= 0x0000;
		private const ushort VT_NULL		= 0x0001;
		private const ushort VT_I2			= 0x0002;
		private const ushort VT_I4			= 0x0003;
		private const ushort VT_R4			= 0x0004;
		private const ushort VT_R8			= 0x0005;
		private const ushort VT_CY			= 0x0006;
		private const ushort VT_DATE		= 0x0007;
		private const ushort VT_BSTR		= 0x0008;
		private const ushort VT_DISPATCH	= 0x0009;
		private const ushort VT_ERROR		= 0x000a;
		private const ushort VT_BOOL		= 0x000b;
		private const ushort VT_VARIANT		= 0x000c;
		private const ushort VT_DECIMAL		= 0x000e;
		private const ushort VT_UI1			= 0x0011;
		private const ushort VT_ARRAY		= 0x2000;

		/// <summary>
		/// Maps an interface Guid to the ComObject subtype used to wrap pointers that report that
		/// Guid. Access is serialised by locking this table.
		/// </summary>
		private static Hashtable _registeredTypes = new Hashtable();

		/// <summary>
		/// Entry points are bound by ordinal, so each "#n" must match the native export table.
		/// Overloads that share an ordinal differ only in how the value argument is marshalled.
		/// </summary>
		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#1")]
		private static extern int O_CreateVariant(uint type, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#2")]
		private static extern int O_Free(IntPtr memory);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref byte value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref short value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref int value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref long value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref float value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref double value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref decimal value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, string value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, IntPtr value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, ref IntPtr value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, byte[] value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#3")]
		private static extern int O_UpdateVariant(ushort type, int[] value, uint size, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref byte value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref short value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref int value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref long value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref float value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref double value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref decimal value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, IntPtr value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, ref IntPtr value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, byte[] value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#4")]
		private static extern int O_GetVariant(IntPtr variant, out ushort type, int[] value, ref uint size);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#5")]
		private static extern int O_Dispose(IntPtr handle);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#6")]
		private static extern int O_GetElement(IntPtr array, int[] indeces, int indecesLength, IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#7")]
		private static extern int O_GetElement(IntPtr array, int[] indeces, int indecesLength, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#8")]
		private static extern int O_CreateByName(string progID, out IntPtr iDispatch);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#9")]
		private static extern int O_Invoke(IntPtr iDispatch, string name, ushort flags, IntPtr arguments, out IntPtr result, out IntPtr exceptionInfo);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#10")]
		private static extern int O_GetProperty(IntPtr iDispatch, out IntPtr result);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#11")]
		private static extern int O_EnumerateEvents(IntPtr iDispatch, out IntPtr iDispatchEvents);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#12")]
		private static extern int O_ReleaseInterface(IntPtr iDispatch);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#13")]
		private static extern int O_RemoveEvent(IntPtr iDispatchEvents);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#14")]
		private static extern int O_ReleaseDispatch(IntPtr iDispatch);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#15")]
		private static extern int O_GetErrorString(int hr, out IntPtr description);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#16")]
		private static extern int O_EventGetID(IntPtr iDispatchEvents, IntPtr iDispatch, out uint id);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#17")]
		private static extern int O_EventRegister(IntPtr iDispatchEvents, uint id);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#18")]
		private static extern int O_CreateEvent(IntPtr eventClass, string procName, out IntPtr iDispatchEvent, out IntPtr eventHandle);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#19")]
		private static extern int O_DispatchGetIDsOfNames(IntPtr iDispatch, out IntPtr GUID, IntPtr name);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#19")]
		private static extern int O_DispatchGetIDsOfNames(IntPtr iDispatch, IntPtr GUID, byte[] iid);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#20")]
		private static extern int O_RegisterName(string name);

		/// <summary>
		/// Private constructor, because the type has only static members.
		/// </summary>
		private ComNativeBridge()
		{
		}

		internal static int DisposeHandle(IntPtr handle)
		{
			return O_Dispose(handle);
		}

		/// <summary>
		/// Reads one element of a one-dimensional array variant into memory the caller supplies.
		/// The index goes to the native side as a one-entry index array.
		/// </summary>
		internal static int InvokeWithInt(IntPtr arrayVariant, int index, IntPtr dataPtr)
		{
			int[] indeces = new int[1];
			indeces[0] = index;
			return O_GetElement(arrayVariant, indeces, 1, dataPtr);
		}
		/// <summary>
		/// Like InvokeWithInt, but uses ordinal #7, which hands back a variant pointer instead of
		/// filling caller memory.
		/// </summary>
		internal static int InvokeWithIntOut(IntPtr arrayVariant, int index, out IntPtr dataPtr)
		{
			int[] indeces = new int[1];
			indeces[0] = index;
			return O_GetElement(arrayVariant, indeces, 1, out dataPtr);
		}

		internal static int OpenByName(string progID, out IntPtr iDispatch)
		{
			return O_CreateByName(progID, out iDispatch);
		}

		internal static int InvokeNamedSafe(IntPtr iDispatch, string name, ushort flags, IntPtr parameters, out IntPtr retVal, out IntPtr excepInfo)
		{
			return O_Invoke(iDispatch, name, flags, parameters, out retVal, out excepInfo);
		}

		internal static int ResolveInterface(IntPtr iDispatch, out IntPtr retVal)
		{
			return O_GetProperty(iDispatch, out retVal);
		}

		internal static int ResolveHandle(IntPtr iDispatch, out IntPtr iDispatchEvents)
		{
			return O_EnumerateEvents(iDispatch, out iDispatchEvents);
		}

		internal static int ReleaseInterface(IntPtr iDispatch)
		{
			return O_ReleaseInterface(iDispatch);
		}

		internal static int DisconnectRef(IntPtr iDispatchEvents)
		{
			return O_RemoveEvent(iDispatchEvents);
		}

		internal static int ShutdownRef(IntPtr iDispatch)
		{
			return O_ReleaseDispatch(iDispatch);
		}

		/// <summary>
		/// Returns null when the native side gives no text. The text is copied into a managed
		/// string before O_Free releases the native buffer; reversing the order would read freed
		/// memory.
		/// </summary>
		internal static string ReadStringFromId(int hr)
		{
			string description = null;
			IntPtr unmanagedDescription = IntPtr.Zero;
			// The status code is ignored; a failed call is detected by the pointer staying zero.
			O_GetErrorString(hr, out unmanagedDescription);
			if(unmanagedDescription != IntPtr.Zero)
			{
				description = Marshal.PtrToStringUni(unmanagedDescription);
				O_Free(unmanagedDescription);
			}
			return description;
		}

		internal static int GetTypeFlagsOut(IntPtr iDispatchEvents, IntPtr iDispatch, out uint id)
		{
			return O_EventGetID(iDispatchEvents, iDispatch, out id);
		}

		internal static int SetFlagsValue(IntPtr iDispatchEvents, uint id)
		{
			return O_EventRegister(iDispatchEvents, id);
		}

		internal static int LookupMemberOut(IntPtr eventClass, string procName, out IntPtr iDispatchEvent, out IntPtr eventHandle)
		{
			return O_CreateEvent(eventClass, procName, out iDispatchEvent, out eventHandle);
		}

		/// <summary>
		/// Never returns null: a missing or empty name becomes String.Empty. Passing IntPtr.Zero as
		/// the last argument selects the string form of ordinal #19.
		/// </summary>
		internal static string ReadBstr(IntPtr iDispatch)
		{
			IntPtr unmanaged = IntPtr.Zero;
			O_DispatchGetIDsOfNames(iDispatch, out unmanaged, IntPtr.Zero);
			string name = null;
			if(unmanaged != IntPtr.Zero)
			{
				name = Marshal.PtrToStringUni(unmanaged);
				O_Free(unmanaged);
			}
			if(name == null || name.Equals(String.Empty))
			{
				name = String.Empty;
			}
			return name;
		}

		/// <summary>
		/// The native side fills the 16-byte buffer. If it leaves the buffer untouched, the result
		/// is Guid.Empty.
		/// </summary>
		internal static Guid ReadGuid(IntPtr iDispatch)
		{			
			byte[] iid = new byte[16];
			O_DispatchGetIDsOfNames(iDispatch, IntPtr.Zero, iid);
			Guid result = new Guid(iid);
			if(result.Equals(Guid.Empty))
			{
				result = Guid.Empty;
			}
			return result;
		}

		internal static int RegisterNameValue(string val)
		{
			return O_RegisterName(val);
		}

		/// <summary>
		/// Registrations for Guid.Empty, or for types not derived from ComObject, are ignored. A
		/// later registration for the same Guid replaces the earlier one.
		/// </summary>
		internal static void RegisterComClass(Guid iid, Type t)
		{
			lock(_registeredTypes)
			{
				if((iid != Guid.Empty) && ((typeof(ComObject)).IsAssignableFrom(t)))
				{
					_registeredTypes[iid] = t;
				}
			}
		}

		/// <summary>
		/// Always returns an object. An unregistered Guid, a missing constructor or a throwing
		/// constructor all fall back to a plain ComObject around the same pointer.
		/// </summary>
		internal static ComObject CreateComObject(IntPtr dispatch)
		{
			ComObject o = null;
			lock(_registeredTypes)
			{
				try 
				{
					// When nothing is registered, the native Guid lookup is skipped entirely.
					Type t = (_registeredTypes.Count == 0) ? null : (Type)_registeredTypes[ReadGuid(dispatch)];
					if(t != null)
					{
						// A public constructor taking IntPtr is preferred over one taking Int32.
						ConstructorInfo info = t.GetConstructor(
							BindingFlags.Public | BindingFlags.Instance,
							null,
							new Type[]{typeof(IntPtr)},
							null);
						if(info != null)
						{
							o = (ComObject)info.Invoke(new object[]{dispatch});
						}
						else
						{
							// Fall back to a constructor taking the handle as an Int32
							info = t.GetConstructor(
								BindingFlags.Public | BindingFlags.Instance,
								null,
								new Type[]{typeof(Int32)},
								null);
							if(info != null)
							{
								o = (ComObject)info.Invoke(new object[]{((IntPtr)dispatch).ToInt32()});
							}
						}
					}
				}
				catch(Exception)
				{
				}
				if(o == null)
				{
					o = new ComObject(dispatch);
				}
			}
			return o;
		}

		/// <summary>
		/// Converts between DateTime ticks and OLE Automation dates, where the whole part counts
		/// days from the OLE base and the fraction is the time of day.
		/// </summary>
		private class OleDateConverter
		{
			private const long TicksPerMillisecond				= 10000;
			private const long TicksPerSecond					= TicksPerMillisecond * 1000;
			private const long TicksPerMinute					= TicksPerSecond * 60;
			private const long TicksPerHour						= TicksPerMinute * 60;
			private const long TicksPerDay						= TicksPerHour * 24;
			private const int MillisPerSecond					= 1000;
			private const int MillisPerMinute					= MillisPerSecond * 60;
			private const int MillisPerHour						= MillisPerMinute * 60;
			private const int MillisPerDay						= MillisPerHour * 24;
			private const int DaysPerYear						= 365;
			private const int DaysPer4Years						= DaysPerYear * 4 + 1;          // 1461
			private const int DaysPer100Years					= DaysPer4Years * 25 - 1;       // 36524
			private const int DaysPer400Years					= DaysPer100Years * 4 + 1;      // 146097
			/// <summary>
			/// 146097*4 + 36524*3 - 367 = 693593 days.
			/// </summary>
			private const int DaysTo1899						= DaysPer400Years * 4 + DaysPer100Years * 3 - 367;
			private const int DaysTo10000						= DaysPer400Years * 25 - 366;   // 3652059
			private const long MaxTicks							= DaysTo10000 * TicksPerDay - 1;
			private const long MaxMillis						= (long)DaysTo10000 * MillisPerDay;
			/// <summary>
			/// 693593 days expressed in ticks, the distance from tick zero to the OLE base.
			/// </summary>
			private const long DoubleDateOffset					= DaysTo1899 * TicksPerDay;
			/// <summary>
			/// 36524 - 365 = 36159 days, in ticks.
			/// </summary>
			private const long OADateMinAsTicks					= (DaysPer100Years - DaysPerYear) * TicksPerDay;
			private const long OADateMaxAsTicks					= MaxTicks;
			private const double OADateMinAsDouble				= -657435.0;
			private const double OADateMaxAsDouble				= 2958466.0;

			private OleDateConverter()
			{
			}

			// The Compact Framework doesn't have its own double to DateTime conversion functions
			public static double ToOleDate(long ticks)
			{
				// Zero ticks maps to 0.0 instead of being shifted like other small values.
				if (ticks == 0) 
				{
					return 0.0;
				}
				// Values under one day count as a bare time of day. They are moved onto the base
				// day, so the result lies between 0 and 1.
				if (ticks < TicksPerDay)
				{
					ticks += 599264352000000000L;
				}
				// Ticks below this threshold produce 0.0 rather than a negative date.
				if (ticks < 31241376000000000L) 
				{                               
					return (0.0);
				}
				long millis = (ticks - 599264352000000000L) / TicksPerMillisecond;
				// OLE dates keep the fraction positive for negative days, so the value is
				// refolded. Example: -0.5 day gives millis -43200000 and frac -43200000, so millis
				// -= 43200000*2 yields -129600000, which is -1.5.
				if (millis < 0) 
				{
					long frac = millis % MillisPerDay;
					if (frac != 0) 
                    {
						millis -= (MillisPerDay + frac) * 2;
					}
				}
				return (millis / (double)MillisPerDay);
			}

			public static long FromOleDate(double value)
			{
				// Inputs outside the OLE range are clamped to the range limits instead of
				// throwing.
				if (value <= OADateMinAsDouble) 
				{
					return OADateMinAsTicks;
				}
				if (value >= OADateMaxAsDouble) 
				{
					return OADateMaxAsTicks;
				}
				// Conversion to long will not cause an overflow here, as at this point the "value" is in between OADateMinAsDouble and OADateMaxAsDouble
				long millis = (long)(value * MillisPerDay + (value >= 0 ? 0.5 : -0.5));
				// Undoes the refold from ToOleDate. Example: -1.5 gives millis -129600000, and %
				// gives -43200000, so subtracting -86400000 yields -43200000, which is -0.5 day.
				if (millis < 0) 
				{
					millis -= (millis % MillisPerDay) * 2;
				}							   
				// Moves the count from the OLE base to the DateTime origin.
				millis += DoubleDateOffset / TicksPerMillisecond;
				// Results before tick zero are clamped to 0.
				if (millis < 0) 
				{
					return 0;
				}
				// Results at or beyond the end of year 9999 are clamped to the largest tick value.
				if (millis >= MaxMillis) 
				{
					return OADateMaxAsTicks;
				}
				return millis * TicksPerMillisecond;
			}
		}
	}
}
