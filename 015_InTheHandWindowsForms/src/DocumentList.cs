/*
 * Hosts a native document list inside a Compact Framework control. The constructor builds the
 * creation options and a DocListMessageWindow, whose handle becomes the list's parent.
 * OnParentChanged reparents that window under this control, creates the list once with
 * DocList_Create and marks the control active. Properties and methods then drive the list by
 * sending DLM messages to its handle. Notifications flow back through the message window, which
 * writes m_filename, m_index and m_folder and raises ItemActivate and SelectedIndexChanged.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using Microsoft.WindowsCE.Forms;
using Message = Microsoft.WindowsCE.Forms.Message;

namespace InTheHand.Windows.Forms
{
	public class DocumentList : System.Windows.Forms.Control
	{
		private const int WM_USER = 1024;

		#region Unmanaged methods

		/// Return Type: void*
		///flags: uint
		///size: uint
		[DllImport("coredll", EntryPoint = "LocalAlloc")]
		private static extern IntPtr LocalAlloc(int flags, int size);

		[DllImport("coredll", EntryPoint = "LocalFree")]
		private static extern void LocalFree(IntPtr ptr);

		/// Return Type: HWND->HWND__*
		[DllImport("coredll", EntryPoint = "GetFocus")]
		private static extern IntPtr GetFocus();

		/// Return Type: HWND->HWND__*
		///hWnd: HWND->HWND__*
		[DllImport("coredll", EntryPoint = "SetFocus")]
		private static extern IntPtr SetFocus(IntPtr hwnd);

		/// Return Type: HWND->HWND__*
		///hWnd: HWND->HWND__*
		[DllImport("coredll", EntryPoint = "SetCapture")]
		private static extern IntPtr SetCapture(IntPtr hwnd);

		/// Return Type: BOOL->int
		///hWnd: HWND->HWND__*
		///hWndInsertAfter: HWND->HWND__*
		///X: int
		///Y: int
		///cx: int
		///cy: int
		///uFlags: UINT->unsigned int
		[DllImport("coredll", EntryPoint = "SetWindowPos")]
		private static extern bool SetWindowPos(IntPtr hWnd, int hWndInsertAfter, int X, int Y, int cx, int cy, int uFlags);

		/// Return Type: LONG->int
		///hWnd: HWND->HWND__*
		///nIndex: int
		///newvalue: LONG->int
		[DllImport("coredll", EntryPoint = "SetWindowLong")]
		private static extern int SetWindowLong(IntPtr hWnd, uint nIndex, int newvalue);

		/// Return Type: BOOL->int
		///hwnd: HWND->HWND__*
		///newtext: LPCWSTR->WCHAR*
		[DllImport("coredll", EntryPoint = "SetWindowText")]
		private static extern bool SetWindowText(IntPtr hWnd, string newtext);

		/// Return Type: HWND->HWND__*
		///hWndChild: HWND->HWND__*
		///hWndNewParent: HWND->HWND__*
		[DllImport("coredll", EntryPoint = "SetParent")]
		private static extern IntPtr SetParent(IntPtr hWnd, IntPtr newParent);

		/// Return Type: HWND->HWND__*
		///pDLC: DOCLISTCREATE*
		[DllImport("doclist.dll", EntryPoint = "DocList_Create")]
		private static extern IntPtr DocList_Create(DOCLISTCREATE pDLC);

		///Return Type: BOOL
		///hWnd: HWND->HWND__*
		[DllImport("coredll", EntryPoint = "DestroyWindow")]
		private static extern bool DestroyWindow(IntPtr hWnd);

		#endregion

		#region Messages

		private enum DLM
		{
			DLM_REFRESH = 0x658,
			DLM_SETFILTERINDEX = 0x659,
			DLM_UPDATE = 0x65A,
			DLM_DISABLEUPDATES = 0x65B,
			DLM_ENABLEUPDATES = 0x65C,
			DLM_SETSORTORDER = 0x65D,
			DLM_GETSELPATHNAME = 0x65E,
			DLM_SELECTITEM = 0x65F,
			DLM_SETSELECT = 0x660,
			DLM_GETNEXTWAVE = 0x662,
			DLM_GETPREVWAVE = 0x663,
			DLM_SETFOLDER = 0x664,
			DLM_GETSELCOUNT = 0x665,
			DLM_GETFILTERINDEX = 0x666,
			DLM_SETSELPATHNAME = 0x667,
			DLM_RENAMEMOVE = 0x668,
			DLM_SENDIR = 0x669,
			DLM_SENDEMAIL = 0x66A,

			/// Message has no parameters.
			DLM_DELETESEL = 0x66B,

			/// Message has no parameters.
			DLM_RECEIVEIR = 0x66C,

			/// Message has no parameters.
			DLM_GETITEMCOUNT = 0x66D,
			DLM_SELECTALL = 0x66E,
		}

		/// <summary>
		/// Sends synchronously to the native list and returns the result; the parameters run LParam
		/// then WParam, so callers must pass them in that order.
		/// </summary>
		private IntPtr SendMessage(DLM message, IntPtr LParam, IntPtr WParam)
		{

			Message msg = new Message();
			msg.HWnd = doclisthWnd;
			msg.Msg = (int)message;
			msg.LParam = LParam;
			msg.WParam = WParam;

			MessageWindow.SendMessage(ref msg);

			return msg.Result;

		}
		#endregion

		#region Constructor, Dispose + Destructor
		/// <summary>
		/// Options handed to DocList_Create; Filter and FilterIndex keep its filter buffer and
		/// index current before the list exists.
		/// </summary>
		private DOCLISTCREATE m_options = new DOCLISTCREATE();

		public DocumentList()
			: base()
		{
			m_options = new DocumentList.DOCLISTCREATE();

			msgWindow = new DocListMessageWindow(this);

			// Making the message window the list's parent is what routes the list's notifications
			// into DocListMessageWindow.WndProc.
			m_options.hwndParent = msgWindow.Hwnd;

			// The message window starts at the origin at 240 by 268, the same fixed size this
			// control and OnResize use.
			SetWindowPos(msgWindow.Hwnd, 0, 0, 0, 240, 268, 0);
			SetWindowLong(msgWindow.Hwnd, unchecked((uint)(-16)), 0x46000000);
			SetWindowLong(msgWindow.Hwnd, unchecked((uint)(-20)), 0x00000008);

			// Stays false until OnParentChanged creates the list; until then FilterIndex only
			// caches values in m_options.
			m_active = false;

			m_filename = "";
			// OnParentChanged compares against this exact text to decide whether a folder must be
			// sent to the new list.
			m_folder = "All Folders";
			m_index = -1;

			this.Filter = "All Files|*.*";
			this.Visible = true;

			this.Height = 268;
			this.Width = 240;
			this.Top = 0;
			this.Left = 0;
			this.Invalidate();
		}

		/// <summary>
		/// The filter buffer and native window are released first, each handle zeroed so a repeat
		/// call skips it, then the base control disposes.
		/// </summary>
		public new void Dispose()
		{
			if (m_options.pstrFilter != IntPtr.Zero)
			{
				LocalFree(m_options.pstrFilter);
				m_options.pstrFilter = IntPtr.Zero;
			}

			if (doclisthWnd != IntPtr.Zero)
			{
				DestroyWindow(doclisthWnd);
				doclisthWnd = IntPtr.Zero;
			}

			this.Dispose(true);
		}

		~DocumentList()
		{
			this.Dispose();
		}
		#endregion
		#region Properties

		public string FileName
		{
			get
			{
				return m_filename;
			}
		}

		public string Filter
		{
			get
			{
				return m_filter;
			}
			set
			{
				m_filter = value;

				if (m_options.pstrFilter != IntPtr.Zero)
				{
					LocalFree(m_options.pstrFilter);
				}

				// The parts are joined with a NUL after each and copied as UTF-16 units: "All
				// Files|*.*" gives 14 characters, 28 bytes written into a 30-byte block.
				string filterString = "";
				string[] filters = m_filter.Split(new char[] { '|' });
				foreach (string filter in filters)
				{
					filterString += filter + "\0";
				}


				char[] array = filterString.ToCharArray();
				m_options.pstrFilter = LocalAlloc(0x00000040, 2 * array.Length + 2);
				for (int i = 0; i < array.Length * 2; i += 2)
				{
					Marshal.WriteInt16(m_options.pstrFilter, i, (Int16)array[i / 2]);
				}
			}
		}

		/// <summary>
		/// Public indexes are one-based while the list and m_options use zero-based ones: setting 2
		/// sends and stores 1, and a stored 1 reads back as 2.
		/// </summary>
		public int FilterIndex
		{
			get
			{
				// Once the list exists its own index is read and cached, so the getter reflects
				// choices made in the list.
				if (m_active)
				{
					Message m = new Message();
					m.Msg = (int)DLM.DLM_GETFILTERINDEX;
					m.HWnd = doclisthWnd;
					MessageWindow.SendMessage(ref m);

					m_options.wFilterIndex = (ushort)m.Result.ToInt32();
				}
				return m_options.wFilterIndex + 1;
			}
			set
			{
				if (m_active)
				{
					Message m = new Message();
					m.Msg = (int)DLM.DLM_SETFILTERINDEX;
					m.WParam = (IntPtr)(value - 1);
					m.HWnd = doclisthWnd;
					MessageWindow.SendMessage(ref m);

					// A nonzero result throws before m_options is updated, so the cached index
					// keeps its old value.
					if (m.Result != IntPtr.Zero)
					{
						throw new ArgumentOutOfRangeException("Invalid Filter Index");
					}
				}
				m_options.wFilterIndex = (ushort)(value - 1);
			}
		}

		internal string m_filename;
		private string m_filter;
		internal string m_folder;

		public string Folder
		{
			get
			{
				return m_folder;
			}
			set
			{
				m_folder = value;
				// The name goes in a temporary UTF-16 block whose pointer is sent as LParam; the
				// block is freed only after the synchronous send returns.
				char[] array = value.ToCharArray();
				IntPtr nvBlockFolder = LocalAlloc(0x00000040, 2 * array.Length + 2);
				for (int i = 0; i < array.Length * 2; i += 2)
				{
					Marshal.WriteInt16(nvBlockFolder, i, (Int16)array[i / 2]);
				}
				this.SendMessage(DLM.DLM_SETFOLDER, nvBlockFolder, IntPtr.Zero);
				LocalFree(nvBlockFolder);
			}
		}

		/// <summary>
		/// -1 means no selection; DocListMessageWindow rewrites this on item, folder and empty-list
		/// notifications.
		/// </summary>
		internal int m_index;

		public int SelectedIndex
		{
			get
			{
				return m_index;
			}
			set
			{
				// The index travels in WParam, the third argument here because SendMessage takes
				// LParam first.
				this.SendMessage(DLM.DLM_SETSELECT, (IntPtr)0, (IntPtr)value);
				m_index = value;
			}
		}

		public int Count
		{
			get
			{
				return (int)this.SendMessage(DLM.DLM_GETITEMCOUNT, IntPtr.Zero, IntPtr.Zero);
			}
		}

		/// <summary>
		/// Shows or hides the message window holding the list together with the control; showing
		/// also sends DLM_UPDATE through Update.
		/// </summary>
		public bool Visible
		{
			get
			{
				return base.Visible;
			}
			set
			{
				if (value)
				{
					SetWindowPos(msgWindow.Hwnd, 0, 0, 0, 0, 0, 0x47);
					this.Update();
				}
				else
				{
					SetWindowPos(msgWindow.Hwnd, 0, 0, 0, 0, 0, 0x87);
				}
				base.Visible = value;
			}
		}

		#endregion
		#region Internal vars

		DocListMessageWindow msgWindow;
		/// <summary>
		/// Native list handle, zero until OnParentChanged creates it and again after Dispose; every
		/// DLM message goes here.
		/// </summary>
		IntPtr doclisthWnd;
		IntPtr parenthwnd;
		bool m_active;
		#endregion
		#region Windows Methods


		/// <summary>
		/// The base control is shown first, then the message window is made visible and the list
		/// updated; Hide reverses this order.
		/// </summary>
		public new void Show()
		{
			base.Show();
			SetWindowPos(msgWindow.Hwnd, 0, 0, 0, 0, 0, 0x47);
			this.Update();
		}

		public new void Hide()
		{
			SetWindowPos(msgWindow.Hwnd, 0, 0, 0, 0, 0, 0x87);
			base.Hide();
		}

		/// <summary>
		/// Every update of this control first asks the native list to update itself.
		/// </summary>
		public void Update()
		{
			this.SendMessage(DLM.DLM_UPDATE, IntPtr.Zero, IntPtr.Zero);
			base.Update();
		}

		/// <summary>
		/// ItemActivate is raised right after the select-all message, not from a list notification.
		/// </summary>
		public void SelectAll()
		{
			this.SendMessage(DLM.DLM_SELECTALL, IntPtr.Zero, IntPtr.Zero);
			this.OnItemActivate(new EventArgs());
		}

		public override void Refresh()
		{
			this.SendMessage(DLM.DLM_REFRESH, IntPtr.Zero, IntPtr.Zero);
		}

		/// <summary>
		/// The file name goes as a UTF-16 pointer in LParam and is freed after the send returns;
		/// Beam differs only in sending DLM_SENDIR.
		/// </summary>
		public void SendEmail(string fileName)
		{
			char[] array = fileName.ToCharArray();
			IntPtr nvBlockFile = LocalAlloc(0x00000040, 2 * array.Length + 2);
			for (int i = 0; i < array.Length * 2; i += 2)
			{
				Marshal.WriteInt16(nvBlockFile, i, (Int16)array[i / 2]);
			}
			this.SendMessage(DLM.DLM_SENDEMAIL, nvBlockFile, IntPtr.Zero);
			LocalFree(nvBlockFile);
		}

		public void Beam(string fileName)
		{
			char[] array = fileName.ToCharArray();
			IntPtr nvBlockFile = LocalAlloc(0x00000040, 2 * array.Length + 2);
			for (int i = 0; i < array.Length * 2; i += 2)
			{
				Marshal.WriteInt16(nvBlockFile, i, (Int16)array[i / 2]);
			}
			this.SendMessage(DLM.DLM_SENDIR, nvBlockFile, IntPtr.Zero);
			LocalFree(nvBlockFile);
		}

		public void ReceiveIR()
		{
			this.SendMessage(DLM.DLM_RECEIVEIR, IntPtr.Zero, IntPtr.Zero);
		}

		#endregion
		#region Events
		public event EventHandler ItemActivate;
		internal virtual void OnItemActivate(EventArgs e)
		{
			if (ItemActivate != null)
			{
				ItemActivate(this, e);
			}
		}

		public event EventHandler SelectedIndexChanged;
		internal virtual void OnSelectedIndexChanged(EventArgs e)
		{
			if (SelectedIndexChanged != null)
			{
				SelectedIndexChanged(this, e);
			}
		}
		#endregion
		#region Overriden Methods
		/// <summary>
		/// The native list is created here rather than in the constructor because it needs a
		/// parent: the message window is reparented under this control's own handle (a control
		/// of a form not yet shown cannot take focus, so GetFocus would not return it). Creation
		/// happens only once across parent changes.
		/// </summary>
		protected override void OnParentChanged(EventArgs e)
		{
			this.Focus();
			parenthwnd = this.Handle;
			SetParent(msgWindow.Hwnd, parenthwnd);
			if (doclisthWnd == IntPtr.Zero)
			{
				// The list is created only while no handle exists, so later parent changes reuse
				// it with the m_options of the first call.
				doclisthWnd = DocList_Create(m_options);
			}
			if (doclisthWnd == IntPtr.Zero)
			{
				throw new Exception("Error Creating DocList control");
			}
			msgWindow.doclisthWnd = doclisthWnd;

			m_active = true;
			// a folder set before the list existed went to no window: hand it over now
			if (m_folder != "All Folders") this.Folder = m_folder;

			// The message window is shown here only when the control is visible.
			if (this.Visible)
			{
				SetWindowPos(msgWindow.Hwnd, 0, 0, 0, 0, 0, 0x47);
			}

			base.OnParentChanged(e);
			this.Update();
		}

		/// <summary>
		/// Each Up or Down notification is replayed as a KeyDown followed by a KeyUp with the same
		/// arguments.
		/// </summary>
		internal void OnDocListKeyPress(KeyEventArgs keys)
		{
			this.OnKeyDown(keys);
			this.OnKeyUp(keys);
		}
		/// <summary>
		/// Pins the control to 240 by 268 at the origin whatever size was requested. It then places
		/// the message window at y = 268 / 4 = 67 with height 134, and the list fills it at 240 by
		/// 134 from its top-left corner.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			this.Width = 240;
			this.Left = 0;
			this.Height = 268;
			this.Top = 0;

			SetWindowPos(msgWindow.Hwnd, 0, 0, this.Height / 4, 240, this.Height / 2, 0x0000);
			SetWindowPos(doclisthWnd, 0, 0, 0, 240, this.Height / 2, 0x0000);
			base.OnResize(e);
		}

		/// <summary>
		/// Fills the control's bounds with white and draws two lines of text, one at the top and
		/// one at y = 240.
		/// </summary>
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			base.OnPaint(e);
			Graphics g = e.Graphics;
			g.FillRectangle(new SolidBrush(Color.White), this.Bounds);
			g.DrawString("DocumentList InTheHand Demonstration Version", new Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold), new SolidBrush(Color.Black), new RectangleF(5, 5, 240, 50));
			g.DrawString("© 2003 Jane Roe, InTheHand", new Font(FontFamily.GenericSansSerif, 12, FontStyle.Regular), new SolidBrush(Color.Black), new RectangleF(5, 240, 240, 50));
		}
		#endregion

		/// <summary>
		/// Sequential Unicode layout lets this class be marshaled by reference to DocList_Create in
		/// field order, with dwStructSize holding the marshaled size from Marshal.SizeOf.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
		private class DOCLISTCREATE
		{
			public uint dwStructSize;

			/// HWND->HWND__*
			public IntPtr hwndParent;

			/// WCHAR*
			public IntPtr pszFolder;

			/// WCHAR*
			public IntPtr pstrFilter;

			/// unsigned short
			public ushort wFilterIndex;

			/// unsigned short
			public ushort wId;

			/// DWORD->unsigned int
			public uint dwFlags;
			public DOCLISTCREATE()
			{
				dwStructSize = (uint)Marshal.SizeOf(this);
				hwndParent = IntPtr.Zero;
				pszFolder = IntPtr.Zero;
				pstrFilter = IntPtr.Zero;
				wFilterIndex = 0;
				wId = 0;
				dwFlags = 0;
			}
		}
	}
}
