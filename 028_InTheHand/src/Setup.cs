/*
 * Copies a managed library, its designer components, per-CPU native files and an XSL file from
 * folders beside this executable into the Visual Studio 2003 smart-device SDK and shared
 * application-data folders, or deletes them again. Main picks the action from the first argument
 * and calls the routines in a fixed order. UnmanagedInstall reads the folder path Main stores in
 * thisfolder, while the other routines recompute it. Most failures show a message box or are
 * caught silently, so later steps still run.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using Microsoft.Win32;
using System.Diagnostics;

namespace InTheHand
{
	/// <summary>
	/// These names match the subfolder names UnmanagedInstall walks.
	/// </summary>
	public enum CPU
	{
		arm,
		armv4,
		sh3,
		mips,
		x86,
		wce420x86
	}

	public class Setup
	{
		/// <summary>
		/// Executable folder with a trailing backslash, set by Main before dispatch, so a CPU name
		/// can be appended directly, e.g. C:\Setup\ plus arm.
		/// </summary>
		static string thisfolder;

		[STAThread]
		static void Main(string[] args)
		{
			// An unrecognized first argument also matches no case and does nothing.
			if (args.Length == 0) return;
			
			thisfolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\";

			switch (args[0])
			{
				// Full install order: managed assemblies, then native per-CPU files, then the XSL
				// file.
				case "/Install":
					AssemblyInstall();
					UnmanagedInstall();
					XSLInstall();
					break;
				case "/CtlInstall":
					AssemblyInstall();
					break;
				case "/CtlUninstall":
					AssemblyUninstall();
					break;
				case "/Uninstall":
					AssemblyUninstall();
					XSLUninstall();
					break;
				case "/DeviceInstall":
					// Expects the ini file path as the second argument.
					DeviceInstall(args[1]);
					break;
			}
		}

		static void UnmanagedInstall()
		{
			//Get the Visual Studio Install Path
			string vs7DIR = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\VisualStudio\7.1\InstalledProducts\Smart Device Extensions").GetValue("VS7InstallDir").ToString();

			//Target Directory
			string destdir = vs7DIR + @"CompactFrameworkSDK\v1.0.5000\Windows CE";

			// Each name is both a source subfolder here and a target folder under wce300.
			string[] CPUS = { "armv4", "arm", "mips", "sh3", "x86", "wce420x86" };

			foreach (string cpu in CPUS)
			{
				// The outer catch skips a CPU whose source folder is missing. The inner catch
				// skips a single file, including one already present, since overwrite is false.
				try
				{
					string[] files = Directory.GetFiles(thisfolder + cpu);

					foreach (string file in files)
					{
						try
						{
							FileInfo current = new FileInfo(file);
							File.Copy(file, destdir + @"\wce300\" + cpu + @"\" + current.Name, false);
						}
						catch{}
					}
				}
				catch{}
			}
		}

		static void XSLInstall()
		{
			// The Common AppData shell folder is the root of the devices addons folder.
			string oneTouch = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders").GetValue("Common AppData").ToString();

			string addons = oneTouch + @"\Microsoft\visualstudio\devices\addons\";

			try
			{
				string[] files = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\XSL");
				// Only the first file found in the XSL folder is copied. An empty folder throws
				// and ends in the message box.
				FileInfo current = new FileInfo(files[0]);
				
				File.Copy(files[0], addons + current.Name, false);
			}
			catch(Exception ex)
			{
				MessageBox.Show("Error Writing One-touch Deployment configuration file:\n" + ex.Message);
			}
		}

		static void XSLUninstall()
		{
			string oneTouch = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders").GetValue("Common AppData").ToString();

			string addons = oneTouch + @"\Microsoft\visualstudio\devices\addons\";

			try
			{
				// Removes the addon whose name matches the first local XSL file.
				string[] files = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\XSL");
				FileInfo current = new FileInfo(files[0]);
				
				File.Delete(addons + current.Name);
			}
			catch(Exception ex)
			{
				MessageBox.Show("Error Deleting One-touch Deployment configuration file:\n" + ex.Message);
			}
		}

		static void AssemblyInstall()
		{
			// Any failure outside the two copy loops, such as a missing registry key, falls to the
			// outer catch.
			try
			{
				string vs7DIR = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\VisualStudio\7.1\InstalledProducts\Smart Device Extensions").GetValue("VS7InstallDir").ToString();
				string hintPath = @"CompactFrameworkSDK\v1.0.5000\Windows CE" + @"\";
				
				string[] files = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\dotnet");
				
				string destdir = vs7DIR + hintPath;
				try
				{
					foreach (string file in files)
					{
						// Overwrite is true, so reinstalling replaces earlier copies. The first
						// failed copy skips the rest of this loop but not the designer files.
						File.Copy(file, destdir + new FileInfo(file).Name, true);
					}
				}
				catch
				{
					MessageBox.Show("File Copy Error - Unable to install Library to CompactFrameworkSDK folder");
				}

				string[] DesignerFiles = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\dotnet\design");
				
				destdir = vs7DIR + hintPath + @"Designer\";
				try
				{
					foreach (string file in DesignerFiles)
					{
						File.Copy(file, destdir + new FileInfo(file).Name, true);
					}
				}
				catch
				{
					MessageBox.Show("File Copy Error - Unable to install Design Time Components to CompactFrameworkSDK folder");
				}
			}
			catch
			{
				MessageBox.Show("Visual Studio 2003 Not Found");
			}			
		}

		static void AssemblyUninstall()
		{
			string hintPath = @"CompactFrameworkSDK\v1.0.5000\Windows CE" + @"\";
			
			//Get the Visual Studio Install Path
			RegistryKey sdeKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\VisualStudio\7.1\InstalledProducts\Smart Device Extensions");
			// Without the Smart Device Extensions key, uninstall stops quietly.
			if (sdeKey == null) return;
			string vs7dir = sdeKey.GetValue("VS7InstallDir").ToString();

			//Target Directory
			string destdir = vs7dir + hintPath;

			string[] assemblies = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\dotnet");

			try
			{
				foreach (string file in assemblies)
				{
					// The file names come from the local dotnet folder, so only files this setup
					// ships are deleted. A failure stops the remaining deletes in this loop.
					File.Delete(destdir + new FileInfo(file).Name);
				}
			}
			catch
			{
				MessageBox.Show("Unable to remove .NET assemblies");
			}


			string[] DesignAssemblies = Directory.GetFiles(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\dotnet\design");
			destdir = vs7dir + hintPath + @"Designer\";


			try
			{
				foreach (string file in DesignAssemblies)
				{
					File.Delete(destdir + new FileInfo(file).Name);
				}
			}
			catch
			{
				MessageBox.Show("Unable to remove .NET design-time assemblies");
			}
		}

		static void DeviceInstall(string IniFile)
		{
			// InstalledDir from the Windows CE Services key holds CEAppMgr.exe. The executable
			// name starts with a backslash and is appended directly.
			string CEappMgr = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows CE Services").GetValue("InstalledDir").ToString();
			string CEappMgrE = @"\CEAppMgr.exe";
			
			try
			{
				// The ini file is passed as the command-line argument. A failure to start is
				// ignored.
				Process.Start(CEappMgr + CEappMgrE, IniFile);
			}
			catch{}
		}
	}
}
