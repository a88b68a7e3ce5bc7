/*
 * Wraps a recipient via Invoke, with address and name properties and a Resolve call whose boxed
 * result is unboxed to bool.
 */
namespace Selmelin.POOM {
  public class OlRecipient : Selmelin.CFCOM.ComObject {
    public OlRecipient (Selmelin.CFCOM.ComObject o)
      : base(o.Handle) {
      o.Dispose ();
    }

    /// <summary>
    /// The unboxing needs a boxed bool: null throws NullReferenceException and any other type
    /// throws InvalidCastException. Only a returned boolean reaches the caller as true or false.
    /// </summary>
    public bool Resolve (bool showDialog) {
      return (bool) Invoke ("Resolve", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{showDialog});
    }

    public string Address {
      get {
        return (string) Invoke ("Address", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Address", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public OlApplication Application {
      get {
        return new OlApplication ((Selmelin.CFCOM.ComObject) Invoke ("Application", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]));
      }
    }

    public string Name {
      get {
        return (string) Invoke ("Name", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Name", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }
  }
}
