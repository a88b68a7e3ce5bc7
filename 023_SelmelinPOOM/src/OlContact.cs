/*
 * Wraps a contact item behind the CFCOM late-bound layer. Every method and property forwards to
 * the inherited Invoke with a member-name string, a flag and an argument array, then casts or
 * wraps whatever comes back. The constructor builds on the handle of an existing ComObject and
 * then disposes that object. Getters and methods send an empty array with PropertyGetAlt. Setters
 * send the new value as the single argument with PropertySetAlt. Calls that return another object
 * build a fresh wrapper around it.
 */
using System;

namespace Selmelin.POOM {
  /// <summary>
  /// Derives from ComObject and declares no fields, so every member reads or writes through Invoke
  /// on the inherited handle.
  /// </summary>
  public class OlContact : Selmelin.CFCOM.ComObject {
    /// <summary>
    /// Reads o.Handle before the base constructor runs, then disposes o, so callers must not use o
    /// after wrapping it. Passing null throws NullReferenceException at o.Handle.
    /// </summary>
    public OlContact (Selmelin.CFCOM.ComObject o)
      : base(o.Handle) {
      o.Dispose ();
    }

    /// <summary>
    /// The cast to ComObject throws InvalidCastException if Invoke returns any other type. A null
    /// result gets through the cast but then fails on o.Handle inside the OlContact constructor.
    /// That constructor also disposes the intermediate ComObject, leaving only the returned
    /// OlContact.
    /// </summary>
    public OlContact Copy () {
      return new OlContact ((Selmelin.CFCOM.ComObject) Invoke ("Copy", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{}));
    }

    /// <summary>
    /// Any value Invoke returns is ignored. Delete, Display and Save use the same get flag and
    /// empty argument list as the property getters and differ only in the member name sent.
    /// </summary>
    public void Delete () {
      Invoke ("Delete", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{});
    }

    public void Display () {
      Invoke ("Display", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{});
    }

    /// <summary>
    /// The setters below forward each value at once and keep no local copy, so nothing is buffered
    /// in this class for Save to flush.
    /// </summary>
    public void Save () {
      Invoke ("Save", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{});
    }

    /// <summary>
    /// The getter unboxes to DateTime: a null result throws NullReferenceException, and any boxed
    /// type other than DateTime throws InvalidCastException. The setter boxes value into a
    /// one-element array.
    /// </summary>
    public System.DateTime Anniversary {
      get {
        return (System.DateTime) Invoke ("Anniversary", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[]{});
      }
      set {
        Invoke ("Anniversary", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Read-only. Each read calls Invoke again and constructs a new OlApplication around the
    /// result, so two reads give two distinct wrapper instances.
    /// </summary>
    public OlApplication Application {
      get {
        return new OlApplication ((Selmelin.CFCOM.ComObject) Invoke ("Application", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]));
      }
    }

    /// <summary>
    /// String getters use a reference cast, so a null result comes back as null while a non-string
    /// result throws InvalidCastException. The same rule holds for every string property below.
    /// </summary>
    public string AssistantName {
      get {
        return (string) Invoke ("AssistantName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      // A null value is not rejected here; it is sent as a null array element.
      set {
        Invoke ("AssistantName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string AssistantTelephoneNumber {
      get {
        return (string) Invoke ("AssistantTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("AssistantTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Same unboxing rule as Anniversary: a null result throws rather than yielding
    /// default(DateTime).
    /// </summary>
    public System.DateTime Birthday {
      get {
        return (System.DateTime) Invoke ("Birthday", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Birthday", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// The string literal passed to Invoke selects the member, not the C# property name. Renaming
    /// the property is harmless, but editing the literal changes which member is read or written.
    /// </summary>
    public string Body {
      get {
        return (string) Invoke ("Body", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Body", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Getter and setter must name the same member in their literals, otherwise a value written
    /// through this property would not be what it reads back.
    /// </summary>
    public string Business2TelephoneNumber {
      get {
        return (string) Invoke ("Business2TelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Business2TelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// The five BusinessAddress properties (City, Country, PostalCode, State, Street) are separate
    /// members, so writing a full business address takes five Invoke calls.
    /// </summary>
    public string BusinessAddressCity {
      get {
        return (string) Invoke ("BusinessAddressCity", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("BusinessAddressCity", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string BusinessAddressCountry {
      get {
        return (string) Invoke ("BusinessAddressCountry", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("BusinessAddressCountry", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string BusinessAddressPostalCode {
      get {
        return (string) Invoke ("BusinessAddressPostalCode", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("BusinessAddressPostalCode", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string BusinessAddressState {
      get {
        return (string) Invoke ("BusinessAddressState", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("BusinessAddressState", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string BusinessAddressStreet {
      get {
        return (string) Invoke ("BusinessAddressStreet", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("BusinessAddressStreet", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string BusinessFaxNumber {
      get {
        return (string) Invoke ("BusinessFaxNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("BusinessFaxNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Telephone and fax numbers are plain strings, so no digit or format check happens in either
    /// direction.
    /// </summary>
    public string BusinessTelephoneNumber {
      get {
        return (string) Invoke ("BusinessTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("BusinessTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string CarTelephoneNumber {
      get {
        return (string) Invoke ("CarTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("CarTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Categories travels as one string both ways; any splitting or joining of several categories
    /// is left to the caller.
    /// </summary>
    public string Categories {
      get {
        return (string) Invoke ("Categories", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Categories", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string Children {
      get {
        return (string) Invoke ("Children", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Children", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string CompanyName {
      get {
        return (string) Invoke ("CompanyName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("CompanyName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string Department {
      get {
        return (string) Invoke ("Department", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Department", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// The three e-mail slots are independent members; setting Email2Address sends nothing for
    /// Email1Address or Email3Address.
    /// </summary>
    public string Email1Address {
      get {
        return (string) Invoke ("Email1Address", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Email1Address", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string Email2Address {
      get {
        return (string) Invoke ("Email2Address", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Email2Address", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string Email3Address {
      get {
        return (string) Invoke ("Email3Address", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Email3Address", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string FileAs {
      get {
        return (string) Invoke ("FileAs", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("FileAs", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// FirstName, MiddleName and LastName are sent separately, and no full-name string is assembled
    /// in this class.
    /// </summary>
    public string FirstName {
      get {
        return (string) Invoke ("FirstName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("FirstName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string Home2TelephoneNumber {
      get {
        return (string) Invoke ("Home2TelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Home2TelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Home addresses use the same five-field layout as the business ones, each with its own member
    /// name.
    /// </summary>
    public string HomeAddressCity {
      get {
        return (string) Invoke ("HomeAddressCity", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("HomeAddressCity", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string HomeAddressCountry {
      get {
        return (string) Invoke ("HomeAddressCountry", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("HomeAddressCountry", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string HomeAddressPostalCode {
      get {
        return (string) Invoke ("HomeAddressPostalCode", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("HomeAddressPostalCode", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string HomeAddressState {
      get {
        return (string) Invoke ("HomeAddressState", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("HomeAddressState", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string HomeAddressStreet {
      get {
        return (string) Invoke ("HomeAddressStreet", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("HomeAddressStreet", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string HomeFaxNumber {
      get {
        return (string) Invoke ("HomeFaxNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("HomeFaxNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string HomeTelephoneNumber {
      get {
        return (string) Invoke ("HomeTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("HomeTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string JobTitle {
      get {
        return (string) Invoke ("JobTitle", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("JobTitle", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string LastName {
      get {
        return (string) Invoke ("LastName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("LastName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string MiddleName {
      get {
        return (string) Invoke ("MiddleName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("MiddleName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string MobileTelephoneNumber {
      get {
        return (string) Invoke ("MobileTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("MobileTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string OfficeLocation {
      get {
        return (string) Invoke ("OfficeLocation", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("OfficeLocation", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Read-only, since no setter exists. The unboxing cast needs exactly a boxed int: a boxed
    /// short, long or other numeric type throws InvalidCastException instead of converting, and
    /// null throws NullReferenceException.
    /// </summary>
    public int Oid {
      get {
        return (int) Invoke ("Oid", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
    }

    /// <summary>
    /// The third address set, again five independent members.
    /// </summary>
    public string OtherAddressCity {
      get {
        return (string) Invoke ("OtherAddressCity", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("OtherAddressCity", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string OtherAddressCountry {
      get {
        return (string) Invoke ("OtherAddressCountry", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("OtherAddressCountry", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string OtherAddressPostalCode {
      get {
        return (string) Invoke ("OtherAddressPostalCode", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("OtherAddressPostalCode", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string OtherAddressState {
      get {
        return (string) Invoke ("OtherAddressState", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("OtherAddressState", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string OtherAddressStreet {
      get {
        return (string) Invoke ("OtherAddressStreet", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("OtherAddressStreet", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string PagerNumber {
      get {
        return (string) Invoke ("PagerNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("PagerNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string RadioTelephoneNumber {
      get {
        return (string) Invoke ("RadioTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("RadioTelephoneNumber", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string Spouse {
      get {
        return (string) Invoke ("Spouse", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Spouse", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string Suffix {
      get {
        return (string) Invoke ("Suffix", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Suffix", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// Title names a separate member from JobTitle, so the two are read and written independently.
    /// </summary>
    public string Title {
      get {
        return (string) Invoke ("Title", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("Title", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// WebPage is stored and returned as a plain string, not a Uri, so no parsing or validation
    /// occurs here.
    /// </summary>
    public string WebPage {
      get {
        return (string) Invoke ("WebPage", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("WebPage", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// The Yomi properties are plain strings handled like the other names. Nothing here links them
    /// to CompanyName, FirstName or LastName.
    /// </summary>
    public string YomiCompanyName {
      get {
        return (string) Invoke ("YomiCompanyName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("YomiCompanyName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    public string YomiFirstName {
      get {
        return (string) Invoke ("YomiFirstName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("YomiFirstName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }

    /// <summary>
    /// No setter in this class checks length or format before calling Invoke, so each value reaches
    /// Invoke exactly as given.
    /// </summary>
    public string YomiLastName {
      get {
        return (string) Invoke ("YomiLastName", Selmelin.CFCOM.InvokeFlags.PropertyGetAlt, new object[0]);
      }
      set {
        Invoke ("YomiLastName", Selmelin.CFCOM.InvokeFlags.PropertySetAlt, new object[]{value});
      }
    }
  }
}
