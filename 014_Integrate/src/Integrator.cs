/*
 * Registers a set of components with the development environment from the command line. Main reads
 * install or uninstall, builds an Integrator whose Settings come from an embedded XML resource,
 * and calls one of the two public methods. Install writes an add-on file with rewritten root
 * paths, copies runtime and designer files out of the Managed subfolder, and adds toolbox items.
 * Uninstall removes the same things in reverse order. Errors are shown in a warning box owned by
 * the window handle given on the command line.
 */
using System;
using System.IO;
using System.Xml;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using EnvDTE;

namespace Integrate
{
	/// <summary>
	/// Serves as the owner window for its own message boxes by exposing the handle it was given.
	/// </summary>
	public class Integrator : IWin32Window
	{
		/// <summary>
		/// Handle parsed from the command line; IntPtr.Zero when none was passed.
		/// </summary>
		private IntPtr hwnd;
		private Settings settings;

		#region Constructors

		public Integrator(IntPtr hwnd)
		{
			this.hwnd = hwnd;
			// The settings resource is found relative to this type's namespace, under the
			// namespace name plus .xml.
			this.settings = new Settings(GetType().Assembly.GetManifestResourceStream(GetType(), GetType().Namespace + ".xml"));
		}

		#endregion

		#region Public Members

		/// <summary>
		/// Each of the three steps runs only when its target folder was found, so a machine lacking
		/// one part still gets the others.
		/// </summary>
		public void Install(string path)
		{
			if ((settings.AddonsPath != null) && (settings.AddonFilename != null))
			{
				try
				{
					// Updates the add-on registration to use the installation path
					XmlDocument document = new XmlDocument();
					// Whitespace is kept so the saved file keeps the resource's layout apart from
					// the changed values.
					document.PreserveWhitespace = true;
					document.Load(GetType().Assembly.GetManifestResourceStream(GetType(), settings.AddonFilename));
					XmlNodeList nodes = document.SelectNodes("//PROPERTY[@Name='RootPath']");
					foreach (XmlNode node in nodes)
					{
						// Relative root paths become absolute under the install path: path C:\App
						// with text Devices gives C:\App\Devices, while a text that is already
						// rooted is returned unchanged by Path.Combine.
						node.InnerText = Path.Combine(path, node.InnerText);
					}
					document.Save(Path.Combine(settings.AddonsPath, settings.AddonFilename));
				}
				catch (Exception e)
				{
					Oops(e);
				}
			}
			if (settings.RuntimePath != null)
			{
				string source = Path.Combine(path, "Managed");
				string target = settings.RuntimePath;
				foreach (string file in settings.RuntimeFiles)
				{
					CopyFile(source, target, file);
				}
			}
			if (settings.DesignerPath != null)
			{
				string source = Path.Combine(path, "Managed");
				string target = settings.DesignerPath;
				foreach (string file in settings.DesignerFiles)
				{
					CopyFile(source, target, file);
				}
				// Toolbox items are built from the copied files in the designer folder, not from
				// the source folder.
				ManageToolbox(settings.ToolboxTabName, settings.ToolboxItemNames, settings.DesignerFiles, target);
			}
		}

		/// <summary>
		/// Works in the reverse order of Install, taking toolbox items out before deleting the
		/// designer files they point to.
		/// </summary>
		public void Uninstall()
		{
			if (settings.DesignerPath != null)
			{
				// Null assembly names make ManageToolbox only remove items and tabs.
				ManageToolbox(settings.ToolboxTabName, settings.ToolboxItemNames, null, null);
				foreach (string file in settings.DesignerFiles)
				{
					DeleteFile(Path.Combine(settings.DesignerPath, file));
				}
			}
			if (settings.RuntimePath != null)
			{
				foreach (string file in settings.RuntimeFiles)
				{
					DeleteFile(Path.Combine(settings.RuntimePath, file));
				}
			}
			if ((settings.AddonsPath != null) && (settings.AddonFilename != null))
			{
				DeleteFile(Path.Combine(settings.AddonsPath, settings.AddonFilename));
			}
		}

		#endregion

		#region IWin32Window Members

		public IntPtr Handle
		{
			get { return hwnd; }
		}

		#endregion

		#region Private Members

		/// <summary>
		/// Copies with overwrite; any failure, such as a missing source file, is ignored so the
		/// remaining files are still processed.
		/// </summary>
		private void CopyFile(string source, string target, string file)
		{
			try
			{
				File.Copy(Path.Combine(source, file), Path.Combine(target, file), true);
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Any failure is ignored, so uninstalling twice or after a partial install shows no error.
		/// </summary>
		private void DeleteFile(string file)
		{
			try
			{
				File.Delete(file);
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Attaches to a running environment instance or starts one, removes the listed items from
		/// the named tab, and drops the tab if only the Pointer item remains. Then, when
		/// assemblyNames is given, it adds one item per assembly to the kept or a new tab. The COM
		/// reference is released in finally whether or not an error was reported.
		/// </summary>
		private void ManageToolbox(string tabName, string[] itemNames, string[] assemblyNames, string assemblyPath)
		{
			DTE dte = null;
			try
			{
				try
				{
					try
					{
						dte = (DTE) Marshal.GetActiveObject("VisualStudio.DTE.7.1");
					}
					catch (Exception)
					{
						Type type = Type.GetTypeFromProgID("VisualStudio.DTE.7.1");
						dte = (DTE) Activator.CreateInstance(type);
					}

					dte.ExecuteCommand("View.PropertiesWindow", "");
					ToolBox toolbox = (ToolBox) dte.Windows.Item("{B1E99781-AB81-11D0-B683-00AA00A3EE26}").Object;
					ToolBoxTab tab = null;
					foreach (ToolBoxTab t in toolbox.ToolBoxTabs)
					{
						if (t.Name.Equals(tabName))
						{
							foreach (ToolBoxItem item in t.ToolBoxItems)
							{
								// Only items whose names appear in the configured list are
								// removed.
								if (Array.IndexOf(itemNames, item.Name) >= 0)
								{
									item.Delete();
								}
							}
							// A tab left holding only the Pointer item is deleted and not reused;
							// otherwise it becomes the target for new items.
							if ((t.ToolBoxItems.Count == 1) && (t.ToolBoxItems.Item(1).Name.Equals("Pointer")))
							{
								t.Delete();
							}
							else
							{
								tab = t;
							}
						}
					}
					if (assemblyNames != null)
					{
						if (tab == null)
						{
							// Reached when the tab never existed or was just deleted above.
							tab = toolbox.ToolBoxTabs.Add(tabName);
						}
						tab.Activate();
						if (assemblyPath == null)
						{
							assemblyPath = String.Empty;
						}
						foreach (string f in assemblyNames)
						{
							// An empty name is passed for each item; a null assembly path was
							// turned into an empty string, so Path.Combine yields just the file
							// name.
							tab.ToolBoxItems.Add(String.Empty, Path.Combine(assemblyPath, f), vsToolBoxItemFormat.vsToolBoxItemFormatDotNETComponent);
						}
					}
				}
				catch (Exception e)
				{
					Oops(e);
				}
			}
			finally
			{
				if (dte != null)
				{
					Marshal.ReleaseComObject(dte);
				}
			}
		}

		private void Oops(Exception e)
		{
			Oops(this, e);
		}

		#endregion

		#region Private Static Members

		/// <summary>
		/// Shows the message and stack trace with the exception type as title; with no owner the
		/// box has no parent.
		/// </summary>
		private static void Oops(IWin32Window w, Exception e)
		{
			MessageBox.Show((w == null) ? null : Control.FromHandle(w.Handle), e.Message + "\r\n\r\n" + e.StackTrace, e.GetType().Name, MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		[STAThread]
		private static void Main(string[] args)
		{
			Integrator w = null;
			try
			{
				// determines the install or uninstall command 
				if (args.Length < 1)
				{
					// Reported through Oops like any other error, so the usage text appears in a
					// message box.
					throw new Exception("Usage: integrate.exe install|uninstall [hwnd] [path]");
				}
				IntPtr hwnd = IntPtr.Zero;
				// Without a path argument, files are taken relative to the folder holding this
				// program.
				string path = Application.StartupPath;
				if (args.Length > 1)
				{
					// The handle is parsed as a decimal 32-bit integer; a bad value throws and is
					// reported before any work starts.
					hwnd = (IntPtr) Convert.ToInt32(args[1]);
				}
				if (args.Length > 2)
				{
					path = args[2];
				}

				// executes the command
				w = new Integrator(hwnd);
				// Commands are matched case-insensitively; any other word does nothing and shows
				// no message.
				switch (args[0].ToLower())
				{
					case "install":
						w.Install(path);
						break;
					case "uninstall":
						w.Uninstall();
						break;
				}
			}
			catch (Exception e)
			{
				// w is still null when the failure came before construction, such as bad
				// arguments, so the box has no owner.
				Oops(w, e);
			}
		}

		#endregion
	}
}
