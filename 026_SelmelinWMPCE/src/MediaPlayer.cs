/*
 * MediaPlayer is a designer-visible control built on ComControl that wraps one fixed COM class,
 * set by its ProgID. Its settable properties are not sent anywhere when assigned. Each is kept as
 * a name and value in a private Hashtable through SetProperty and read back through GetProperty,
 * which falls back to a per-property default. The Browsable event declarations give the property
 * browser a set of COM event names, while ComEvent forwards subscriptions to the base class.
 */
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Selmelin.CFCOM;

namespace Selmelin.WMPCE
{
	/// <summary>
	/// DefaultProperty makes FileName the property the designer selects first. The Require filter
	/// keeps the control out of any toolbox whose designer does not offer the "NETCF" filter
	/// string.
	/// </summary>
	[DefaultProperty("FileName")]
	[ToolboxItemFilter("NETCF", ToolboxItemFilterType.Require)]
	public class MediaPlayer: ComControl
	{
		#region MediaPlayer members

		/// <summary>
		/// Hidden from the property browser, but handlers still reach the base class's ComEvent,
		/// since add and remove pass straight through.
		/// </summary>
		[Browsable(false)]
		public new event ComEventHandler ComEvent
			{
				add { base.ComEvent += value; }
				remove { base.ComEvent -= value; }
			}

		#region Events

		[Browsable(true)] public event ComEventHandler Buffering { add { } remove { } }
		[Browsable(true)] public event ComEventHandler Click { add { } remove { } }
		[Browsable(true)] public event ComEventHandler DblClick { add { } remove { } }
		[Browsable(true)] public event ComEventHandler EndOfStream { add { } remove { } }
		[Browsable(true)] public event ComEventHandler Error { add { } remove { } }
		[Browsable(true)] public event ComEventHandler MarkerHit { add { } remove { } }
		[Browsable(true)] public event ComEventHandler MouseDown { add { } remove { } }
		[Browsable(true)] public event ComEventHandler MouseMove { add { } remove { } }
		[Browsable(true)] public event ComEventHandler MouseUp { add { } remove { } }
		[Browsable(true)] public event ComEventHandler OpenStateChange { add { } remove { } }
		[Browsable(true)] public event ComEventHandler PlayStateChange { add { } remove { } }
		[Browsable(true)] public event ComEventHandler PositionChange { add { } remove { } }
		[Browsable(true)] public event ComEventHandler ReadyStateChange { add { } remove { } }
		[Browsable(true)] public event ComEventHandler ScriptCommand { add { } remove { } }
		[Browsable(true)] public event ComEventHandler Warning { add { } remove { } }
		
		#endregion  //  Events

		#region Constructors
		
		/// <summary>
		/// Every instance gets its ProgID here, so the designer never needs to store one.
		/// </summary>
		public MediaPlayer()
			//  Constructor
			{ 
				// The braced string goes to the base class unchanged through the ProgID override.
				ProgID = "{22D6F312-B0F6-11D0-94AB-0080C74C7E95}"; 
			} 
		
		#endregion  //  Constructors
		
		#region properties
		
		/// <summary>
		/// Keyed by the exact property name string; a key appears only after its setter has run at
		/// least once.
		/// </summary>
		private Hashtable properties = new Hashtable();
		
		/// <summary>
		/// Hidden from serialization and from the browser, so form code never writes a ProgID and
		/// the constructor's value is the one used.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public override string ProgID
			//  ProgID we wrap
			{ 
				set { base.ProgID = value; }
				get { return base.ProgID; }
			}
		
		#region Settable properties

		/// <summary>
		/// Each DefaultValue attribute matches the fallback passed to GetProperty. If the two
		/// differ, the designer would treat a property as changed while reading the default, or
		/// reset it to a different value than the getter reports.
		/// </summary>
		[DefaultValue(true)]
		public bool AutoStart { set { SetProperty("AutoStart" , value); }
		                        get {return (bool)GetProperty("AutoStart", true);} }
		
		[DefaultValue("")]
		public string BaseURL { set { SetProperty("BaseURL" , value); }
		                        get {return (string)GetProperty("BaseURL", "");} }

		[DefaultValue("")]
		public string FileName { set { SetProperty("FileName" , value); }
		                        get {return (string)GetProperty("FileName", "");} }
		
		[DefaultValue(false)]
		public bool Mute { set { SetProperty("Mute" , value); }
		                        get {return (bool)GetProperty("Mute", false);} }
		
		/// <summary>
		/// The getter unboxes with an int cast, which works only because this setter is the sole
		/// writer of the "PlayCount" key and always stores an int.
		/// </summary>
		[DefaultValue(1)]
		public int PlayCount { set { SetProperty("PlayCount" , value); }
		                        get {return (int)GetProperty("PlayCount", 1);} }
		
		[DefaultValue(false)]
		public bool SendErrorEvents { set { SetProperty("SendErrorEvents" , value); }
		                        get {return (bool)GetProperty("SendErrorEvents", false);} }
		
		[DefaultValue(false)]
		public bool SendMouseClickEvents { set { SetProperty("SendMouseClickEvents" , value); }
		                        get {return (bool)GetProperty("SendMouseClickEvents", false);} }
		
		[DefaultValue(false)]
		public bool SendMouseMoveEvents { set { SetProperty("SendMouseMoveEvents" , value); }
		                        get {return (bool)GetProperty("SendMouseMoveEvents", false);} }
		
		[DefaultValue(true)]
		public bool SendOpenStateChangeEvents { set { SetProperty("SendOpenStateChangeEvents" , value); }
		                        get {return (bool)GetProperty("SendOpenStateChangeEvents", true);} }
		
		[DefaultValue(true)]
		public bool SendPlayStateChangeEvents { set { SetProperty("SendPlayStateChangeEvents" , value); }
		                        get {return (bool)GetProperty("SendPlayStateChangeEvents", true);} }
		
		[DefaultValue(true)]
		public bool SendWarningEvents { set { SetProperty("SendWarningEvents" , value); }
		                        get {return (bool)GetProperty("SendWarningEvents",true);} }
		
		[DefaultValue(true)]
		public bool ShowAudioControls { set { SetProperty("ShowAudioControls" , value); }
		                        get {return (bool)GetProperty("ShowAudioControls", true);} }
		
		[DefaultValue(true)]
		public bool ShowControls { set { SetProperty("ShowControls" , value); }
		                        get {return (bool)GetProperty("ShowControls", true);} }

		[DefaultValue(false)]
		public bool ShowDisplay { set { SetProperty("ShowDisplay" , value); }
		                        get {return (bool)GetProperty("ShowDisplay", false);} }
		
		[DefaultValue(false)]
		public bool ShowGotoBar { set { SetProperty("ShowGotoBar" , value); }
		                        get {return (bool)GetProperty("ShowGotoBar", false);} }
		
		[DefaultValue(true)]
		public bool ShowPositionControls { set { SetProperty("ShowPositionControls" , value); }
		                        get {return (bool)GetProperty("ShowPositionControls", true);} }
		
		[DefaultValue(true)]
		public bool ShowStatusBar { set { SetProperty("ShowStatusBar" , value); }
		                        get {return (bool)GetProperty("ShowStatusBar", true);} }
		
		[DefaultValue(true)]
		public bool ShowTracker { set { SetProperty("ShowTracker" , value); }
		                        get {return (bool)GetProperty("ShowTracker", true);} }

		#endregion
		
		#endregion  //  properties
		
		#region Private utility methods
		
		/// <summary>
		/// Returns the object boxed by SetProperty, so each caller must cast to the same type its
		/// setter stored.
		/// </summary>
		private object GetProperty(string name, object defaultValue)
			//  Return a named property, or if it hasn't been set, the supplied 
			//  default value
			{
				object result = properties[name];
				// A Hashtable lookup gives null both for a missing key and for a stored null. So
				// after FileName = null, the FileName getter returns "" rather than null.
				if(result==null)
					result = defaultValue;
				return result;
			}

		private void SetProperty(string name, object value)
			//  Declare the value of a named property to be used when creating 
			//  the control
			{
				// Assigning through the indexer replaces any earlier value for the same name
				// instead of adding a duplicate entry.
				properties[name] = value;
			}
		
		#endregion  //  Private utility methods
		
		#endregion
}
}
