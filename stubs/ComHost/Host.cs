// Stands in for the COM runtime's bookkeeping behind the native stand-in: handles, variants,
// object references, servers by ProgID, calls by name, enumerators, events and error texts.
// A new server is a public class in Servers/ marked [ComServer("Its.ProgID", ...)], with public
// properties and methods named as callers invoke them: optional parameters for optional arguments,
// ref parameters for by-reference ones, IEnumerable for _NewEnum, Fault for failures,
// ComEvents.Fire for events; an ActiveX control (#18) is a Windows Forms Control subclass.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.WindowsCE.Forms;

namespace ComHost
{
    /// <summary>
    /// Marks a class of this assembly as a COM server: creatable by each ProgID given (and by the
    /// CLSID in Clsid), answering GetInterfaceName/GetInterfaceGuid with Interface and Iid.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ComServerAttribute : Attribute
    {
        public ComServerAttribute(params string[] progIds) { ProgIds = progIds; }
        public string[] ProgIds { get; private set; }
        public string Clsid { get; set; }
        public string Interface { get; set; }
        public string Iid { get; set; }
    }

    /// <summary>A failing call: its HRESULT and the text the caller gets (none: the system's text for the code).</summary>
    public class Fault : Exception
    {
        public const int E_NOINTERFACE = unchecked((int)0x80004002), E_FAIL = unchecked((int)0x80004005),
            E_INVALIDARG = unchecked((int)0x80070057), REGDB_E_CLASSNOTREG = unchecked((int)0x80040154),
            DISP_E_MEMBERNOTFOUND = unchecked((int)0x80020003), DISP_E_PARAMNOTFOUND = unchecked((int)0x80020004),
            DISP_E_TYPEMISMATCH = unchecked((int)0x80020005), DISP_E_UNKNOWNNAME = unchecked((int)0x80020006),
            DISP_E_BADVARTYPE = unchecked((int)0x80020008), DISP_E_EXCEPTION = unchecked((int)0x80020009),
            DISP_E_BADINDEX = unchecked((int)0x8002000B), DISP_E_BADPARAMCOUNT = unchecked((int)0x8002000E);

        public Fault(int hr, string message) : base(message ?? "") { HResult = hr; }

        static readonly Dictionary<int, string> texts = new Dictionary<int, string>
        {
            { E_NOINTERFACE, "No such interface supported" }, { E_FAIL, "Unspecified error" },
            { E_INVALIDARG, "The parameter is incorrect." }, { REGDB_E_CLASSNOTREG, "Class not registered" },
            { DISP_E_MEMBERNOTFOUND, "Member not found." }, { DISP_E_PARAMNOTFOUND, "Parameter not found." },
            { DISP_E_TYPEMISMATCH, "Type mismatch." }, { DISP_E_UNKNOWNNAME, "Unknown name." },
            { DISP_E_BADVARTYPE, "Bad variable type." }, { DISP_E_EXCEPTION, "Exception occurred." },
            { DISP_E_BADINDEX, "Invalid index." }, { DISP_E_BADPARAMCOUNT, "Invalid number of parameters." },
        };

        /// <summary>The system text of a status code, or null.</summary>
        public static string Text(int hr)
        {
            string text;
            return texts.TryGetValue(hr, out text) ? text : null;
        }
    }

    /// <summary>A by-reference argument: the callee may replace Value.</summary>
    public sealed class ByRef
    {
        public ByRef(object value) { Value = value; }
        public object Value;
    }

    sealed class Variant
    {
        public Variant(object value) { Value = value; }
        public readonly object Value;
        List<IntPtr> issued;

        /// <summary>A handle for a part of the value (an object, a by-reference slot's variant), held by this variant until it is disposed.</summary>
        public IntPtr Issue(object part)
        {
            IntPtr h = Handles.Add(part);
            (issued = issued ?? new List<IntPtr>()).Add(h);
            return h;
        }

        public void Release()
        {
            if (issued != null) foreach (IntPtr h in issued) Handles.Release(h);
        }
    }

    sealed class Ref
    {
        public Ref(object target) { Target = target; }
        public readonly object Target;
        public int Count = 1;
    }

    sealed class Enumeration
    {
        readonly IEnumerable source;
        public IEnumerator Items;
        public Enumeration(IEnumerable source) { this.source = source; Reset(); }
        public void Reset() { Items = source.Cast<object>().ToList().GetEnumerator(); }
    }

    static class Handles
    {
        static readonly Dictionary<long, object> table = new Dictionary<long, object>();
        static long last = 0x10000;

        public static IntPtr Add(object o)
        {
            lock (table) { table[++last] = o; return (IntPtr)last; }
        }

        public static T Get<T>(IntPtr h) where T : class
        {
            object o;
            lock (table) table.TryGetValue((long)h, out o);
            if (!(o is T)) throw new Fault(unchecked((int)0x80004003), null); // E_POINTER: no such handle
            return (T)o;
        }

        public static void Release(IntPtr h)
        {
            lock (table)
            {
                object o;
                if (!table.TryGetValue((long)h, out o) || o is Ref && --((Ref)o).Count > 0) return;
                table.Remove((long)h);
                if (o is Variant) ((Variant)o).Release();
            }
        }
    }

    /// <summary>The servers: every class of this assembly marked [ComServer].</summary>
    public static class Registry
    {
        static readonly Dictionary<string, Type> byName = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);

        static Registry()
        {
            foreach (Type t in typeof(Registry).Assembly.GetTypes())
            {
                ComServerAttribute a = Info(t);
                if (a == null) continue;
                foreach (string id in a.ProgIds) byName[id] = t;
                if (a.Clsid != null) byName[new Guid(a.Clsid).ToString("B")] = t;
            }
        }

        public static ComServerAttribute Info(Type t)
        {
            return (ComServerAttribute)Attribute.GetCustomAttribute(t, typeof(ComServerAttribute));
        }

        public static object Create(string progIdOrClsid)
        {
            Type t;
            Guid clsid;
            string key = Guid.TryParse(progIdOrClsid, out clsid) ? clsid.ToString("B") : progIdOrClsid ?? "";
            if (!byName.TryGetValue(key, out t)) throw new Fault(Fault.REGDB_E_CLASSNOTREG, null);
            return Activator.CreateInstance(t);
        }
    }

    /// <summary>
    /// Calls a member of a server by name, as IDispatch::Invoke would: methods and properties,
    /// case-insensitive; optional parameters may be left out or passed as missing; ref parameters
    /// write back into by-reference arguments.
    /// </summary>
    public static class Dispatcher
    {
        const int GET = 3, PUT = 12;
        const BindingFlags Members = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;

        public static object Invoke(object target, string name, int flags, object[] args, out bool returns)
        {
            returns = false;
            Type t = target.GetType();
            try
            {
                if ((flags & PUT) != 0 && (flags & GET) == 0)
                {
                    PropertyInfo p = t.GetProperties(Members).FirstOrDefault(x => Same(x.Name, name) && x.CanWrite && x.GetIndexParameters().Length == args.Length - 1);
                    if (p == null) throw Missing(t, name);
                    object[] index = Convert(p.GetIndexParameters(), args.Take(args.Length - 1).ToArray());
                    p.SetValue(target, To(p.PropertyType, Value(args[args.Length - 1])), index);
                    return null;
                }
                foreach (MethodInfo m in t.GetMethods(Members).Where(x => Same(x.Name, name) && !x.IsSpecialName))
                {
                    ParameterInfo[] ps = m.GetParameters();
                    if (args.Length > ps.Length || ps.Skip(args.Length).Any(x => !x.IsOptional)) continue;
                    object[] call;
                    try { call = Convert(ps, args); }
                    catch (Exception x) when (x is InvalidCastException || x is FormatException) { continue; }
                    object result = m.Invoke(target, call);
                    for (int i = 0; i < args.Length; i++)
                        if (args[i] is ByRef && ps[i].ParameterType.IsByRef) ((ByRef)args[i]).Value = call[i];
                    returns = m.ReturnType != typeof(void);
                    return result;
                }
                PropertyInfo g = t.GetProperties(Members).FirstOrDefault(x => Same(x.Name, name) && x.CanRead && x.GetIndexParameters().Length == args.Length);
                if (g == null) throw Missing(t, name);
                returns = true;
                return g.GetValue(target, Convert(g.GetIndexParameters(), args));
            }
            catch (TargetInvocationException x)
            {
                Fault f = x.InnerException as Fault;
                if (f != null) throw f;
                throw new Fault(Fault.DISP_E_EXCEPTION, x.InnerException.Message);
            }
            catch (InvalidCastException x) { throw new Fault(Fault.DISP_E_TYPEMISMATCH, x.Message); }
            catch (FormatException x) { throw new Fault(Fault.DISP_E_TYPEMISMATCH, x.Message); }
            catch (OverflowException x) { throw new Fault(Fault.DISP_E_TYPEMISMATCH, x.Message); }
        }

        static bool Same(string a, string b) { return string.Equals(a, b, StringComparison.OrdinalIgnoreCase); }

        static Fault Missing(Type t, string name)
        {
            bool known = t.GetMember(name, Members).Length > 0;
            return new Fault(known ? Fault.DISP_E_BADPARAMCOUNT : Fault.DISP_E_UNKNOWNNAME, null);
        }

        static object Value(object arg) { return arg is ByRef ? ((ByRef)arg).Value : arg; }

        static object[] Convert(ParameterInfo[] ps, object[] args)
        {
            object[] call = new object[ps.Length];
            for (int i = 0; i < ps.Length; i++)
            {
                object v = i < args.Length ? Value(args[i]) : Type.Missing;
                Type pt = ps[i].ParameterType.IsByRef ? ps[i].ParameterType.GetElementType() : ps[i].ParameterType;
                call[i] = v == Type.Missing && ps[i].IsOptional && pt != typeof(object) ? ps[i].DefaultValue : To(pt, v);
            }
            return call;
        }

        /// <summary>A variant's value as the parameter type asks (the coercion a server's typed parameter makes).</summary>
        public static object To(Type t, object v)
        {
            if (t == typeof(object) || (v != null && t.IsInstanceOfType(v))) return v;
            if (v == null || v is DBNull) return t.IsValueType ? Activator.CreateInstance(t) : null;
            if (t.IsEnum) return Enum.ToObject(t, System.Convert.ToInt64(v, CultureInfo.InvariantCulture));
            if (t.IsArray && v is Array)
            {
                Array from = (Array)v, to = Array.CreateInstance(t.GetElementType(), from.Length);
                for (int i = 0; i < from.Length; i++) to.SetValue(To(t.GetElementType(), from.GetValue(i)), i);
                return to;
            }
            return System.Convert.ChangeType(v, t, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>
    /// Event connections: a server raises an event with Fire; each connected MessageWindow gets
    /// WM_USER with WParam a variant array [name, error code, error text] and LParam a variant
    /// array of the arguments. By-reference arguments come back from the handler's write-back.
    /// </summary>
    public static class ComEvents
    {
        const int WM_USER = 0x0400;
        static readonly Dictionary<int, KeyValuePair<object, IntPtr>> links = new Dictionary<int, KeyValuePair<object, IntPtr>>();
        static int last;

        internal static int Connect(object source, IntPtr hwnd)
        {
            lock (links) { links[++last] = new KeyValuePair<object, IntPtr>(source, hwnd); return last; }
        }

        internal static void Disconnect(int cookie)
        {
            lock (links) links.Remove(cookie);
        }

        public static void Fire(object source, string name, params object[] args)
        {
            IntPtr[] windows;
            lock (links) windows = links.Values.Where(l => ReferenceEquals(l.Key, source)).Select(l => l.Value).ToArray();
            foreach (IntPtr hwnd in windows)
            {
                object[] head = { name, null, null };
                object[] values = args.Select(a => a is ByRef ? new ByRef(((ByRef)a).Value) : a).ToArray();
                IntPtr wparam = Handles.Add(new Variant(head)), lparam = Handles.Add(new Variant(values));
                try
                {
                    Message m = new Message { HWnd = hwnd, Msg = WM_USER, WParam = wparam, LParam = lparam };
                    MessageWindow.SendMessage(ref m);
                    if ((int)m.Result == Fault.DISP_E_EXCEPTION)
                        throw new Fault(head[1] is int ? (int)head[1] : Fault.E_FAIL, head[2] as string);
                    for (int i = 0; i < args.Length; i++)
                        if (args[i] is ByRef) ((ByRef)args[i]).Value = values[i] is ByRef ? ((ByRef)values[i]).Value : values[i];
                }
                finally
                {
                    Handles.Release(wparam);
                    Handles.Release(lparam);
                }
            }
        }
    }
}
