/*
 * Turns notifications from a native document list into state changes and events on the owning
 * DocumentList. DocumentList makes this window the list's parent, so the list's notifications
 * arrive in WndProc. WndProc copies the header at LParam into an NHDR, then sets the owner's file
 * name, index or folder by notification code and raises its events. Up and Down codes become key
 * events on the owner.
 */
using System;
using System.Runtime.InteropServices;

using Microsoft.WindowsCE.Forms;

namespace InTheHand.Windows.Forms
{
	internal class DocListMessageWindow : MessageWindow
	{
		internal IntPtr doclisthWnd;
		private DocumentList m_parent;

		public DocListMessageWindow(DocumentList parent)
			: base()
		{
			m_parent = parent;
		}
		~DocListMessageWindow()
		{
			base.Dispose();
		}

		protected override void WndProc(ref Message m)
		{
			// Only message 78 is read as an NHDR header; every message, handled or not, still goes
			// on to base.WndProc below.
			if (m.Msg == 78)
			{
				NHDR hdr = new NHDR();
				Marshal.PtrToStructure(m.LParam, hdr);

				switch ((Notifications)hdr.code)
				{
					case Notifications.ItemActivated:
						m_parent.m_filename = hdr.Path;
						m_parent.m_index = hdr.Item;
						m_parent.OnItemActivate(new EventArgs());
						break;
					// With no items the selection is cleared to index -1 and an empty file name,
					// and no event is raised.
					case Notifications.NoItems:
						m_parent.m_index = -1;
						m_parent.m_filename = "";
						break;
					case Notifications.ItemChanged:
						m_parent.m_filename = hdr.Path;
						m_parent.m_index = hdr.Item;
						m_parent.OnSelectedIndexChanged(new EventArgs());
						break;
					// Entering a folder records its path and clears the file name without raising
					// an event.
					case Notifications.Folder:
						m_parent.m_folder = hdr.Path;
						m_parent.m_filename = "";
						m_parent.m_index = hdr.Item;
						break;
					case Notifications.Up:
						m_parent.OnDocListKeyPress(new System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Up));
						break;
					case Notifications.Down:
						m_parent.OnDocListKeyPress(new System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Down));
						break;
				}
			}
			base.WndProc(ref m);
		}

		/// <summary>
		/// NotifyMessage Codes
		/// </summary>
		private enum Notifications : uint
		{
			Start = 0x2AF8,
			ItemActivated = 0x2AF8,
			NoItems = 0x2AF9,
			Up = 0x2AFB,
			Down = 0x2AFC,
			ItemChanged = 0x2B00,
			Folder = 0x2B04,
			NoHit = 0x2B05,
			PreUpdate = 0x2B06,
			PostUpdate = 0x2B07,
		}

		/// <summary>
		/// Sequential layout lets PtrToStructure fill these fields in declared order from the
		/// native header. Path reads the UTF-16 string at pszPath and gives an empty string if that
		/// read throws.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		private class NHDR
		{
			private IntPtr hwndFrom;
			private uint idFrom;
			public Notifications code;
			public int iItem;
			private IntPtr pszPath;

			public NHDR()
			{
				hwndFrom = IntPtr.Zero;
				idFrom = 0;
				code = 0;
				iItem = 0;
				pszPath = IntPtr.Zero;
			}

			public int Item
			{
				get
				{
					return iItem;
				}
			}

			public string Path
			{
				get
				{
					try
					{
						return Marshal.PtrToStringUni(pszPath);
					}
					catch
					{
						return "";
					}
				}
			}
		}
	}
}
