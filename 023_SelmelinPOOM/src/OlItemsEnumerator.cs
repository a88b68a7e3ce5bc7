/*
 * Enumerates an OlItems collection, passing each element from the base enumerator through
 * Helpers.DowncastItem.
 */
namespace Selmelin.POOM {
  public class OlItemsEnumerator : Selmelin.CFCOM.ComEnumerator {
    public OlItemsEnumerator (OlItems o)
      : base(o) {
    }

    public override object Current {
      get {
        return Helpers.DowncastItem ((Selmelin.CFCOM.ComObject) base.Current);
      }
    }
  }
}
