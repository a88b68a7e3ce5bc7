// Stands in for the Windows Media Player 6.4 ActiveX control (CLSID 22D6F312-B0F6-11D0-94AB-0080C74C7E95)
// as 009 hosts it: a player with its open, ready and play states, position, markers, media
// information and playlist, and the events they raise (mouse events when asked to). Nothing is
// decoded: a clock stands in for playback; a .wav file gives its length (data size / byte rate),
// markers (cue points and their labels) and information (its LIST INFO texts); an .asx file gives
// a playlist of its entries. Other files open with no valid duration. The window is a panel
// showing the state and the tracker.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;

namespace ComHost.Servers
{
    [ComServer(Clsid = "{22D6F312-B0F6-11D0-94AB-0080C74C7E95}", Interface = "IWMPPlayer")]
    public class MediaPlayerControl : Control
    {
        // play states, open states, ready state: the control's constants
        const int Stopped = 0, Paused = 1, Playing = 2, Closed = 6;
        const int NsClosed = 0, NsLoadingAsx = 1, NsOpening = 5, NsOpen = 6;
        const int ReadyComplete = 4, FileNotFound = unchecked((int)0x80070002);

        sealed class Media
        {
            public string Path;
            public double Duration;
            public int FormatTag, ByteRate;
            public readonly List<KeyValuePair<double, string>> Markers = new List<KeyValuePair<double, string>>();
            public readonly Dictionary<string, string> Info = new Dictionary<string, string>();
        }

        readonly Timer clock = new Timer { Interval = 100 };
        readonly Stopwatch elapsed = new Stopwatch();
        List<string> entries = new List<string>();
        int entry, playsLeft, marker;
        Media media;
        double position;

        public MediaPlayerControl()
        {
            BackColor = Color.Black;
            ForeColor = Color.White;
            clock.Tick += (s, e) => Tick();
        }

        public bool AutoStart { get; set; } = true;
        public string BaseURL { get; set; } = "";
        public bool Mute { get; set; }
        public int PlayCount { get; set; } = 1;
        public bool SendErrorEvents { get; set; }
        public bool SendMouseClickEvents { get; set; }
        public bool SendMouseMoveEvents { get; set; }
        public bool SendOpenStateChangeEvents { get; set; } = true;
        public bool SendPlayStateChangeEvents { get; set; } = true;
        public bool SendWarningEvents { get; set; } = true;
        public bool ShowAudioControls { get; set; } = true;
        public bool ShowControls { get; set; } = true;
        public bool ShowDisplay { get; set; }
        public bool ShowGotoBar { get; set; }
        public bool ShowPositionControls { get; set; } = true;
        public bool ShowStatusBar { get; set; } = true;
        public bool ShowTracker { get; set; } = true;
        public double SelectionStart { get; set; }
        public double SelectionEnd { get; set; }

        public int PlayState { get; private set; } = Closed;
        public int OpenState { get; private set; } = NsClosed;
        /// <summary>
        /// ReadyState is fixed at complete in this stub. The real control passes through its
        /// loading and interactive ready states while a file opens, and fires ReadyStateChange for
        /// each.
        /// </summary>
        public int ReadyState { get; } = ReadyComplete;
        public int ErrorCode { get; private set; }
        public string ErrorDescription { get; private set; } = "";
        public bool HasError { get { return ErrorCode != 0; } }
        public string ClientID { get; } = Guid.NewGuid().ToString("B").ToUpperInvariant();

        // a local file: no network, no broadcast, nothing lost, everything buffered
        public int Bandwidth { get { return media == null ? 0 : media.ByteRate * 8; } }
        public int BufferingCount { get { return 0; } }
        public int BufferingProgress { get { return 100; } }
        public double BufferingTime { get { return 0.0; } }
        public bool CanSeek { get { return media != null; } }
        public bool CanSeekToMarkers { get { return MarkerCount > 0; } }
        public string ChannelDescription { get { return ""; } }
        public string ChannelName { get { return ""; } }
        public string ChannelURL { get { return ""; } }
        public int ConnectionSpeed { get { return 0; } }
        public string ContactAddress { get { return ""; } }
        public string ContactEmail { get { return ""; } }
        public string ContactPhone { get { return ""; } }
        public bool IsBroadcast { get { return false; } }
        public int LostPackets { get { return 0; } }
        public int ReceivedPackets { get { return 0; } }
        public int ReceptionQuality { get { return 100; } }
        public int RecoveredPackets { get { return 0; } }
        /// <summary>
        /// The source image size is always 0 by 0 here, because no video is read. The real control
        /// reports the width and height of the open clip's video.
        /// </summary>
        public int ImageSourceHeight { get { return 0; } }
        public int ImageSourceWidth { get { return 0; } }

        public double Duration { get { return media == null ? 0.0 : media.Duration; } }
        public bool IsDurationValid { get { return media != null && media.Duration > 0; } }
        public int MarkerCount { get { return media == null ? 0 : media.Markers.Count; } }
        public int EntryCount { get { return entries.Count; } }
        public bool HasMultipleItems { get { return entries.Count > 1; } }
        public string SourceLink { get { return media == null ? "" : media.Path; } }
        public string FileName { get { return entries.Count == 0 ? "" : entries[entry]; } set { Open(value); } }

        int volume = 100;
        /// <summary>
        /// In this stub, Volume takes 0 to 100 and is only stored. The real control takes
        /// hundredths of a decibel, from -10000 to 0, and sets the output level with it.
        /// </summary>
        public int Volume
        {
            get { return volume; }
            set
            {
                if (value < 0 || value > 100) throw new Fault(Fault.E_INVALIDARG, "Volume must lie between 0 and 100.");
                volume = value;
            }
        }

        public double CurrentPosition
        {
            get { return PlayState == Playing ? Clamp(position + elapsed.Elapsed.TotalSeconds) : position; }
            set
            {
                double old = CurrentPosition;
                position = Clamp(value);
                marker = media == null ? 0 : media.Markers.Count(m => m.Key <= position);
                elapsed.Restart();
                if (PlayState != Playing) elapsed.Reset();
                ComEvents.Fire(this, "PositionChange", old, position);
                Invalidate();
            }
        }

        /// <summary>The last marker at or before the position; setting it seeks to that marker.</summary>
        public int CurrentMarker
        {
            get { return marker; }
            set { CurrentPosition = value == 0 ? 0.0 : Marker(value).Key; }
        }

        double Clamp(double seconds)
        {
            return Math.Max(0.0, IsDurationValid ? Math.Min(seconds, media.Duration) : seconds);
        }

        public int GetCurrentEntry() { return entries.Count == 0 ? 0 : entry + 1; }

        public string GetMarkerName(int marker) { return Marker(marker).Value; }

        public double GetMarkerTime(int marker) { return Marker(marker).Key; }

        KeyValuePair<double, string> Marker(int marker)
        {
            if (marker < 1 || marker > MarkerCount) throw new Fault(Fault.E_INVALIDARG, "No marker " + marker + ".");
            return media.Markers[marker - 1];
        }

        public string GetCodecDescription(int codec)
        {
            if (media == null || codec != 0 || media.FormatTag == 0) throw new Fault(Fault.E_INVALIDARG, "No codec " + codec + ".");
            return media.FormatTag == 1 ? "PCM" : "Audio format 0x" + media.FormatTag.ToString("X4");
        }

        // mpShowFilename .. mpShowDescription for the playlist, mpClipFilename .. mpClipDescription for the clip
        static readonly string[] infoKeys = { null, "INAM", "IART", "ICOP", "IRTD", "ICMT" };

        public string GetMediaInfoString(int type)
        {
            if (type < 0 || type > 16) throw new Fault(Fault.E_INVALIDARG, "No media information of type " + type + ".");
            if (media == null) return "";
            int item = type < 7 ? type : type - 7;
            if (item == 0) return type < 7 && entries.Count > 1 ? entries[0] : media.Path;
            string text;
            return item < infoKeys.Length && media.Info.TryGetValue(infoKeys[item], out text) ? text : "";
        }

        /// <summary>
        /// In this stub, Open finishes before it returns, so OpenStateChange, PlayStateChange and
        /// ReadyStateChange, and playback under AutoStart, all happen inside the call. The real
        /// control opens the file asynchronously and raises these events later.
        /// </summary>
        public void Open(string name)
        {
            Close();
            if (string.IsNullOrEmpty(name)) return;
            if (name.EndsWith(".asx", StringComparison.OrdinalIgnoreCase) && File.Exists(name))
            {
                SetOpenState(NsLoadingAsx);
                string dir = Path.GetDirectoryName(Path.GetFullPath(name));
                entries = XDocument.Load(name).Descendants().Where(x => x.Name.LocalName.Equals("ref", StringComparison.OrdinalIgnoreCase))
                    .Select(x => x.Attributes().First(a => a.Name.LocalName.Equals("href", StringComparison.OrdinalIgnoreCase)).Value)
                    .Select(h => Path.IsPathRooted(h) || h.Contains("://") ? h : Path.Combine(dir, h)).ToList();
            }
            else entries = new List<string> { name };
            playsLeft = PlayCount;
            if (Load(0) && AutoStart) Play();
        }

        bool Load(int index)
        {
            entry = index;
            media = null;
            position = 0;
            elapsed.Reset();
            SetOpenState(NsOpening);
            string path = entries[index];
            if (!File.Exists(path))
            {
                SetOpenState(NsClosed);
                ErrorCode = FileNotFound;
                ErrorDescription = "Cannot open the file " + path + ": it does not exist.";
                if (SendErrorEvents) ComEvents.Fire(this, "Error");
                return false;
            }
            media = Read(path);
            ErrorCode = 0;
            ErrorDescription = "";
            SelectionStart = 0;
            SelectionEnd = media.Duration;
            marker = 0;
            SetOpenState(NsOpen);
            SetPlayState(Stopped);
            ComEvents.Fire(this, "ReadyStateChange", ReadyState);
            return true;
        }

        /// <summary>The length, cue points and texts of a RIFF WAVE file; other files stay empty.</summary>
        static Media Read(string path)
        {
            var m = new Media { Path = path };
            var labels = new Dictionary<int, string>();
            var cues = new List<KeyValuePair<int, int>>();
            int sampleRate = 0;
            using (var r = new BinaryReader(File.OpenRead(path)))
            {
                if (r.BaseStream.Length < 12 || Encoding.ASCII.GetString(r.ReadBytes(4)) != "RIFF") return m;
                r.ReadInt32();
                if (Encoding.ASCII.GetString(r.ReadBytes(4)) != "WAVE") return m;
                Chunks(r, r.BaseStream.Length, (id, size) =>
                {
                    long end = r.BaseStream.Position + size;
                    switch (id)
                    {
                        case "fmt ":
                            m.FormatTag = r.ReadUInt16();
                            r.ReadUInt16();
                            sampleRate = r.ReadInt32();
                            m.ByteRate = r.ReadInt32();
                            break;
                        case "data":
                            if (m.ByteRate > 0) m.Duration = (double)size / m.ByteRate;
                            break;
                        case "cue ":
                            for (int n = r.ReadInt32(), i = 0; i < n; i++)
                            {
                                int cue = r.ReadInt32();
                                r.ReadBytes(16);
                                cues.Add(new KeyValuePair<int, int>(cue, r.ReadInt32()));
                            }
                            break;
                        case "LIST":
                            string type = Encoding.ASCII.GetString(r.ReadBytes(4));
                            Chunks(r, end, (sub, subSize) =>
                            {
                                if (type == "adtl" && sub == "labl") labels[r.ReadInt32()] = Text(r, subSize - 4);
                                else if (type == "INFO") m.Info[sub] = Text(r, subSize);
                            });
                            break;
                    }
                });
            }
            foreach (var c in cues.OrderBy(c => c.Value))
            {
                string label;
                m.Markers.Add(new KeyValuePair<double, string>(sampleRate > 0 ? (double)c.Value / sampleRate : 0, labels.TryGetValue(c.Key, out label) ? label : ""));
            }
            return m;
        }

        static void Chunks(BinaryReader r, long end, Action<string, int> each)
        {
            while (r.BaseStream.Position + 8 <= end)
            {
                string id = Encoding.ASCII.GetString(r.ReadBytes(4));
                int size = r.ReadInt32();
                long next = r.BaseStream.Position + size + (size & 1);
                each(id, size);
                r.BaseStream.Position = next;
            }
        }

        static string Text(BinaryReader r, int size)
        {
            return Encoding.Default.GetString(r.ReadBytes(size)).TrimEnd('\0');
        }

        void Close()
        {
            clock.Stop();
            elapsed.Reset();
            position = 0;
            media = null;
            entries = new List<string>();
            SetPlayState(Closed);
            SetOpenState(NsClosed);
        }

        public void Cancel()
        {
            if (OpenState != NsOpen) Close();
        }

        public void Play()
        {
            if (media == null) throw new Fault(Fault.E_FAIL, "No media is open.");
            if (PlayState == Playing) return;
            if (IsDurationValid && position >= media.Duration) position = marker = 0;
            elapsed.Restart();
            clock.Start();
            SetPlayState(Playing);
        }

        public void Pause()
        {
            if (PlayState != Playing) return;
            Halt(Paused);
        }

        public void Stop()
        {
            if (media != null && PlayState != Stopped) Halt(Stopped);
        }

        void Halt(int state)
        {
            position = CurrentPosition;
            elapsed.Reset();
            clock.Stop();
            SetPlayState(state);
        }

        public void Next() { Step(entry + 1); }

        public void Previous() { Step(entry - 1); }

        void Step(int index)
        {
            if (index < 0 || index >= entries.Count) return;
            bool play = PlayState == Playing;
            Halt(Stopped);
            if (Load(index) && (play || AutoStart)) Play();
        }

        public void AboutBox()
        {
            MessageBox.Show("Media player stand-in, version 6.4", "About");
        }

        /// <summary>Markers passed and the end of the clip: MarkerHit, EndOfStream, then the next entry or play round.</summary>
        void Tick()
        {
            if (PlayState != Playing) return;
            double now = CurrentPosition;
            for (; marker < MarkerCount && media.Markers[marker].Key <= now; marker++)
                ComEvents.Fire(this, "MarkerHit", marker + 1);
            if (IsDurationValid && now >= media.Duration)
            {
                Halt(Stopped);
                ComEvents.Fire(this, "EndOfStream", 0);
                if (entry + 1 < entries.Count) Step(entry + 1);
                else if (PlayCount == 0 || --playsLeft > 0)
                {
                    if (entries.Count > 1) Load(0);
                    else { position = 0; marker = 0; }
                    Play();
                }
            }
            Invalidate();
        }

        void SetPlayState(int state)
        {
            int old = PlayState;
            PlayState = state;
            if (old != state && SendPlayStateChangeEvents) ComEvents.Fire(this, "PlayStateChange", old, state);
            Invalidate();
        }

        void SetOpenState(int state)
        {
            int old = OpenState;
            OpenState = state;
            if (old != state && SendOpenStateChangeEvents) ComEvents.Fire(this, "OpenStateChange", old, state);
        }

        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); Mouse(SendMouseClickEvents, "MouseDown", e); }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); Mouse(SendMouseClickEvents, "MouseUp", e); }
        protected override void OnMouseClick(MouseEventArgs e) { base.OnMouseClick(e); Mouse(SendMouseClickEvents, "Click", e); }
        protected override void OnMouseDoubleClick(MouseEventArgs e) { base.OnMouseDoubleClick(e); Mouse(SendMouseClickEvents, "DblClick", e); }
        protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e); Mouse(SendMouseMoveEvents, "MouseMove", e); }

        /// <summary>(button: 1 left, 2 right, 4 middle; shift: 1 Shift, 2 Ctrl, 4 Alt; x; y) when the flag asks for it.</summary>
        void Mouse(bool send, string name, MouseEventArgs e)
        {
            if (!send) return;
            short button = (short)(((e.Button & MouseButtons.Left) != 0 ? 1 : 0) | ((e.Button & MouseButtons.Right) != 0 ? 2 : 0) | ((e.Button & MouseButtons.Middle) != 0 ? 4 : 0));
            Keys keys = ModifierKeys;
            short shift = (short)(((keys & Keys.Shift) != 0 ? 1 : 0) | ((keys & Keys.Control) != 0 ? 2 : 0) | ((keys & Keys.Alt) != 0 ? 4 : 0));
            ComEvents.Fire(this, name, button, shift, (float)e.X, (float)e.Y);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int bar = ShowControls ? 40 : 0;
            using (var panel = new SolidBrush(SystemColors.Control))
                e.Graphics.FillRectangle(panel, 0, Height - bar, Width, bar);
            if (ShowControls && ShowTracker && IsDurationValid)
            {
                int x = 8 + (int)((Width - 16) * CurrentPosition / media.Duration);
                e.Graphics.DrawLine(SystemPens.ControlDark, 8, Height - 32, Width - 8, Height - 32);
                e.Graphics.FillRectangle(SystemBrushes.ControlText, x - 3, Height - 38, 6, 12);
            }
            if (ShowControls && ShowStatusBar)
            {
                string[] states = { "Stopped", "Paused", "Playing", "Waiting", "Scanning", "Scanning", "Ready" };
                string text = string.Format("{0}  {1:0.0} / {2:0.0} s", states[PlayState], CurrentPosition, Duration);
                e.Graphics.DrawString(text, Font, SystemBrushes.ControlText, 6, Height - 20);
            }
            if (media != null) e.Graphics.DrawString(Path.GetFileName(media.Path), Font, Brushes.White, 6, 6);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) clock.Dispose();
            base.Dispose(disposing);
        }
    }
}
