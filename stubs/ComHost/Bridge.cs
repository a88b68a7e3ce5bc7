// Stands in for the COM runtime behind Selmelin.CFCOM.1632.dll and coredll (see native/comhost.c):
// the slots that the native exports call. Handles are numbers in Handles; a variant handle holds a
// Variant, an object handle a counted Ref. Strings come in as UTF-8 and go out as UTF-16.
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace ComHost
{
    public static class Bridge
    {
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        internal delegate IntPtr Slot(IntPtr a, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f);

        const int S_OK = 0, E_FAIL = unchecked((int)0x80004005);
        internal const ushort VT_EMPTY = 0, VT_NULL = 1, VT_I2 = 2, VT_I4 = 3, VT_R4 = 4, VT_R8 = 5, VT_CY = 6, VT_DATE = 7,
            VT_BSTR = 8, VT_DISPATCH = 9, VT_ERROR = 10, VT_BOOL = 11, VT_VARIANT = 12, VT_DECIMAL = 14, VT_UI1 = 17,
            VT_ARRAY = 0x2000, VT_BYREF = 0x4000;

        static Slot[] slots;

        /// <summary>Called once by the native library: writes the slot pointers into its table.</summary>
        public static void Fill(IntPtr table, int count)
        {
            slots = new Slot[]
            {
                CreateVariant, Free, UpdateVariant, GetVariant, Dispose, PutElement, GetElement, CreateByName,
                Invoke, NewEnum, Next, Reset, AddRef, Release, ErrorText, Advise, Unadvise, CreateControl, InterfaceOf,
                AddLicense, GetCapture, SetFocus, MoveWindow, DestroyWindow
            };
            Install(table, count, 1, slots, x => (IntPtr)(x is Fault ? ((Fault)x).HResult : E_FAIL));
            DocList.Fill(table, count);
            Marshal.WriteIntPtr(table, (IntPtr)1);
            // once this domain goes, the native side stops calling in (finalizers still release handles)
            EventHandler stop = (s, e) => Marshal.WriteIntPtr(table, IntPtr.Zero);
            AppDomain.CurrentDomain.DomainUnload += stop;
            AppDomain.CurrentDomain.ProcessExit += stop;
        }

        /// <summary>Writes list[i] at index first + i of the native table (below count), each wrapped so that
        /// an exception returns what fail makes of it. The list keeps the wrappers alive.</summary>
        internal static void Install(IntPtr table, int count, int first, Slot[] list, Func<Exception, IntPtr> fail)
        {
            for (int i = 0; i < list.Length && first + i < count; i++)
            {
                Slot inner = list[i];
                list[i] = (a, b, c, d, e, f) =>
                {
                    try { return inner(a, b, c, d, e, f); }
                    catch (Exception x) { return fail(x); }
                };
                Marshal.WriteIntPtr(table, (first + i) * IntPtr.Size, Marshal.GetFunctionPointerForDelegate(list[i]));
            }
        }

        static IntPtr Ok(IntPtr outPtr, IntPtr value)
        {
            if (outPtr != IntPtr.Zero) Marshal.WriteIntPtr(outPtr, value);
            return (IntPtr)S_OK;
        }

        internal static string Utf8(IntPtr p)
        {
            if (p == IntPtr.Zero) return null;
            int n = 0;
            while (Marshal.ReadByte(p, n) != 0) n++;
            byte[] b = new byte[n];
            Marshal.Copy(p, b, 0, n);
            return Encoding.UTF8.GetString(b);
        }

        static Variant Var(IntPtr h) { return Handles.Get<Variant>(h); }

        /// <summary>The server object behind an object handle (a ComObject's Handle).</summary>
        public static object Target(IntPtr handle) { return Handles.Get<Ref>(handle).Target; }

        // #1: a variant without a value: VT_EMPTY (null), VT_NULL (DBNull), VT_ERROR (a missing argument)
        static IntPtr CreateVariant(IntPtr type, IntPtr pVariant, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            int vt = (int)type;
            object v = vt == VT_NULL ? DBNull.Value : vt == VT_ERROR ? Type.Missing : null;
            return Ok(pVariant, Handles.Add(new Variant(v)));
        }

        // #2: memory handed out for a text
        static IntPtr Free(IntPtr memory, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Marshal.FreeHGlobal(memory);
            return IntPtr.Zero;
        }

        // #3: a variant of the given type from the caller's bytes
        static IntPtr UpdateVariant(IntPtr type, IntPtr p, IntPtr size, IntPtr pVariant, IntPtr e, IntPtr f)
        {
            object v;
            switch ((int)type)
            {
                case VT_I2: v = Marshal.ReadInt16(p); break;
                case VT_BOOL: v = Marshal.ReadInt16(p) != 0; break;
                case VT_I4: v = Marshal.ReadInt32(p); break;
                case VT_ERROR: v = new ErrorWrapper(Marshal.ReadInt32(p)); break;
                case VT_R4: v = BitConverter.ToSingle(BitConverter.GetBytes(Marshal.ReadInt32(p)), 0); break;
                case VT_R8: v = BitConverter.Int64BitsToDouble(Marshal.ReadInt64(p)); break;
                case VT_DATE: v = DateTime.FromOADate(BitConverter.Int64BitsToDouble(Marshal.ReadInt64(p))); break;
                case VT_CY: v = new CurrencyWrapper(decimal.FromOACurrency(Marshal.ReadInt64(p))); break;
                case VT_UI1: v = Marshal.ReadByte(p); break;
                case VT_DECIMAL:
                    v = new decimal(new[] { Marshal.ReadInt32(p, 8), Marshal.ReadInt32(p, 12), Marshal.ReadInt32(p, 4), Marshal.ReadInt32(p, 0) });
                    break;
                case VT_BSTR: v = Utf8(p); break;
                case VT_DISPATCH: v = p == IntPtr.Zero ? null : Handles.Get<Ref>(p).Target; break;
                case VT_BYREF | VT_VARIANT: v = new ByRef(Var(Marshal.ReadIntPtr(p)).Value); break;
                case VT_ARRAY | VT_UI1:
                    byte[] bytes = new byte[(int)size];
                    if (bytes.Length > 0) Marshal.Copy(p, bytes, 0, bytes.Length);
                    v = bytes;
                    break;
                case VT_ARRAY | VT_VARIANT:
                    int[] lengths = new int[(int)size / 4];
                    Marshal.Copy(p, lengths, 0, lengths.Length);
                    v = Array.CreateInstance(typeof(object), lengths);
                    break;
                default: return (IntPtr)Fault.DISP_E_BADVARTYPE;
            }
            return Ok(pVariant, Handles.Add(new Variant(v)));
        }

        // #4: type and size of a variant; with a buffer large enough, its bytes too
        static IntPtr GetVariant(IntPtr h, IntPtr pType, IntPtr p, IntPtr pSize, IntPtr e, IntPtr f)
        {
            Variant var = Var(h);
            object v = var.Value;
            byte[] data;
            ushort vt = TypeOf(v);
            switch (vt)
            {
                case VT_EMPTY: case VT_NULL: data = new byte[0]; break;
                case VT_I2: data = BitConverter.GetBytes((short)v); break;
                case VT_BOOL: data = BitConverter.GetBytes((short)((bool)v ? -1 : 0)); break;
                case VT_I4: data = BitConverter.GetBytes(Convert.ToInt32(v)); break;
                case VT_ERROR: data = BitConverter.GetBytes(v is ErrorWrapper ? ((ErrorWrapper)v).ErrorCode : Fault.DISP_E_PARAMNOTFOUND); break;
                case VT_R4: data = BitConverter.GetBytes((float)v); break;
                case VT_R8: data = BitConverter.GetBytes(Convert.ToDouble(v)); break;
                case VT_DATE: data = BitConverter.GetBytes(((DateTime)v).ToOADate()); break;
                case VT_CY: data = BitConverter.GetBytes(decimal.ToOACurrency((decimal)((CurrencyWrapper)v).WrappedObject)); break;
                case VT_UI1: data = new[] { (byte)v }; break;
                case VT_DECIMAL:
                    int[] bits = decimal.GetBits((decimal)v);
                    data = new byte[16];
                    Buffer.BlockCopy(new[] { bits[3], bits[2], bits[0], bits[1] }, 0, data, 0, 16);
                    break;
                case VT_BSTR: data = Encoding.Unicode.GetBytes((string)v + "\0"); break;
                case VT_DISPATCH: data = BitConverter.GetBytes((long)var.Issue(new Ref(v))); break;
                case VT_BYREF | VT_VARIANT: data = BitConverter.GetBytes((long)var.Issue(new Variant(((ByRef)v).Value))); break;
                case VT_ARRAY | VT_UI1: data = (byte[])v; break;
                case VT_ARRAY | VT_VARIANT:
                    Array a = (Array)v;
                    data = new byte[a.Rank * 4];
                    for (int i = 0; i < a.Rank; i++) Buffer.BlockCopy(BitConverter.GetBytes(a.GetLength(i)), 0, data, i * 4, 4);
                    break;
                default: return (IntPtr)Fault.DISP_E_BADVARTYPE;
            }
            Marshal.WriteInt16(pType, (short)vt);
            if (p != IntPtr.Zero && Marshal.ReadInt32(pSize) >= data.Length && data.Length > 0) Marshal.Copy(data, 0, p, data.Length);
            Marshal.WriteInt32(pSize, data.Length);
            return IntPtr.Zero;
        }

        /// <summary>The variant type a managed value travels as.</summary>
        internal static ushort TypeOf(object v)
        {
            if (v == null) return VT_EMPTY;
            if (v is ByRef) return VT_BYREF | VT_VARIANT;
            if (v is DBNull) return VT_NULL;
            if (v == Type.Missing || v is ErrorWrapper) return VT_ERROR;
            if (v is string) return VT_BSTR;
            if (v is bool) return VT_BOOL;
            if (v is short) return VT_I2;
            if (v is int || v is Enum || v is ushort || v is sbyte) return VT_I4;
            if (v is long) return (long)v >= int.MinValue && (long)v <= int.MaxValue ? VT_I4 : VT_R8;
            if (v is float) return VT_R4;
            if (v is double) return VT_R8;
            if (v is DateTime) return VT_DATE;
            if (v is CurrencyWrapper) return VT_CY;
            if (v is byte) return VT_UI1;
            if (v is decimal) return VT_DECIMAL;
            if (v is byte[]) return VT_ARRAY | VT_UI1;
            if (v is Array) return VT_ARRAY | VT_VARIANT;
            return VT_DISPATCH;
        }

        // #5
        static IntPtr Dispose(IntPtr h, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Handles.Release(h);
            return IntPtr.Zero;
        }

        static int[] Index(IntPtr p, IntPtr count)
        {
            int[] index = new int[(int)count];
            Marshal.Copy(p, index, 0, index.Length);
            return index;
        }

        // #6: sets one element of an array variant to the value of another variant
        static IntPtr PutElement(IntPtr h, IntPtr pIndex, IntPtr count, IntPtr element, IntPtr e, IntPtr f)
        {
            ((Array)Var(h).Value).SetValue(Var(element).Value, Index(pIndex, count));
            return IntPtr.Zero;
        }

        // #7: a new variant with one element of an array variant
        static IntPtr GetElement(IntPtr h, IntPtr pIndex, IntPtr count, IntPtr pVariant, IntPtr e, IntPtr f)
        {
            return Ok(pVariant, Handles.Add(new Variant(((Array)Var(h).Value).GetValue(Index(pIndex, count)))));
        }

        // #8: an object by ProgID or {CLSID}
        static IntPtr CreateByName(IntPtr pName, IntPtr pDispatch, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            return Ok(pDispatch, Handles.Add(new Ref(Registry.Create(Utf8(pName)))));
        }

        // #9: calls a member by name; a failure hands back its text as a string variant
        static IntPtr Invoke(IntPtr h, IntPtr pName, IntPtr flags, IntPtr args, IntPtr pResult, IntPtr pExcep)
        {
            Marshal.WriteIntPtr(pResult, IntPtr.Zero);
            Marshal.WriteIntPtr(pExcep, IntPtr.Zero);
            object[] list = args == IntPtr.Zero ? new object[0] : (object[])Var(args).Value;
            bool returns;
            object result;
            try
            {
                result = Dispatcher.Invoke(Handles.Get<Ref>(h).Target, Utf8(pName), (int)flags, list, out returns);
            }
            catch (Fault x)
            {
                if (!string.IsNullOrEmpty(x.Message)) Marshal.WriteIntPtr(pExcep, Handles.Add(new Variant(x.Message)));
                return (IntPtr)x.HResult;
            }
            // the call is over: each by-reference slot now holds the value the callee left in it
            for (int i = 0; i < list.Length; i++) if (list[i] is ByRef) list[i] = ((ByRef)list[i]).Value;
            if (returns) Marshal.WriteIntPtr(pResult, Handles.Add(new Variant(result)));
            return IntPtr.Zero;
        }

        // #10: an enumerator over the object (its _NewEnum)
        static IntPtr NewEnum(IntPtr h, IntPtr pEnum, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            IEnumerable items = Handles.Get<Ref>(h).Target as IEnumerable;
            if (items == null) throw new Fault(Fault.DISP_E_MEMBERNOTFOUND, null);
            return Ok(pEnum, Handles.Add(new Ref(new Enumeration(items))));
        }

        // #11: the next item as a variant, zero at the end
        static IntPtr Next(IntPtr h, IntPtr pItem, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Enumeration en = (Enumeration)Handles.Get<Ref>(h).Target;
            return Ok(pItem, en.Items.MoveNext() ? Handles.Add(new Variant(en.Items.Current)) : IntPtr.Zero);
        }

        // #12
        static IntPtr Reset(IntPtr h, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            ((Enumeration)Handles.Get<Ref>(h).Target).Reset();
            return IntPtr.Zero;
        }

        // #13, #14: object handles are counted; the last release frees the handle
        static IntPtr AddRef(IntPtr h, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Handles.Get<Ref>(h).Count++;
            return IntPtr.Zero;
        }

        static IntPtr Release(IntPtr h, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Handles.Release(h);
            return IntPtr.Zero;
        }

        // #15: the system's text for a status code, zero when there is none
        static IntPtr ErrorText(IntPtr hr, IntPtr pText, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            string text = Fault.Text((int)hr);
            return Ok(pText, text == null ? IntPtr.Zero : Marshal.StringToHGlobalUni(text));
        }

        // #16, #17: event connection of an object to a MessageWindow
        static IntPtr Advise(IntPtr h, IntPtr hwnd, IntPtr pCookie, IntPtr d, IntPtr e, IntPtr f)
        {
            Marshal.WriteInt32(pCookie, ComEvents.Connect(Handles.Get<Ref>(h).Target, hwnd));
            return IntPtr.Zero;
        }

        static IntPtr Unadvise(IntPtr h, IntPtr cookie, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            ComEvents.Disconnect((int)cookie);
            return IntPtr.Zero;
        }

        // #18: an ActiveX control by ProgID, made a child of the given window
        static IntPtr CreateControl(IntPtr parent, IntPtr pName, IntPtr pHwnd, IntPtr pDispatch, IntPtr e, IntPtr f)
        {
            Control control = Registry.Create(Utf8(pName)) as Control;
            if (control == null) throw new Fault(Fault.E_NOINTERFACE, null);
            Control owner = Control.FromHandle(parent);
            if (owner != null)
            {
                owner.Controls.Add(control);
                control.Bounds = owner.ClientRectangle;
            }
            Marshal.WriteIntPtr(pHwnd, control.Handle);
            return Ok(pDispatch, Handles.Add(new Ref(control)));
        }

        // #19: interface name (into *pName) or interface id (into the 16 bytes at pIid)
        static IntPtr InterfaceOf(IntPtr h, IntPtr pName, IntPtr pIid, IntPtr d, IntPtr e, IntPtr f)
        {
            object target = Handles.Get<Ref>(h).Target;
            ComServerAttribute info = Registry.Info(target.GetType());
            if (pName != IntPtr.Zero)
                Marshal.WriteIntPtr(pName, Marshal.StringToHGlobalUni(info != null && info.Interface != null ? info.Interface : target.GetType().Name));
            if (pIid != IntPtr.Zero && info != null && info.Iid != null)
                Marshal.Copy(new Guid(info.Iid).ToByteArray(), 0, pIid, 16);
            return IntPtr.Zero;
        }

        // #20: a licence text for the controls; the host takes it and makes nothing licensed
        static IntPtr AddLicense(IntPtr pText, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            return IntPtr.Zero;
        }

        // coredll: the window calls of the ActiveX host, on this process's Windows Forms controls
        static IntPtr GetCapture(IntPtr a, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            foreach (Form form in Application.OpenForms)
            {
                Control found = Captured(form);
                if (found != null) return found.Handle;
            }
            // a control on no form yet (ComControl's constructor sets ProgID): the window that holds
            // the pointer grab, which Mono's X11 driver keeps in XplatUIX11.Grab
            const BindingFlags any = BindingFlags.Static | BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
            Type x11 = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11");
            object grab = x11 == null ? null : x11.GetField("Grab", any).GetValue(null);
            return grab == null ? IntPtr.Zero : (IntPtr)grab.GetType().GetField("Hwnd", any).GetValue(grab);
        }

        static Control Captured(Control c)
        {
            if (c.Capture) return c;
            foreach (Control child in c.Controls)
            {
                Control found = Captured(child);
                if (found != null) return found;
            }
            return null;
        }

        static IntPtr SetFocus(IntPtr hwnd, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Control control = Control.FromHandle(hwnd);
            if (control != null) control.Focus();
            return IntPtr.Zero;
        }

        static IntPtr MoveWindow(IntPtr hwnd, IntPtr x, IntPtr y, IntPtr width, IntPtr height, IntPtr repaint)
        {
            Control control = Control.FromHandle(hwnd);
            if (control == null) return IntPtr.Zero;
            control.SetBounds((int)x, (int)y, (int)width, (int)height);
            return (IntPtr)1;
        }

        static IntPtr DestroyWindow(IntPtr hwnd, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Control control = Control.FromHandle(hwnd);
            if (control == null) return DocList.Destroy(hwnd);
            control.Dispose();
            return (IntPtr)1;
        }
    }
}
