/*
 * Wraps an item collection. Single items from Add, Find, FindNext and the indexer all pass through
 * Helpers.DowncastItem and are returned typed as ComObject. Restrict yields a new OlItems, and
 * enumeration goes through OlItemsEnumerator so foreach sees items handled the same way.
 */
using System.Collections;
using System.Collections.Generic;

namespace Selmelin.POOM {
  public class OlItems : Selmelin.CFCOM.ComObject {
    public OlItems (Selmelin.CFCOM.ComObject o)
      : base(o.Handle) {
      o.Dispose ();
    }

    /// <summary>
    /// Callers receive the declared type ComObject and must cast to a specific wrapper themselves
    /// to reach its members.
    /// </summary>
    public Selmelin.CFCOM.ComObject Add () {
      return Helpers.DowncastItem ((Selmelin.CFCOM.ComObject) Invoke ("Add", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{}));
    }

    public Selmelin.CFCOM.ComObject Find (string restriction) {
      return Helpers.DowncastItem ((Selmelin.CFCOM.ComObject) Invoke ("Find", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{restriction}));
    }

    /// <summary>
    /// FindNext sends no restriction, and this class stores no search state, so any link to an
    /// earlier Find lies beyond Invoke.
    /// </summary>
    public Selmelin.CFCOM.ComObject FindNext () {
      return Helpers.DowncastItem ((Selmelin.CFCOM.ComObject) Invoke ("FindNext", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{}));
    }

    public void Remove (int index) {
      Invoke ("Remove", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{index});
    }

    public OlItems Restrict (string restriction) {
      return new OlItems ((Selmelin.CFCOM.ComObject) Invoke ("Restrict", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{restriction}));
    }

    public void Sort (string property) {
      Invoke ("Sort", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{property});
    }

    /// <summary>
    /// The two Sort overloads differ only in whether a second boolean argument is sent; the
    /// one-argument form sends just the property name.
    /// </summary>
    public void Sort (string property, bool descending) {
      Invoke ("Sort", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{property, descending});
    }

    public OlApplication Application {
      get {
        return new OlApplication ((Selmelin.CFCOM.ComObject) Invoke ("Application", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]));
      }
    }

    public int Count {
      get {
        return (int) Invoke ("Count", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
    }

    public bool IncludeRecurrences {
      get {
        return (bool) Invoke ("IncludeRecurrences", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("IncludeRecurrences", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public Selmelin.CFCOM.ComObject this[int index] {
      get {
        return Helpers.DowncastItem ((Selmelin.CFCOM.ComObject) Invoke ("Item", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{index}));
      }
    }

    /// <summary>
    /// The override makes foreach yield items through OlItemsEnumerator rather than through
    /// base.Current directly.
    /// </summary>
    public override IEnumerator GetEnumerator () {
      return new OlItemsEnumerator (this);
    }
  }
}
