/*
 * Bridges managed code to a native library reached by export ordinal, with COM dispatch objects,
 * enumerators and variants passed around as IntPtr handles. WrapVariant turns a managed value into
 * a native variant and UnwrapVariant turns one back, and both recurse for arrays and by-reference
 * slots. Dispatch values that are read back become ComObject instances through CreateComObject.
 * That method looks up a lock-guarded table filled by RegisterComClass, so only classes registered
 * before the read are matched, and anything else gets a plain ComObject. Strings allocated by the
 * native side are copied out and then freed through #2, and dates pass through a nested tick and
 * OLE date converter.
 */
namespace ComInterop.Marshalling
{
	using System;
	using System.Collections;
	using System.Reflection;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	using Selmelin.CFCOM;

	internal class ComNativeBridge
	{
		/// <summary>
		/// These are OLE Automation VARTYPE codes. VT_ARRAY and VT_BYREF are flag bits OR-ed onto
		/// an element type, so VT_ARRAY | VT_UI1 is 0x2011.
		/// </summary>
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
		/// Maps an interface Guid to a ComObject subclass. Both readers and writers lock on the
		/// table itself, and a later registration for the same Guid replaces the earlier one.
		/// </summary>
		private static Hashtable _registeredTypes = new Hashtable();

		/// <summary>
		/// A "#n" entry point binds the export by ordinal, not by name.
		/// </summary>
		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#1")]
		private static extern int O_CreateVariant(uint type, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#2")]
		private static extern int O_Free(IntPtr memory);

		/// <summary>
		/// Each O_UpdateVariant overload binds ordinal #3 and differs only in how the value
		/// argument is marshalled. The size argument gives the byte count, or the rank times 4 for
		/// the int[] form that array variants use.
		/// </summary>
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

		/// <summary>
		/// Each O_GetVariant overload binds ordinal #4 and reports the type and size. The IntPtr
		/// overload is called with IntPtr.Zero and a size of 0 to probe before any buffer is
		/// passed.
		/// </summary>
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
		private static extern int O_PutElement(IntPtr array, int[] indeces, int indecesLength, IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#7")]
		private static extern int O_GetElement(IntPtr array, int[] indeces, int indecesLength, out IntPtr variant);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#8")]
		private static extern int O_CreateByName(string progID, out IntPtr iDispatch);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#9")]
		private static extern int O_Invoke(IntPtr iDispatch, string name, ushort flags, IntPtr arguments, out IntPtr result, out IntPtr exceptionInfo);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#10")]
		private static extern int O_NewEnum(IntPtr iDispatch, out IntPtr enumerator);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#11")]
		private static extern int O_EnumNext(IntPtr enumerator, out IntPtr item);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#12")]
		private static extern int O_EnumReset(IntPtr enumerator);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#13")]
		private static extern int O_AddRef(IntPtr iDispatch);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#14")]
		private static extern int O_Release(IntPtr iDispatch);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#15")]
		private static extern int O_GetErrorString(int hr, out IntPtr description);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#16")]
		private static extern int O_Advise(IntPtr iDispatch, IntPtr hwnd, out uint cookie);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#17")]
		private static extern int O_Unadvise(IntPtr iDispatch, uint cookie);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#18")]
		private static extern int O_CreateControl(IntPtr parent, string progID, out IntPtr hwnd, out IntPtr iDispatch);

		/// <summary>
		/// Ordinal #19 has two forms: one hands back a native string pointer, the other fills a
		/// 16-byte buffer.
		/// </summary>
		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#19")]
		private static extern int O_GetInterface(IntPtr iDispatch, out IntPtr name, IntPtr iid);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#19")]
		private static extern int O_GetInterface(IntPtr iDispatch, IntPtr name, byte[] iid);

		[DllImport("Selmelin.CFCOM.1632.dll", EntryPoint = "#20")]
		private static extern int O_RegisterName(string name);

		/// <summary>
		/// The private constructor leaves only the static members for use.
		/// </summary>
		private ComNativeBridge()
		{
		}

		/// <summary>
		/// Frees a handle through #5, the same call WrapVariant and UnwrapVariant use on
		/// intermediate variants.
		/// </summary>
		internal static int DisposeHandle(IntPtr handle)
		{
			return O_Dispose(handle);
		}

		/// <summary>
		/// Sets one element of a one-dimensional array variant to the given variant.
		/// The index goes to the native side as a one-entry index array.
		/// </summary>
		internal static int PutElement(IntPtr arrayVariant, int index, IntPtr element)
		{
			// A one-dimensional index is sent as a one-entry array with length 1.
			int[] indeces = new int[1];
			indeces[0] = index;
			return O_PutElement(arrayVariant, indeces, 1, element);
		}
		/// <summary>
		/// Like PutElement, but uses ordinal #7, which hands back a new variant holding the element
		/// instead of setting it.
		/// </summary>
		internal static int GetElement(IntPtr arrayVariant, int index, out IntPtr element)
		{
			int[] indeces = new int[1];
			indeces[0] = index;
			return O_GetElement(arrayVariant, indeces, 1, out element);
		}

		/// <summary>
		/// This wrapper and the thin ones below pass their arguments straight to an ordinal and
		/// return its status unchanged. The callers in this class treat a negative status as
		/// failure.
		/// </summary>
		internal static int OpenByName(string progID, out IntPtr iDispatch)
		{
			return O_CreateByName(progID, out iDispatch);
		}

		internal static int InvokeNamedSafe(IntPtr iDispatch, string name, ushort flags, IntPtr parameters, out IntPtr retVal, out IntPtr excepInfo)
		{
			return O_Invoke(iDispatch, name, flags, parameters, out retVal, out excepInfo);
		}

		internal static int NewEnum(IntPtr iDispatch, out IntPtr enumerator)
		{
			return O_NewEnum(iDispatch, out enumerator);
		}

		internal static int EnumNext(IntPtr enumerator, out IntPtr item)
		{
			return O_EnumNext(enumerator, out item);
		}

		internal static int EnumReset(IntPtr enumerator)
		{
			return O_EnumReset(enumerator);
		}

		internal static int AddRef(IntPtr iDispatch)
		{
			return O_AddRef(iDispatch);
		}

		internal static int Release(IntPtr iDispatch)
		{
			return O_Release(iDispatch);
		}

		/// <summary>
		/// The status of #15 is ignored: if no pointer comes back the result is null, otherwise the
		/// UTF-16 text is copied and the native buffer is freed.
		/// </summary>
		internal static string ReadStringFromId(int hr)
		{
			string description = null;
			IntPtr unmanagedDescription = IntPtr.Zero;
			O_GetErrorString(hr, out unmanagedDescription);
			if(unmanagedDescription != IntPtr.Zero)
			{
				description = Marshal.PtrToStringUni(unmanagedDescription);
				O_Free(unmanagedDescription);
			}
			return description;
		}

		/// <summary>
		/// The cookie handed out here is the value Unadvise needs to end the same link.
		/// </summary>
		internal static int Advise(IntPtr iDispatch, IntPtr hwnd, out uint cookie)
		{
			return O_Advise(iDispatch, hwnd, out cookie);
		}

		internal static int Unadvise(IntPtr iDispatch, uint cookie)
		{
			return O_Unadvise(iDispatch, cookie);
		}

		internal static int CreateControl(IntPtr parent, string progID, out IntPtr hwnd, out IntPtr iDispatch)
		{
			return O_CreateControl(parent, progID, out hwnd, out iDispatch);
		}

		/// <summary>
		/// Reads text through #19 with no iid buffer. A missing pointer gives String.Empty rather
		/// than null, so callers always get a string.
		/// </summary>
		internal static string ReadBstr(IntPtr iDispatch)
		{
			IntPtr unmanaged = IntPtr.Zero;
			O_GetInterface(iDispatch, out unmanaged, IntPtr.Zero);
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
		/// #19 fills the 16 bytes, and Guid(byte[]) builds the result from them. If nothing is
		/// written the buffer stays zero and Guid.Empty comes back.
		/// </summary>
		internal static Guid ReadGuid(IntPtr iDispatch)
		{			
			byte[] iid = new byte[16];
			O_GetInterface(iDispatch, IntPtr.Zero, iid);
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
		/// Entries with an empty Guid are skipped, and so is any type not assignable to ComObject.
		/// This keeps the cast in CreateComObject from failing on a registered type.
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
		/// The whole lookup and construction run under the table lock, and with an empty table the
		/// Guid is not read at all. A missing key gives null from the Hashtable indexer.
		/// </summary>
		internal static ComObject CreateComObject(IntPtr dispatch)
		{
			ComObject o = null;
			lock(_registeredTypes)
			{
				try 
				{
					Type t = (_registeredTypes.Count == 0) ? null : (Type)_registeredTypes[ReadGuid(dispatch)];
					if(t != null)
					{
						// A public constructor taking an IntPtr is preferred. Failing that, one
						// taking an Int32 is used.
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
								// ToInt32 throws OverflowException for a pointer above Int32
								// range. That exception and any from the constructor are
								// swallowed, and the fallback below applies.
								o = (ComObject)info.Invoke(new object[]{dispatch.ToInt32()});
							}
						}
					}
				}
				catch(Exception)
				{
				}
				// Whatever happened above, the caller never gets null back from this method.
				if(o == null)
				{
					o = new ComObject(dispatch);
				}
			}
			return o;
		}

		/// <summary>
		/// VT_BYREF | VT_VARIANT is 0x400C, the by-reference slot used for OutParameter.
		/// </summary>
		private const ushort VT_BYREF		= 0x4000;

		/// <summary>
		/// Makes a native variant holding the value: arrays go element by element (#3 makes the
		/// array from its lengths, #6 sets each element), an OutParameter as a by-reference slot
		/// around its value, a ComObject as its object handle. The caller disposes the handle.
		/// </summary>
		internal static int WrapVariant(object value, out IntPtr variant)
		{
			// The order of checks matters. null must be tested before any type test, and an Enum
			// is turned into an int before the int test so it lands there. Convert.ToInt32 throws
			// for an enum value outside Int32 range.
			variant = IntPtr.Zero;
			if(value == null)							return O_CreateVariant(VT_EMPTY, out variant);
			if(value is DBNull)							return O_CreateVariant(VT_NULL, out variant);
			// Type.Missing becomes VT_ERROR without passing any value.
			if(value == Type.Missing)					return O_CreateVariant(VT_ERROR, out variant);
			// The length sent is the UTF-8 byte count of the string; for example, "é" sends 2.
			if(value is string)							return O_UpdateVariant(VT_BSTR, (string)value, (uint)System.Text.Encoding.UTF8.GetByteCount((string)value), out variant);
			if(value is Enum)							value = Convert.ToInt32(value);
			if(value is int)							{ int v = (int)value; return O_UpdateVariant(VT_I4, ref v, 4, out variant); }
			if(value is short)							{ short v = (short)value; return O_UpdateVariant(VT_I2, ref v, 2, out variant); }
			// True is stored as the 16-bit -1 of VARIANT_BOOL and false as 0.
			if(value is bool)							{ short v = (short)((bool)value ? -1 : 0); return O_UpdateVariant(VT_BOOL, ref v, 2, out variant); }
			if(value is double)							{ double v = (double)value; return O_UpdateVariant(VT_R8, ref v, 8, out variant); }
			if(value is float)							{ float v = (float)value; return O_UpdateVariant(VT_R4, ref v, 4, out variant); }
			if(value is byte)							{ byte v = (byte)value; return O_UpdateVariant(VT_UI1, ref v, 1, out variant); }
			if(value is DateTime)						{ double v = OleDateConverter.ToOleDate(((DateTime)value).Ticks); return O_UpdateVariant(VT_DATE, ref v, 8, out variant); }
			if(value is decimal)						{ decimal v = (decimal)value; return O_UpdateVariant(VT_DECIMAL, ref v, 16, out variant); }
			// ToOACurrency scales by 10,000, so 1.5 goes over as 15000.
			if(value is VariantCurrency)				{ long v = Decimal.ToOACurrency(((VariantCurrency)value).Value); return O_UpdateVariant(VT_CY, ref v, 8, out variant); }
			if(value is VariantError)					{ int v = ((VariantError)value).Value; return O_UpdateVariant(VT_ERROR, ref v, 4, out variant); }
			// The object's handle itself is the value, sized IntPtr.Size (4 or 8).
			if(value is ComObject)						return O_UpdateVariant(VT_DISPATCH, ((ComObject)value).Handle, (uint)IntPtr.Size, out variant);
			// The byte count is the array length, so an empty array sends size 0.
			if(value is byte[])							return O_UpdateVariant(VT_ARRAY | VT_UI1, (byte[])value, (uint)((byte[])value).Length, out variant);
			if(value is OutParameter)
			{
				IntPtr inner;
				// The inner value is wrapped first and then referenced by the by-reference
				// variant. The inner handle is disposed right after #3 returns, whether or not it
				// succeeded.
				int hr = WrapVariant(((OutParameter)value).Value, out inner);
				if(hr < 0) return hr;
				hr = O_UpdateVariant(VT_BYREF | VT_VARIANT, ref inner, (uint)IntPtr.Size, out variant);
				O_Dispose(inner);
				return hr;
			}
			Array a = value as Array;
			// Any type not matched above and not an array, such as long, uint or char, ends here
			// with no variant made.
			if(a == null) return ErrorCodes.DISP_E_BADVARTYPE;
			int[] lengths = new int[a.Rank];
			for(int d = 0; d < a.Rank; d++) lengths[d] = a.GetLength(d);
			// Only the lengths go to #3 here; elements are filled in afterwards.
			int res = O_UpdateVariant(VT_ARRAY | VT_VARIANT, lengths, (uint)(lengths.Length * 4), out variant);
			int[] index = new int[a.Rank];
			// The loop stops at the first failure. A zero-length array skips it and leaves just
			// the shaped variant.
			for(int n = 0; res >= 0 && n < a.Length; n++)
			{
				// index counts through the elements with the last dimension fastest
				for(int d = a.Rank - 1, rest = n; d >= 0; d--) { index[d] = rest % lengths[d]; rest /= lengths[d]; }
				IntPtr element;
				// Each element is wrapped recursively, so nested arrays, objects and out slots
				// become variants inside the array.
				res = WrapVariant(a.GetValue(index), out element);
				if(res >= 0)
				{
					res = O_PutElement(variant, index, index.Length, element);
					O_Dispose(element);
				}
			}
			// On failure a partly filled array variant is disposed, and the caller gets
			// IntPtr.Zero with the failing status.
			if(res < 0 && variant != IntPtr.Zero) { O_Dispose(variant); variant = IntPtr.Zero; }
			return res;
		}

		/// <summary>
		/// Reads a native variant back into a managed value: #4 first tells the type and size, then
		/// fills a buffer of that type; array elements come one by one through #7.
		/// </summary>
		internal static int UnwrapVariant(IntPtr variant, out object value)
		{
			value = null;
			ushort type;
			uint size = 0;
			// The first call passes no buffer and only learns the type and byte size. The switch
			// then calls #4 again with a buffer of the matching kind.
			int hr = O_GetVariant(variant, out type, IntPtr.Zero, ref size);
			if(hr < 0) return hr;
			switch(type)
			{
				// VT_EMPTY leaves value null, the mirror of WrapVariant's null case.
				case VT_EMPTY:		return hr;
				case VT_NULL:		value = DBNull.Value; return hr;
				case VT_I2:			{ short v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = v; return hr; }
				case VT_I4:			{ int v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = v; return hr; }
				case VT_R4:			{ float v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = v; return hr; }
				case VT_R8:			{ double v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = v; return hr; }
				case VT_CY:			{ long v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = new VariantCurrency(Decimal.FromOACurrency(v)); return hr; }
				case VT_DATE:		{ double v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = new DateTime(OleDateConverter.FromOleDate(v)); return hr; }
				case VT_ERROR:		{ int v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = new VariantError(v); return hr; }
				// Any nonzero short reads as true, not just -1.
				case VT_BOOL:		{ short v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = v != 0; return hr; }
				case VT_DECIMAL:	{ decimal v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = v; return hr; }
				case VT_UI1:		{ byte v = 0; hr = O_GetVariant(variant, out type, ref v, ref size); value = v; return hr; }
				case VT_DISPATCH:
				{
					IntPtr v = IntPtr.Zero;
					hr = O_GetVariant(variant, out type, ref v, ref size);
					// A null dispatch pointer leaves value null instead of making an object.
					if(hr >= 0 && v != IntPtr.Zero) value = CreateComObject(v);
					return hr;
				}
				case VT_BYREF | VT_VARIANT:
				{
					// an event's by-reference argument: the handler sets its Value
					IntPtr inner = IntPtr.Zero;
					hr = O_GetVariant(variant, out type, ref inner, ref size);
					object v = null;
					// The inner variant is unwrapped recursively, and the result is wrapped again
					// in an OutParameter so the round trip keeps its shape.
					if(hr >= 0) hr = UnwrapVariant(inner, out v);
					value = new OutParameter(v);
					return hr;
				}
				case VT_BSTR:
				{
					byte[] text = new byte[size];
					hr = O_GetVariant(variant, out type, text, ref size);
					// The reported size is in bytes of UTF-16 text, and the last two bytes are
					// left out. For example, a size of 12 decodes 10 bytes into 5 characters, and
					// Math.Max keeps sizes under 2 from going negative.
					value = System.Text.Encoding.Unicode.GetString(text, 0, Math.Max(0, (int)size - 2));
					return hr;
				}
				case VT_ARRAY | VT_UI1:
				{
					byte[] bytes = new byte[size];
					hr = O_GetVariant(variant, out type, bytes, ref size);
					value = bytes;
					return hr;
				}
				case VT_ARRAY | VT_VARIANT:
				{
					// Here the size is four bytes per dimension, so a size of 8 means a
					// two-dimensional array.
					int[] lengths = new int[size / 4];
					hr = O_GetVariant(variant, out type, lengths, ref size);
					if(hr < 0) return hr;
					// The managed array is always object-typed and zero-based, whatever the
					// element variants hold.
					Array a = Array.CreateInstance(typeof(object), lengths);
					int[] index = new int[lengths.Length];
					for(int n = 0; hr >= 0 && n < a.Length; n++)
					{
						// The same last-dimension-fastest order as WrapVariant puts every element
						// back at the index it was written from.
						for(int d = lengths.Length - 1, rest = n; d >= 0; d--) { index[d] = rest % lengths[d]; rest /= lengths[d]; }
						IntPtr element;
						hr = O_GetElement(variant, index, index.Length, out element);
						if(hr < 0) break;
						object item;
						// Each element handle from #7 is disposed after unwrapping. An element
						// that fails is still stored before the loop ends, and the partial array
						// is returned with the failing status.
						hr = UnwrapVariant(element, out item);
						O_Dispose(element);
						a.SetValue(item, index);
					}
					value = a;
					return hr;
				}
			}
			// A type code not in the switch returns a failure with value still null.
			return ErrorCodes.DISP_E_BADVARTYPE;
		}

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
			/// This works out to 584388 + 109572 - 367 = 693593 days.
			/// </summary>
			private const int DaysTo1899						= DaysPer400Years * 4 + DaysPer100Years * 3 - 367;
			private const int DaysTo10000						= DaysPer400Years * 25 - 366;   // 3652059
			/// <summary>
			/// TicksPerDay is a long, so this product is computed in 64 bits.
			/// </summary>
			private const long MaxTicks							= DaysTo10000 * TicksPerDay - 1;
			/// <summary>
			/// The cast comes before the multiply because 3652059 × 86400000 is about 3.2e14, which
			/// would overflow int.
			/// </summary>
			private const long MaxMillis						= (long)DaysTo10000 * MillisPerDay;
			/// <summary>
			/// This is 693593 days in ticks, the point that OLE date 0.0 maps to.
			/// </summary>
			private const long DoubleDateOffset					= DaysTo1899 * TicksPerDay;
			/// <summary>
			/// This is 36524 − 365 = 36159 days in ticks, the result for any OLE date at or below
			/// the lower limit.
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
				// Zero ticks maps straight to 0.0.
				if (ticks == 0) 
				{
					return 0.0;
				}
				// A value under one day counts as a time of day and is shifted by the same
				// constant subtracted below. For example, 6 hours (216000000000 ticks) comes out
				// as 21600000 ms, which is 0.25.
				if (ticks < TicksPerDay)
				{
					ticks += 599264352000000000L;
				}
				// Tick values below this bound return 0.0 instead of a negative date.
				if (ticks < 31241376000000000L) 
				{                               
					return (0.0);
				}
				long millis = (ticks - 599264352000000000L) / TicksPerMillisecond;
				// A negative date keeps its fraction positive. For example, −1.5 days is
				// −129600000 ms with frac −43200000, and subtracting (86400000 − 43200000) × 2
				// gives −216000000, which is −2.5.
				if (millis < 0) 
				{
					long frac = millis % MillisPerDay;
					if (frac != 0) 
                    {
						millis -= (MillisPerDay + frac) * 2;
					}
				}
				// The cast to double makes the division fractional, giving whole days plus a
				// fraction.
				return (millis / (double)MillisPerDay);
			}

			public static long FromOleDate(double value)
			{
				// Values at or beyond the two limits clamp to the min and max ticks before any
				// arithmetic is done.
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
				// The milliseconds above were rounded half away from zero. This step undoes the
				// negative encoding: −2.5 days is −216000000 ms with remainder −43200000, and
				// subtracting −86400000 gives −129600000, which is −1.5 days.
				if (millis < 0) 
				{
					millis -= (millis % MillisPerDay) * 2;
				}							   
				// The offset turns days counted from OLE zero into milliseconds counted from tick
				// zero.
				millis += DoubleDateOffset / TicksPerMillisecond;
				// Results before tick zero come back as 0, and results at or past MaxMillis clamp
				// to the maximum.
				if (millis < 0) 
				{
					return 0;
				}
				if (millis >= MaxMillis) 
				{
					return OADateMaxAsTicks;
				}
				return millis * TicksPerMillisecond;
			}
		}
	}
}
