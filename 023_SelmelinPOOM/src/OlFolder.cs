/*
 * Wraps a folder through CFCOM's Invoke, exposing infrared exchange calls, its default item type
 * and its item collection. Returned objects are rewrapped as OlItems or OlApplication, and the
 * constructor disposes the ComObject whose handle it takes.
 */
namespace Selmelin.POOM {
  public class OlFolder : Selmelin.CFCOM.ComObject {
    public OlFolder (Selmelin.CFCOM.ComObject o)
      : base(o.Handle) {
      o.Dispose ();
    }

    /// <summary>
    /// Both arguments go to Invoke in this order, and the item wrapper is passed as is without
    /// being disposed here.
    /// </summary>
    public void AddItemToInfraredFolder (OlItemType type, Selmelin.CFCOM.ComObject item) {
      Invoke ("AddItemToInfraredFolder", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{type, item});
    }

    public OlItems ReceiveFromInfrared () {
      return new OlItems ((Selmelin.CFCOM.ComObject) Invoke ("ReceiveFromInfrared", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{}));
    }

    public void SendToInfrared () {
      Invoke ("SendToInfrared", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{});
    }

    public OlApplication Application {
      get {
        return new OlApplication ((Selmelin.CFCOM.ComObject) Invoke ("Application", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]));
      }
    }

    public OlItemType DefaultItemType {
      get {
        return (OlItemType) Invoke ("DefaultItemType", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
    }

    public OlItems Items {
      get {
        return new OlItems ((Selmelin.CFCOM.ComObject) Invoke ("Items", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]));
      }
    }
  }
}
