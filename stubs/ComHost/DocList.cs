// Stands in for the device's document list (doclist.dll!DocList_Create) and the coredll window calls
// of 015 (SetWindowPos, SetWindowLong, SetParent, DestroyWindow), behind native/doclist.c.
// A window is a Windows Forms control: a control's own handle, or for a MessageWindow's number a
// panel made the first time a call places it. The list is a ListView of the files under
// DEVICE_ROOT/My Documents (the device's "\My Documents") that match its filter; it answers the
// DLM_* messages sent to its MessageWindow and notifies its parent with WM_NOTIFY as the device did.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using Message = Microsoft.WindowsCE.Forms.Message;

namespace ComHost
{
    public static class DocList
    {
        static Bridge.Slot[] slots;
        static readonly Dictionary<IntPtr, Control> hosts = new Dictionary<IntPtr, Control>();
        static readonly Dictionary<KeyValuePair<IntPtr, int>, int> longs = new Dictionary<KeyValuePair<IntPtr, int>, int>();

        /// <summary>Mail the list sent (path, bytes): the device's outbox.</summary>
        public static readonly List<KeyValuePair<string, byte[]>> Outbox = new List<KeyValuePair<string, byte[]>>();
        /// <summary>Files beamed and not yet received: the infrared link between lists of this process.</summary>
        public static readonly Queue<KeyValuePair<string, byte[]>> Infrared = new Queue<KeyValuePair<string, byte[]>>();

        /// <summary>Called by Bridge.Fill: writes slots 40-43 into the native table.</summary>
        internal static void Fill(IntPtr table, int count)
        {
            slots = new Bridge.Slot[] { SetWindowPos, SetWindowLong, SetParent, Create };
            Bridge.Install(table, count, 40, slots, x => IntPtr.Zero);
        }

        /// <summary>The folder on this machine that stands for the device's "\My Documents".</summary>
        public static string MyDocuments
        {
            get
            {
                string root = Environment.GetEnvironmentVariable("DEVICE_ROOT");
                return Path.Combine(string.IsNullOrEmpty(root) ? "." : root, "My Documents");
            }
        }

        internal static Control Window(IntPtr h)
        {
            if (h == IntPtr.Zero) return null;
            Control c = Control.FromHandle(h);
            lock (hosts)
                if (c == null && !hosts.TryGetValue(h, out c))
                    hosts[h] = c = new Panel { Visible = false };   // a MessageWindow: hidden until shown
            return c;
        }

        static IntPtr HandleOf(Control c)
        {
            lock (hosts) foreach (var host in hosts) if (host.Value == c) return host.Key;
            return c.Handle;
        }

        const int SWP_NOSIZE = 1, SWP_NOMOVE = 2, SWP_NOZORDER = 4, SWP_SHOWWINDOW = 0x40, SWP_HIDEWINDOW = 0x80;

        // args: insert-after, x, y, cx, cy, flags
        static IntPtr SetWindowPos(IntPtr hwnd, IntPtr pArgs, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Control w = Window(hwnd);
            if (w == null) return IntPtr.Zero;
            int[] a = new int[6];
            Marshal.Copy(pArgs, a, 0, 6);
            int flags = a[5];
            if ((flags & SWP_NOMOVE) == 0) w.Location = new System.Drawing.Point(a[1], a[2]);
            if ((flags & SWP_NOSIZE) == 0) w.Size = new System.Drawing.Size(a[3], a[4]);
            if ((flags & SWP_NOZORDER) == 0 && a[0] == 0) w.BringToFront();
            if ((flags & SWP_SHOWWINDOW) != 0) w.Visible = true;
            if ((flags & SWP_HIDEWINDOW) != 0) w.Visible = false;
            return (IntPtr)1;
        }

        // keeps the value at the index (style, extended style, ...) and answers the one before
        static IntPtr SetWindowLong(IntPtr hwnd, IntPtr index, IntPtr value, IntPtr d, IntPtr e, IntPtr f)
        {
            if (Window(hwnd) == null) return IntPtr.Zero;
            var key = new KeyValuePair<IntPtr, int>(hwnd, (int)index);
            int old;
            longs.TryGetValue(key, out old);
            longs[key] = (int)value;
            return (IntPtr)old;
        }

        static IntPtr SetParent(IntPtr child, IntPtr parent, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            Control w = Window(child);
            if (w == null) return IntPtr.Zero;
            IntPtr old = w.Parent == null ? IntPtr.Zero : HandleOf(w.Parent);
            Control p = Window(parent);
            if (p == null) w.Parent = null;
            else p.Controls.Add(w);
            return old;
        }

        // DocList_Create: the list as a child of the creation block's parent window
        static IntPtr Create(IntPtr block, IntPtr b, IntPtr c, IntPtr d, IntPtr e, IntPtr f)
        {
            DocListWindow list = new DocListWindow(block);
            lock (hosts) hosts[list.Hwnd] = list.List;
            Control parent = Window(list.Parent);
            if (parent != null)
            {
                parent.Controls.Add(list.List);
                list.List.Bounds = parent.ClientRectangle;
            }
            return list.Hwnd;
        }

        /// <summary>DestroyWindow of a window that is no control's own handle.</summary>
        internal static IntPtr Destroy(IntPtr hwnd)
        {
            Control c;
            lock (hosts)
            {
                if (!hosts.TryGetValue(hwnd, out c)) return IntPtr.Zero;
                hosts.Remove(hwnd);
            }
            if (c.Tag is DocListWindow) ((DocListWindow)c.Tag).Dispose();
            // a finalizer may call: the control goes on its own thread
            if (c.IsHandleCreated && c.InvokeRequired) c.BeginInvoke((Action)c.Dispose);
            else c.Dispose();
            return (IntPtr)1;
        }
    }

    /// <summary>The device's document list: a ListView and the MessageWindow its DLM_* messages go to.</summary>
    sealed class DocListWindow : MessageWindow
    {
        const int WM_NOTIFY = 78, ItemActivated = 0x2AF8, NoItems = 0x2AF9, Up = 0x2AFB, Down = 0x2AFC, ItemChanged = 0x2B00;
        public readonly ListView List = new ListView { View = View.Details, FullRowSelect = true, HideSelection = false };
        public readonly IntPtr Parent;
        readonly int id;
        readonly List<string> patterns = new List<string>();
        int filterIndex;
        string folder;  // null: all folders
        List<string> files = new List<string>();

        [StructLayout(LayoutKind.Sequential)]
        struct NotifyBlock { public IntPtr From; public int Id, Code, Item; public IntPtr Path; }

        // the creation block: size, parent, folder, filter ("name\0pattern\0...\0"), filter index, id, flags
        public DocListWindow(IntPtr create)
        {
            int n = IntPtr.Size;
            Parent = Marshal.ReadIntPtr(create, n);
            folder = FolderOf(Marshal.PtrToStringUni(Marshal.ReadIntPtr(create, 2 * n)));
            IntPtr p = Marshal.ReadIntPtr(create, 3 * n);
            for (int i = 0; p != IntPtr.Zero; i++)
            {
                string s = Marshal.PtrToStringUni(p);
                if (s.Length == 0) break;
                if (i % 2 == 1) patterns.Add(s);
                p += 2 * (s.Length + 1);
            }
            filterIndex = (ushort)Marshal.ReadInt16(create, 4 * n);
            id = (ushort)Marshal.ReadInt16(create, 4 * n + 2);
            List.Tag = this;
            List.Columns.Add("Name", 120);
            List.Columns.Add("Date", 70);
            List.Columns.Add("Size", 46);
            List.ItemActivate += (s, e) => Notify(ItemActivated, Focused());
            List.SelectedIndexChanged += (s, e) => { if (List.SelectedIndices.Count > 0) Notify(ItemChanged, Focused()); };
            List.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Up) Notify(Up, Focused());
                else if (e.KeyCode == Keys.Down) Notify(Down, Focused());
            };
            Fill();
        }

        int Focused() { return List.FocusedItem != null ? List.FocusedItem.Index : List.SelectedIndices.Count > 0 ? List.SelectedIndices[0] : -1; }

        static string FolderOf(string name)
        {
            if (string.IsNullOrEmpty(name) || name == "All Folders") return null;
            return Path.Combine(DocList.MyDocuments, name.Replace("\\My Documents", "").Trim('\\').Replace('\\', '/'));
        }

        void Fill()
        {
            string dir = folder ?? DocList.MyDocuments;
            string pattern = filterIndex < patterns.Count ? patterns[filterIndex] : "*.*";
            files = !Directory.Exists(dir) ? new List<string>() : pattern.Split(';')
                .SelectMany(x => Directory.GetFiles(dir, x == "*.*" ? "*" : x, folder == null ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly))
                .Distinct().OrderBy(x => Path.GetFileName(x), StringComparer.OrdinalIgnoreCase).ToList();
            List.BeginUpdate();
            List.Items.Clear();
            foreach (string file in files)
            {
                FileInfo info = new FileInfo(file);
                List.Items.Add(new ListViewItem(new[] { Path.GetFileNameWithoutExtension(file), info.LastWriteTime.ToString("d"), (info.Length + 1023) / 1024 + "k" }));
            }
            List.EndUpdate();
            if (files.Count == 0) Notify(NoItems, -1);
        }

        void Notify(int code, int item)
        {
            NotifyBlock block = new NotifyBlock { From = Hwnd, Id = id, Code = code, Item = item };
            block.Path = Marshal.StringToHGlobalUni(item >= 0 && item < files.Count ? files[item] : "");
            IntPtr p = Marshal.AllocHGlobal(Marshal.SizeOf(block));
            try
            {
                Marshal.StructureToPtr(block, p, false);
                Message m = new Message { HWnd = Parent, Msg = WM_NOTIFY, LParam = p };
                MessageWindow.SendMessage(ref m);
            }
            finally
            {
                Marshal.FreeHGlobal(block.Path);
                Marshal.FreeHGlobal(p);
            }
        }

        protected override void WndProc(ref Message m)
        {
            switch (m.Msg)
            {
                case 0x658: case 0x65A: Fill(); break;                          // DLM_REFRESH, DLM_UPDATE
                case 0x659:                                                     // DLM_SETFILTERINDEX
                    if ((int)m.WParam < 0 || (int)m.WParam >= patterns.Count) { m.Result = (IntPtr)1; break; }
                    filterIndex = (int)m.WParam;
                    Fill();
                    break;
                case 0x666: m.Result = (IntPtr)filterIndex; break;              // DLM_GETFILTERINDEX
                case 0x664: folder = FolderOf(Marshal.PtrToStringUni(m.LParam)); Fill(); break; // DLM_SETFOLDER
                case 0x660:                                                     // DLM_SETSELECT
                    int index = (int)m.WParam;
                    if (index < 0 || index >= List.Items.Count) { m.Result = (IntPtr)(-1); break; }
                    List.SelectedIndices.Clear();
                    List.Items[index].Selected = List.Items[index].Focused = true;
                    break;
                case 0x66D: m.Result = (IntPtr)List.Items.Count; break;         // DLM_GETITEMCOUNT
                case 0x66E: foreach (ListViewItem item in List.Items) item.Selected = true; break; // DLM_SELECTALL
                case 0x66A: m.Result = Send(m.LParam, DocList.Outbox.Add); break;      // DLM_SENDEMAIL
                case 0x669: m.Result = Send(m.LParam, DocList.Infrared.Enqueue); break; // DLM_SENDIR
                case 0x66C:                                                     // DLM_RECEIVEIR
                    while (DocList.Infrared.Count > 0)
                    {
                        var file = DocList.Infrared.Dequeue();
                        Directory.CreateDirectory(DocList.MyDocuments);
                        File.WriteAllBytes(Path.Combine(DocList.MyDocuments, file.Key), file.Value);
                    }
                    Fill();
                    break;
            }
        }

        // a file goes out by name with its bytes; a missing file fails
        static IntPtr Send(IntPtr pPath, Action<KeyValuePair<string, byte[]>> to)
        {
            string path = Marshal.PtrToStringUni(pPath);
            if (!File.Exists(path)) return (IntPtr)1;
            to(new KeyValuePair<string, byte[]>(Path.GetFileName(path), File.ReadAllBytes(path)));
            return IntPtr.Zero;
        }
    }
}
