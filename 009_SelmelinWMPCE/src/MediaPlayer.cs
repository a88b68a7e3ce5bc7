using System;
using System.Collections;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Selmelin.CFCOM;

namespace Selmelin.WMPCE
{
	public class MediaPlayer : ComControl
	{
		#region Public Methods

		/// <summary>
		/// Rebuilds the underlying player control and carries its settings across. The values are
		/// read through the live control, written back after the rebuild, and the table is emptied
		/// afterwards.
		/// </summary>
		public void Recompose()
		{
			// Names are restored in array order. The last three come after the display and event
			// flags because the order among them matters: CurrentMarker, then CurrentPosition,
			// then Volume. Add new names above that group unless they depend on it.
			string[] names = new string[]
			{
				// ordered alphabetically
				"AutoStart",
				"BaseURL",
				"FileName",
				"Mute",
				"PlayCount",
				"SendErrorEvents",
				"SendMouseClickEvents",
				"SendMouseMoveEvents",
				"SendOpenStateChangeEvents",
				"SendPlayStateChangeEvents",
				"SendWarningEvents",
				"ShowAudioControls",
				"ShowControls",
				"ShowDisplay",
				"ShowGotoBar",
				"ShowPositionControls",
				"ShowStatusBar",
				"ShowTracker",
				// ordered dependently
				"CurrentMarker",
				"CurrentPosition",
				"Volume"
			};

			// Maps each property name to the value read before the rebuild. It only lives for the
			// length of this call.
			Hashtable properties = new Hashtable();

			// Store all property values
			foreach (string name in names)
			{
				// Every value is read before ProgID is reassigned, because the reassignment
				// replaces the control the reads go through.
				properties[name] = GetProperty(name);
			}

			// If we don't have a file name, the control won't recompose
			if ((properties["FileName"] as string) == null || (properties["FileName"] as string).Length == 0)
			{
				// An empty FileName is not written back, because the control won't recompose with
				// one. All other names are restored even when their value is empty or false.
				properties.Remove("FileName");
			}

			// Re-compose the WMP control. The type connection remains.
			ProgID = ProgID;

			// Restore properties
			foreach (string name in names)
			{
				// Only FileName can be missing here, so this check only skips the empty-file-name
				// case.
				if (properties.ContainsKey(name))
				{
					// Values go back through SetProperty, which uses the same SetProperty|PutRef
					// call as the public setters.
					SetProperty(name, properties[name]);
				}
			}

			// Drops the saved values so the table keeps no references once the control has been
			// restored.
			properties.Clear();
		}
		
		/// <summary>
		/// Shows the Windows Media Player About dialog box.
		/// </summary>
		public void AboutBox()
		{
			// Methods are called as DispMethod|GetProperty, so a member works whether the control
			// exposes it as a method or as a property get. Every method wrapper below uses the
			// same pair.
			Invoke("AboutBox", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}
		
		/// <summary>
		/// Aborts the acquisition of a remote media resource.
		/// </summary>
		public void Cancel()
		{
			Invoke("Cancel", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}
		
		/// <summary>
		/// Returns the description of the codec.
		/// </summary>
		/// <param name="codec">Int representing the codec number.</param>
		/// <returns>Codec description.</returns>
		public string GetCodecDescription(int codec)
		{
			// The result is cast straight to string, so a null or a different variant type from
			// the control fails here and does not reach the caller.
			return (string)Invoke("GetCodecDescription", InvokeFlags.DispMethod | InvokeFlags.GetProperty, codec);
		}
		
		/// <summary>
		/// Returns the index of the currently playing media in the playlist.
		/// </summary>
		public int GetCurrentEntry()
		{
			// A direct unboxing cast to int. The returned object must be a boxed int, not another
			// numeric type.
			return (int)Invoke("GetCurrentEntry", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}
		
		/// <summary>
		/// Returns the name of the media marker specified by an index.
		/// </summary>
		/// <param name="marker">Index value of the marker whose name is to be retrieved.</param>
		/// <returns>The name of the marker.</returns>
		public string GetMarkerName(int marker)
		{
			// marker is passed as an int argument. Its range is checked only by the control.
			return (string)Invoke("GetMarkerName", InvokeFlags.DispMethod | InvokeFlags.GetProperty, marker);
		}
		
		/// <summary>
		/// Returns the time of a specified marker within a media item.
		/// </summary>
		/// <param name="marker">Index value of the marker to locate.</param>
		/// <returns>The time of the specified marker.</returns>
		public double GetMarkerTime(int marker)
		{
			// A direct unboxing cast. The returned object must be a boxed double.
			return (double)Invoke("GetMarkerTime", InvokeFlags.DispMethod | InvokeFlags.GetProperty, marker);
		}
		
		/// <summary>
		/// Returns a specified information item for the current media item.
		/// </summary>
		public string GetMediaInfoString(int type)
		{
			// type is forwarded as-is. Which values the control accepts is decided by the control,
			// not here.
			return (string)Invoke("GetMediaInfoString", InvokeFlags.DispMethod | InvokeFlags.GetProperty, type);
		}
		
		/// <summary>
		/// Plays the next file in the play list.
		/// </summary>
		public void Next()
		{
			Invoke("Next", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}
		
		/// <summary>
		/// Opens the specified media URL or file.
		/// </summary>
		/// <param name="name">The name of the media to open.</param>
		public void Open(string name)
		{
			// name is passed unchanged, whether it is a URL or a file path.
			Invoke("Open", InvokeFlags.DispMethod | InvokeFlags.GetProperty, name);
		}
		
		/// <summary>
		/// Pauses playback of the current media item.
		/// </summary>
		public void Pause()
		{
			Invoke("Pause", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}
		
		/// <summary>
		/// Begins playback of the media item.
		/// </summary>
		public void Play()
		{
			Invoke("Play", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}
		
		/// <summary>
		/// Plays the previous file in the play list.
		/// </summary>
		public void Previous()
		{
			Invoke("Previous", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}
		
		/// <summary>
		/// Stops playback of the media item. Signals cancel to any pending network activity.
		/// </summary>
		public void Stop()
		{
			// This wrapper makes a single call. Cancelling pending network activity is left to the
			// control.
			Invoke("Stop", InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}

		#endregion
		#region Public Properties

		/// <summary>
		/// Specifies whether the player starts playback automatically.
		/// </summary>
		public bool AutoStart
		{
			// The second argument is handed to GetProperty(string, object). The value returned
			// always comes from the control.
			get { return (bool)GetProperty("AutoStart", true); }
			// All setters go through SetProperty, which invokes the control with
			// SetProperty|PutRef.
			set { SetProperty("AutoStart", value); }
		}
		
		/// <summary>
		/// The available bandwidth, in bits per second.
		/// </summary>
		public int Bandwidth
		{
			// Read-only. Like the other status getters, it casts the control's result directly, so
			// an unexpected type throws InvalidCastException.
			get { return (int)GetProperty("Bandwidth"); }
		}
		
		/// <summary>
		/// Specifies the base URL to be prepended to the WebHelp* plug-in parameters.
		/// </summary>
		public string BaseURL
		{
			// Same default-argument overload as AutoStart. The result is whatever the control
			// reports.
			get { return (string)GetProperty("BaseURL", ""); }
			set { SetProperty("BaseURL", value); }
		}
		
		/// <summary>
		/// Gets the total number of times buffering must occur for the current media item.
		/// Retrieves an integer that specifies the total number of times buffering must occur 
		/// for the current item. This is equal to the total number of times the control raised 
		/// the Buffering event with a State value of True.
		/// </summary>
		public int BufferingCount
		{
			get { return (int)GetProperty("BufferingCount"); }
		}
		
		/// <summary>
		/// Gets the percentage of the current media item that has been buffered.
		/// </summary>
		public int BufferingProgress
		{
			get { return (int)GetProperty("BufferingProgress"); }
		}
		
		/// <summary>
		/// Gets the total amount of buffering that has occurred for the current item in seconds.
		/// When reaches 1.0 indicates that the buffering is completed and the player begins 
		/// playing the file. This property works in conjunction with BufferingProgress. The 
		/// BufferingProgress property returns the percentage of the stream that has been buffered.
		/// </summary>
		public double BufferingTime
		{
			// Holds seconds as a double, unlike BufferingProgress, which is an int percentage.
			get { return (double)GetProperty("BufferingTime"); }
		}
		
		/// <summary>
		/// Determines whether the player can seek through the current media item.
		/// Retrieves a Boolean value that indicates whether the player can seek through the 
		/// current media item. The user can drag the track slider only if CanSeek is set to 
		/// True. If this property is set to False, the player disables the track slider.
		/// </summary>
		public bool CanSeek
		{
			get { return (bool)GetProperty("CanSeek"); }
		}
		
		/// <summary>
		/// Retrieves a Boolean value that specifies whether to enable optimized seeking to 
		/// predetermined markers in the current media item.
		/// </summary>
		public bool CanSeekToMarkers
		{
			get { return (bool)GetProperty("CanSeekToMarkers"); }
		}
		
		/// <summary>
		/// Retrieves a string that specifies the description of the media item’s current broadcast 
		/// channel. Windows Media Player displays the channel description in the status area. 
		/// This property is valid only when the current media item is a broadcast item.
		/// </summary>
		public string ChannelDescription
		{
			get { return (string)GetProperty("ChannelDescription"); }
		}
		
		/// <summary>
		/// Retrieves a string that specifies the name of the media item’s current broadcast
		/// channel. Windows Media Player displays the channel name in the status area. This 
		/// property is valid only when the current media item is a broadcast item. This channel 
		/// name should identify the program for this media item. It is sometimes the name of 
		/// the media item itself.
		/// </summary>
		public string ChannelName
		{
			get { return (string)GetProperty("ChannelName"); }
		}
		
		/// <summary>
		/// Retrieves a string that specifies the URL to the Station Guide, program schedule, 
		/// or program information for the broadcast channel. This property is valid only when 
		/// the current media item is a broadcast item.
		/// </summary>
		public string ChannelURL
		{
			get { return (string)GetProperty("ChannelURL"); }
		}
		
		/// <summary>
		/// Specifies the client ID for the Windows Media Transport protocol.
		/// Retrieves the client ID that the control uses for Windows Media Transport Protocol commands.
		/// </summary>
		public string ClientID
		{
			get { return (string)GetProperty("ClientID"); }
		}
		
		/// <summary>
		/// Retrieves the connection speed for the specified connection.
		/// </summary>
		public int ConnectionSpeed
		{
			get { return (int)GetProperty("ConnectionSpeed"); }
		}
		
		/// <summary>
		/// Retrieves the address of the broadcaster. Windows Media Player displays the broadcaster 
		/// in the status area. This property is valid only when the current media item is a 
		/// broadcast item.
		/// </summary>
		public string ContactAddress
		{
			get { return (string)GetProperty("ContactAddress"); }
		}

		/// <summary>
		/// Retrieves the email address of the broadcaster. Windows Media Player displays the
		/// broadcaster in the status area. This property is valid only when the current media 
		/// item is a broadcast item.
		/// </summary>
		public string ContactEmail
		{
			get { return (string)GetProperty("ContactEmail"); }
		}
		
		/// <summary>
		/// Retrieves the telephone number of the broadcaster. Windows Media Player displays the
		/// broadcaster in the status area. This property is valid only when the current media 
		/// item is a broadcast item.
		/// </summary>
		public string ContactPhone
		{
			get { return (string)GetProperty("ContactPhone"); }
		}
		
		/// <summary>
		/// Specifies the index of the current marker within the media item.
		/// Gets or sets the index of the current marker within the media item. 
		/// </summary>
		public int CurrentMarker
		{
			get { return (int)GetProperty("CurrentMarker"); }
			// Recompose restores this before CurrentPosition.
			set { SetProperty("CurrentMarker", value); }
		}
		
		/// <summary>
		/// Specifies the current position within the media item in seconds.
		/// Gets or sets the current position within the media item in seconds. 
		/// </summary>
		public double CurrentPosition
		{
			// Seconds as a double. Recompose restores this after CurrentMarker, so a restored
			// position takes effect after the marker is set.
			get { return (double)GetProperty("CurrentPosition"); }
			set { SetProperty("CurrentPosition", value); }
		}
		
		/// <summary>
		/// Gets the total playback time, in seconds, of the current media item.
		/// </summary>
		public double Duration
		{
			get { return (double)GetProperty("Duration"); }
		}
		
		/// <summary>
		/// Gets the number of media item entries in the play list.
		/// </summary>
		public int EntryCount
		{
			get { return (int)GetProperty("EntryCount"); }
		}
		
		/// <summary>
		/// Gets the error code of the last error that occurred.
		/// Retrieves the type of error of the last error that occurred. 
		/// You can retrieve detailed information from the ErrorDescription property. 
		/// </summary>
		public int ErrorCode
		{
			get { return (int)GetProperty("ErrorCode"); }
		}
		
		/// <summary>
		/// Gets the description of the last error that occurred.
		/// Retrieves the user-readable description of the last error that occurred.
		/// </summary>
		public string ErrorDescription
		{
			get { return (string)GetProperty("ErrorDescription"); }
		}
		
		/// <summary>
		/// Specifies a string that identifies the name of the media item to open.
		/// Gets or sets the current playback filename. The Media playback technology only
		/// supports opening .wma (audio only) or .wmv (audio and video) files using this property.
		/// If you want to open asx or wax files, use Open.
		/// </summary>
		public string FileName
		{
			// Recompose reads this and skips restoring it when its length is 0.
			get { return (string)GetProperty("FileName", ""); }
			set { SetProperty("FileName", value); }
		}
		
		/// <summary>
		/// Determines whether the play list has an error.
		/// </summary>
		public bool HasError
		{
			get { return (bool)GetProperty("HasError"); }
		}
		
		/// <summary>
		/// Determines whether the play list has more than one item.
		/// </summary>
		public bool HasMultipleItems
		{
			get { return (bool)GetProperty("HasMultipleItems"); }
		}
		
		/// <summary>
		/// Retrieves the height of the current image, in pixels.
		/// </summary>
		public int ImageSourceHeight
		{
			get { return (int)GetProperty("ImageSourceHeight"); }
		}
		
		/// <summary>
		/// Retrieves the width of the current image, in pixels.
		/// </summary>
		public int ImageSourceWidth
		{
			get { return (int)GetProperty("ImageSourceWidth"); }
		}
		
		/// <summary>
		/// Retrieves a Boolean value that specifies whether the current media item is a 
		/// broadcast item of a channel of a broadcast station.
		/// </summary>
		public bool IsBroadcast
		{
			get { return (bool)GetProperty("IsBroadcast"); }
		}
		
		/// <summary>
		/// Determines whether the duration of the current media item is valid.
		/// </summary>
		public bool IsDurationValid
		{
			get { return (bool)GetProperty("IsDurationValid"); }
		}
		
		/// <summary>
		/// Gets the total number of lost packets in the current media item.
		/// </summary>
		public int LostPackets
		{
			get { return (int)GetProperty("LostPackets"); }
		}
		
		/// <summary>
		/// Gets the total number of markers in the current media item.
		/// </summary>
		public int MarkerCount
		{
			get { return (int)GetProperty("MarkerCount"); }
		}
		
		/// <summary>
		/// Specifies whether the current media item is muted.
		/// Gets or sets a value that indicates whether the current media item is muted.
		/// </summary>
		public bool Mute
		{
			get { return (bool)GetProperty("Mute", false); }
			set { SetProperty("Mute", value); }
		}
		
		/// <summary>
		/// Gets the current open state of the player.
		/// </summary>
		public int OpenState
		{
			get { return (int)GetProperty("OpenState"); }
		}

		/// <summary>
		/// The number of times the player object will play the media file. Only loops
		/// media in the player object, and does not affect other instances in the script
		/// that access the same media.
		/// </summary>
		public int PlayCount
		{
			// Same default-argument overload. The count itself comes from the control.
			get { return (int)GetProperty("PlayCount", 1); }
			set { SetProperty("PlayCount", value); }
		}
		
		/// <summary>
		/// Gets the current playback state of the player.
		/// </summary>
		public int PlayState
		{
			get { return (int)GetProperty("PlayState"); }
		}

		/// <summary>
		/// Indicates if the control is ready for use.
		/// </summary>
		public int ReadyState
		{
			get { return (int)GetProperty("ReadyState"); }
		}
		
		/// <summary>
		/// Gets the total number of packets received for use in the current media item.
		/// </summary>
		public int ReceivedPackets
		{
			get { return (int)GetProperty("ReceivedPackets"); }
		}
		
		/// <summary>
		/// Gets a value that specifies the current reception quality, expressed as a percentage.
		/// Retrieves a value that specifies the reception quality as a percentage. A value of 
		/// 100 is optimal and a value of 0 is poor. Unbuffered and ASF local file media items 
		/// always return a value of 100.
		/// </summary>
		public int ReceptionQuality
		{
			get { return (int)GetProperty("ReceptionQuality"); }
		}
		
		/// <summary>
		/// Gets the total number of packets recovered by forward error correction for the current media item.
		/// </summary>
		public int RecoveredPackets
		{
			get { return (int)GetProperty("RecoveredPackets"); }
		}
		
		/// <summary>
		/// Specifies the ending marker for the current selection within the media item.
		/// Sets or retrieves the ending marker for the current section within the media item.
		/// </summary>
		public double SelectionEnd
		{
			get { return (double)GetProperty("SelectionEnd"); }
			set { SetProperty("SelectionEnd", value); }
		}
		
		/// <summary>
		/// Specifies the beginning marker for the current selection within the media item.
		/// Sets or retrieves the beginning marker for the current selection within the media item.
		/// </summary>
		public double SelectionStart
		{
			get { return (double)GetProperty("SelectionStart"); }
			set { SetProperty("SelectionStart", value); }
		}
		
		/// <summary>
		/// Determines whether the player triggers error events.
		/// </summary>
		public bool SendErrorEvents
		{
			get { return (bool)GetProperty("SendErrorEvents", false); }
			set { SetProperty("SendErrorEvents", value); }
		}
		
		/// <summary>
		/// Determines whether the player triggers mouse-click events.
		/// </summary>
		public bool SendMouseClickEvents
		{
			get { return (bool)GetProperty("SendMouseClickEvents", false); }
			set { SetProperty("SendMouseClickEvents", value); }
		}
		
		/// <summary>
		/// Determines whether the player triggers mouse-move events.
		/// </summary>
		public bool SendMouseMoveEvents
		{
			get { return (bool)GetProperty("SendMouseMoveEvents", false); }
			set { SetProperty("SendMouseMoveEvents", value); }
		}
		
		/// <summary>
		/// Determines whether the player triggers open state change events.
		/// </summary>
		public bool SendOpenStateChangeEvents
		{
			get { return (bool)GetProperty("SendOpenStateChangeEvents", true); }
			set { SetProperty("SendOpenStateChangeEvents", value); }
		}
		
		/// <summary>
		/// Determines whether the player triggers play state change events.
		/// </summary>
		public bool SendPlayStateChangeEvents
		{
			get { return (bool)GetProperty("SendPlayStateChangeEvents", true); }
			set { SetProperty("SendPlayStateChangeEvents", value); }
		}
		
		/// <summary>
		/// Determines whether the player triggers warning events.
		/// </summary>
		public bool SendWarningEvents
		{
			get { return (bool)GetProperty("SendWarningEvents", true); }
			set { SetProperty("SendWarningEvents", value); }
		}
		
		/// <summary>
		/// Specifies whether audio controls are displayed.
		/// Sets a value that indicates whether audio controls are to be displayed.
		/// </summary>
		public bool ShowAudioControls
		{
			get { return (bool)GetProperty("ShowAudioControls", true); }
			set { SetProperty("ShowAudioControls", value); }
		}
		
		/// <summary>
		/// Specifies whether controls are displayed in the user interface.
		/// </summary>
		public bool ShowControls
		{
			get { return (bool)GetProperty("ShowControls", true); }
			set { SetProperty("ShowControls", value); }
		}
		
		/// <summary>
		/// Specifies whether video information is displayed in the user interface.
		/// </summary>
		public bool ShowDisplay
		{
			get { return (bool)GetProperty("ShowDisplay", false); }
			set { SetProperty("ShowDisplay", value); }
		}
		
		/// <summary>
		/// Specifies whether the seek bar in the user interface is displayed.
		/// </summary>
		public bool ShowGotoBar
		{
			get { return (bool)GetProperty("ShowGotoBar", false); }
			set { SetProperty("ShowGotoBar", value); }
		}
		
		/// <summary>
		/// Specifies whether position controls are displayed.
		/// </summary>
		public bool ShowPositionControls
		{
			get { return (bool)GetProperty("ShowPositionControls", true); }
			set { SetProperty("ShowPositionControls", value); }
		}
		
		/// <summary>
		/// Specifies whether the status bar is to be displayed.
		/// </summary>
		public bool ShowStatusBar
		{
			get { return (bool)GetProperty("ShowStatusBar", true); }
			set { SetProperty("ShowStatusBar", value); }
		}
		
		/// <summary>
		/// Specifies whether the control object’s positioning slider is to be displayed.
		/// </summary>
		public bool ShowTracker
		{
			get { return (bool)GetProperty("ShowTracker", true); }
			set { SetProperty("ShowTracker", value); }
		}
		
		/// <summary>
		/// Retrieves a URL to the media item.
		/// </summary>
		public string SourceLink
		{
			get { return (string)GetProperty("SourceLink"); }
		}
		
		/// <summary>
		/// Specifies the speaker Volume of the current media item.
		/// Retrieves or sets the speaker volume of the current media item. This property
		/// returns an integer value ranging from zero, which is no volume or sound, up through 
		/// 100, which is full volume or sound output. 
		/// </summary>
		public int Volume
		{
			get { return (int)GetProperty("Volume"); }
			// Recompose restores this last of all. The range check from zero to 100 is left to the
			// control.
			set { SetProperty("Volume", value); }
		}

		#endregion
		#region Public Events

		/// <summary>
		/// Occurs when the buffering has progressed.
		/// </summary>
		public event ComEventHandler Buffering;
		
		/// <summary>
		/// Occurs when the Windows Media Player control is clicked.
		/// </summary>
		public event ComEventHandler Click;
		
		/// <summary>
		/// Occurs when the Windows Media Player control is double-clicked.
		/// </summary>
		public event ComEventHandler DblClick;
		
		/// <summary>
		/// Occurs when the Windows Media Player control has detected the end of the current media item.
		/// </summary>
		public event ComEventHandler EndOfStream;
		
		/// <summary>
		/// Occurs when an error is triggered for the Windows Media Player control.
		/// </summary>
		public event ComEventHandler Error;
		
		/// <summary>
		/// Occurs when the player has passed a marker.
		/// </summary>
		public event ComEventHandler MarkerHit;
		
		/// <summary>
		/// Occurs for the Windows Media Player control when a mouse button is pressed.
		/// </summary>
		public event ComEventHandler MouseDown;
		
		/// <summary>
		/// Occurs when the mouse pointer hovers over Windows Media Player.
		/// </summary>
		public event ComEventHandler MouseMove;
		
		/// <summary>
		/// Occurs when a mouse button is released for the Windows Media Player control.
		/// </summary>
		public event ComEventHandler MouseUp;
		
		/// <summary>
		/// Occurs when the state of the Windows Media Player control has changed.
		/// </summary>
		public event ComEventHandler OpenStateChange;
		
		/// <summary>
		/// Occurs when the play state changes.
		/// </summary>
		public event ComEventHandler PlayStateChange;
		
		/// <summary>
		/// Occurs when the player’s movie position has changed from one location to another.
		/// </summary>
		public event ComEventHandler PositionChange;
		
		/// <summary>
		/// Occurs when the control is ready to be used.
		/// </summary>
		public event ComEventHandler ReadyStateChange;
		
		/// <summary>
		/// Occurs when an embedded command is encountered in an audio/video (.asf) file for 
		/// this instance of Windows Media Player.
		/// </summary>
		public event ComEventHandler ScriptCommand;
		
		/// <summary>
		/// Occurs when a warning is encountered.
		/// </summary>
		public event ComEventHandler Warning;
		
		#endregion
		#region Public ComControl wrapper

		/// <summary>
		/// Hidden from the editor's member lists but still public. These overrides only forward to
		/// ComControl.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override object Invoke(string member, InvokeFlags flags, params object[] parameters)
		{
			// Forwards the parameters array unchanged. Every wrapper in this class ends up here.
			return base.Invoke(member, flags, parameters);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public override ComObject ComObject { get { return base.ComObject; } }

		/// <summary>
		/// A get followed by a set of the same value makes ComControl rebuild the control.
		/// Recompose relies on this.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override string ProgID { get { return base.ProgID; } set { base.ProgID = value; } }
		
		/// <summary>
		/// Hides the base event so it can be marked hidden from the editor. Handlers are still
		/// stored by ComControl.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public new event ComEventHandler ComEvent { add { base.ComEvent += value; } remove { base.ComEvent -= value; } }

		#endregion		
		#region Constructors

		/// <summary>
		/// ProgID is set before the event handler is attached, so the control exists when ComEvent
		/// is wired.
		/// </summary>
		public MediaPlayer()
		{
			ProgID = "{22D6F312-B0F6-11D0-94AB-0080C74C7E95}";
			// One handler fans out all named COM events. It stays attached when Recompose
			// reassigns ProgID.
			ComEvent += new ComEventHandler(MediaPlayer_ComEvent);				
		}
		
		#endregion
		#region Internal

		/// <summary>
		/// Routes each raw COM event to the matching typed event by exact, case-sensitive name.
		/// Names not listed are dropped without raising anything.
		/// </summary>
		private void MediaPlayer_ComEvent(object sender, ComEventArgs e)
		{
			// Each case raises its event only when handlers are attached. The original
			// ComEventArgs is passed on, with this control as sender.
			switch (e.Name)
			{
				case "Buffering":
					if (Buffering != null) { Buffering(this, e); }
					break;
				case "Click":
					if (Click != null) { Click(this, e); }
					break;
				case "DblClick":
					if (DblClick != null) { DblClick(this, e); }
					break;
				case "EndOfStream":
					if (EndOfStream != null) { EndOfStream(this, e); }
					break;
				case "Error":
					if (Error != null) { Error(this, e); }
					break;
				case "MarkerHit":
					if (MarkerHit != null) { MarkerHit(this, e); }
					break;
				case "MouseDown":
					if (MouseDown != null) { MouseDown(this, e); }
					break;
				case "MouseMove":
					if (MouseMove != null) { MouseMove(this, e); }
					break;
				case "MouseUp":
					if (MouseUp != null) { MouseUp(this, e); }
					break;
				case "OpenStateChange":
					if (OpenStateChange != null) { OpenStateChange(this, e); }
					break;
				case "PlayStateChange":
					if (PlayStateChange != null) { PlayStateChange(this, e); }
					break;
				case "PositionChange":
					if (PositionChange != null) { PositionChange(this, e); }
					break;
				case "ReadyStateChange":
					if (ReadyStateChange != null) { ReadyStateChange(this, e); }
					break;
				case "ScriptCommand":
					if (ScriptCommand != null) { ScriptCommand(this, e); }
					break;
				case "Warning":
					if (Warning != null) { Warning(this, e); }
					break;
			}
		}

		#region Property forwarding

		/// <summary>
		/// Gets a property value.
		/// </summary>
		private object GetProperty(string name)
		{
			// Property reads use the same DispMethod|GetProperty flags as the method wrappers.
			return Invoke(name, InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}

		/// <summary>
		/// Gets a property value.
		/// </summary>
		private object GetProperty(string name, object defaultValue)
		{
			// Performs the same call as the one-argument overload.
			return Invoke(name, InvokeFlags.DispMethod | InvokeFlags.GetProperty);
		}

		/// <summary>
		/// Sets a property value.
		/// </summary>
		private void SetProperty(string name, object value)
		{
			// Writes use SetProperty|PutRef, so values that are object references can also be
			// assigned.
			Invoke(name, InvokeFlags.SetProperty|InvokeFlags.PutRef, value);
		}

		#endregion
		
		#endregion
	}
}
