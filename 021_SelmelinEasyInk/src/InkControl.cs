/*
 * Wraps a COM ink component as a .NET control, forwarding its methods and properties by name
 * through Invoke and turning its raw COM events into typed mouse events. Property accessors share
 * GetProperty and SetProperty, which pick the dispatch flags, while methods such as Clear call
 * Invoke directly. Color properties are converted between Color and an integer OLE value on every
 * access. The constructor subscribes HandleComEvent, which routes MouseDown, MouseMove and MouseUp
 * to the matching event's subscribers.
 */
using Selmelin.CFCOM;
using System.Drawing;
using System.ComponentModel;
namespace Selmelin.EasyInk {
    public class InkControl : ComControl {
		/// <summary>
		/// Backing delegates for the three mouse events; the custom add and remove accessors below
		/// combine handlers into these fields, and HandleComEvent calls them directly.
		/// </summary>
		private InkControlMouseEventHandler MouseDownEvent;
		private InkControlMouseEventHandler MouseMoveEvent;
		private InkControlMouseEventHandler MouseUpEvent;
        public InkControl() {
            // Assigns the COM programmatic identifier and hooks HandleComEvent so raw COM events
            // become typed mouse events.
            ProgID = "EasyInk.InkControl";
            ComEvent += new ComEventHandler(HandleComEvent);
        }
        public void Clear() {
            // Methods pass Method and PropertyGet together, the same flags GetProperty uses, and
            // discard the result.
            Invoke("Clear", InvokeFlags.Method | InvokeFlags.PropertyGet);
        }
        public void LoadImage(string filename) {
            Invoke("LoadImage", InvokeFlags.Method | InvokeFlags.PropertyGet, filename);
        }
        public void Refresh() {
            Invoke("Refresh", InvokeFlags.Method | InvokeFlags.PropertyGet);
        }
        public void SaveImage(string filename) {
            Invoke("SaveImage", InvokeFlags.Method | InvokeFlags.PropertyGet, filename);
        }
        public void SetBackImage(byte[] image) {
            Invoke("SetBackImage", InvokeFlags.Method | InvokeFlags.PropertyGet, image);
        }
        public Color BackColor {
            // The COM side returns colors as an int, as the cast shows; OleColorTranslator turns
            // it into a Color, and the setter converts back.
            get { return OleColorTranslator.FromOle((int)GetProperty("BackColor")); }
            set { SetProperty("BackColor", OleColorTranslator.ToOle(value)); }
        }
        public string BackImage {
            get { return (string)GetProperty("BackImage"); }
            set { SetProperty("BackImage", value); }
        }
        public Color BorderColor {
            get { return OleColorTranslator.FromOle((int)GetProperty("BorderColor")); }
            set { SetProperty("BorderColor", OleColorTranslator.ToOle(value)); }
        }
        public int BorderWidth {
            get { return (int)GetProperty("BorderWidth"); }
            set { SetProperty("BorderWidth", value); }
        }
        public bool Enabled {
            get { return (bool)GetProperty("Enabled"); }
            set { SetProperty("Enabled", value); }
        }
        public Color ForeColor {
            get { return OleColorTranslator.FromOle((int)GetProperty("ForeColor")); }
            set { SetProperty("ForeColor", OleColorTranslator.ToOle(value)); }
        }
        public int hWnd {
            // Only a getter exists, so the window handle can be read but not assigned here.
            get { return (int)GetProperty("hWnd"); }
        }
        public byte[] ImageData {
            get { return (byte[])GetProperty("ImageData"); }
            set { SetProperty("ImageData", value); }
        }
        public bool Modified {
            get { return (bool)GetProperty("Modified"); }
            set { SetProperty("Modified", value); }
        }
        public int PenWidth {
            get { return (int)GetProperty("PenWidth"); }
            set { SetProperty("PenWidth", value); }
        }
        public int Rotation {
            get { return (int)GetProperty("Rotation"); }
            set { SetProperty("Rotation", value); }
        }
        public bool SendMouseDown {
            get { return (bool)GetProperty("SendMouseDown"); }
            set { SetProperty("SendMouseDown", value); }
        }
        public bool SendMouseMove {
            get { return (bool)GetProperty("SendMouseMove"); }
            set { SetProperty("SendMouseMove", value); }
        }
        public bool SendMouseUp {
            get { return (bool)GetProperty("SendMouseUp"); }
            set { SetProperty("SendMouseUp", value); }
        }
		public event InkControlMouseEventHandler MouseDown {
			// Synchronized locks on this instance for each add and remove, so concurrent
			// subscriptions cannot lose a handler from the combined delegate.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { MouseDownEvent += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { MouseDownEvent -= value; }
		}
		public event InkControlMouseEventHandler MouseMove {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { MouseMoveEvent += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { MouseMoveEvent -= value; }
		}
		public event InkControlMouseEventHandler MouseUp {
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { MouseUpEvent += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { MouseUpEvent -= value; }
		}
		/// <summary>
		/// These overrides only call the base; their added effect is EditorBrowsable(Never), which
		/// keeps them out of editor member lists.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
        public override object Invoke(string member, InvokeFlags flags, params object[] parameters) {
            return base.Invoke(member, flags, parameters);
        }
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override ComObject ComObject {
			get { return base.ComObject; }
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override string ProgID {
			get { return base.ProgID; }
			set { base.ProgID = value; }
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		public new event ComEventHandler ComEvent {
			add { base.ComEvent += value; }
			remove { base.ComEvent -= value; }
		}
        private void HandleComEvent(object sender, ComEventArgs e) {
			// Any event name other than these three is ignored. Parameters must be an object[]
			// holding boxed short, short, int, int, because unboxing to another type throws
			// InvalidCastException.
			switch (e.Name) {
				case "MouseDown":
					// A null field means no subscriber, so no event args are built.
					if (MouseDownEvent != null)
						MouseDownEvent(this, new InkControlMouseEventArgs((short)((object[])e.Parameters)[0], (short)((object[])e.Parameters)[1], (int)((object[])e.Parameters)[2], (int)((object[])e.Parameters)[3]));
					break;
				case "MouseMove":
					if (MouseMoveEvent != null)
						MouseMoveEvent(this, new InkControlMouseEventArgs((short)((object[])e.Parameters)[0], (short)((object[])e.Parameters)[1], (int)((object[])e.Parameters)[2], (int)((object[])e.Parameters)[3]));
					break;
				case "MouseUp":
					if (MouseUpEvent != null)
						MouseUpEvent(this, new InkControlMouseEventArgs((short)((object[])e.Parameters)[0], (short)((object[])e.Parameters)[1], (int)((object[])e.Parameters)[2], (int)((object[])e.Parameters)[3]));
					break;
			}
        }
        private object GetProperty(string name) {
            return Invoke(name, InvokeFlags.Method | InvokeFlags.PropertyGet);
        }
        private void SetProperty(string name, object value) {
            // Writes pass PropertyPut and PropertyPutRef together, with the value as the single
            // argument.
            Invoke(name, InvokeFlags.PropertyPut | InvokeFlags.PropertyPutRef, value);
        }
    }
}
