/*
 * Console tool that adds or removes a toolbox tab of compact-framework controls through EnvDTE
 * automation, and fills a Smartphone placeholder in a device XSL file. Main runs one action,
 * chosen by the first argument. AddToToolBox and RemoveFromToolBox each start a DTE instance and
 * register MessageFilter so that calls the busy instance rejects are retried. They then change the
 * tab, and in finally they revoke the filter and quit the instance. The SDK file paths all start
 * from the sdkInstallRoot registry value.
 */
using System;
using EnvDTE;
using System.IO;
using System.Text;
using Microsoft.Win32;

namespace OpenNETCF.Tools
{
	class VSInstaller
	{
		/// <summary>
		/// Only -d sets this. When it is true, the error handlers also print the exception source
		/// and stack trace.
		/// </summary>
		static bool bDebug = false;
		/// <summary>
		/// STAThread puts the main thread in a single-threaded apartment, which
		/// CoRegisterMessageFilter requires.
		/// </summary>
		[STAThread]
		static void Main(string[] args)
		{
			ShowBanner();
			if (args.Length < 1)
			{
				ShowUsage();
				return;
			}
			// Only the first argument picks the action. -sp takes a directory from the second
			// argument, and -i an optional one that defaults to the program's folder.
			switch (args[0].ToLower())
			{
				case "-i":
				case "/i":
					// If no second argument is given, BaseDirectory supplies the folder that
					// AppendUnsupportedControls later reads UnsupportedControls.txt from.
					AddToToolBox(args.Length > 1 ? args[1] : AppDomain.CurrentDomain.BaseDirectory);
					break;
				case "-u":
				case "/u":
					RemoveFromToolBox();
					break;
				case "-sp":
				case "/sp":
					UpdateXSL(args[1]);
					break;
				case "-d":
				case "/d":
					bDebug = true;
					break;
			}
		}

		static private void AddToToolBox(string InstallDir)
		{
			Console.WriteLine("Performing post-install configuration...");
			RegistryKey regKey = null;
			Type vsType = null;
			DTE vsDTE = null;
			Window toolWindow = null;
			ToolBox toolBox = null;
			ToolBoxTab ctlTab = null;
			ToolBoxTabs collTabs = null;

			try
			{
				regKey = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\.NETCompactFramework");
				string sdkPath = (string)regKey.GetValue("sdkInstallRoot");
				regKey.Close();

				string cfAssemblyPath = sdkPath + "\\v1.0.5000\\Windows CE\\Designer\\OpenNETCF.CF.Windows.Forms.dll";

				vsType = Type.GetTypeFromProgID("VisualStudio.DTE.7.1");
				vsDTE = (DTE)Activator.CreateInstance(vsType);
				// Registering right after the instance starts lets the filter's RetryRejectedCall
				// retry the toolbox calls below if the busy instance rejects them.
				MessageFilter.Register();
				// The window found at this GUID must expose a ToolBox as its Object, or the cast
				// throws and control goes to the catch below.
				toolWindow = vsDTE.Windows.Item("{B1E99781-AB81-11D0-B683-00AA00A3EE26}");
				toolBox = (ToolBox)toolWindow.Object;
				collTabs = toolBox.ToolBoxTabs;
				
				string sOCFTabName = "OpenNETCF Controls";
				bool bFound = false;
				// Tab names are compared exactly, so a tab whose name differs only in case counts
				// as missing and a second tab is created.
				foreach (ToolBoxTab tab in collTabs)
				{
					if (tab.Name == sOCFTabName)
					{
						bFound = true;
						Console.WriteLine("Control tab already exists.");
						ctlTab = tab;
						break;
					}
				}

				if (!bFound)
				{
					Console.WriteLine("Creating Control tab.");
					ctlTab = collTabs.Add(sOCFTabName);
					if (ctlTab != null) 
					{
						// Before Add, the tab is activated and its first item selected, so the tab
						// is current when the assembly's components are added.
						vsDTE.ExecuteCommand("View.PropertiesWindow", ""); 
						ctlTab.Activate();
						ctlTab.ToolBoxItems.Item(1).Select();  
						ctlTab.ToolBoxItems.Add("", cfAssemblyPath, vsToolBoxItemFormat.vsToolBoxItemFormatDotNETComponent);
					}
				}

				RegistryKey sp2003Key = null;
				try
				{
					// OpenSubKey returns null for a missing key, so Close then throws and the
					// catch skips Smartphone support. Any exception from AppendUnsupportedControls
					// is swallowed here as well.
					sp2003Key = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows CE Tools\\SP2003DPS");
					sp2003Key.Close();
					Console.WriteLine("Adding Smartphone support...");
					AppendUnsupportedControls(InstallDir);
					Console.WriteLine("Complete.");
				}
				catch (Exception)
				{
					if(sp2003Key != null)
						sp2003Key.Close();
				}

			}
			catch (Exception ex)
			{
				Console.WriteLine("Error: " + ex.Message);
				if (bDebug)
				{
					Console.WriteLine("DEBUG: " + ex.Source + ex.StackTrace);
				}
				Console.WriteLine("Press ENTER to quit.");
				Console.ReadLine();
			}
			finally
			{
				// Runs after success and failure alike.
				MessageFilter.Revoke();
				if (regKey != null)
					regKey.Close();
				// close down VS
				if (vsDTE != null)
					vsDTE.DTE.Quit();
				collTabs = null;
				toolBox = null;
				toolWindow = null;
				vsDTE = null;
				vsType = null;
			}
		}

		static private void RemoveFromToolBox()
		{
			Console.WriteLine("Performing pre-uninstall operations...");
			Type vsType = null;
			DTE vsDTE = null;
			Window toolWindow = null;
			ToolBox toolBox = null;
			ToolBoxTabs collTabs = null;
			
			try
			{
				vsType = Type.GetTypeFromProgID("VisualStudio.DTE.7.1");
				vsDTE = (DTE)Activator.CreateInstance(vsType);
				toolWindow = vsDTE.Windows.Item("{B1E99781-AB81-11D0-B683-00AA00A3EE26}");
				MessageFilter.Register();
				toolBox = (ToolBox)toolWindow.Object;
				collTabs = toolBox.ToolBoxTabs;

				string sOCFTabName = "OpenNETCF Controls";
				foreach (ToolBoxTab tab in collTabs)
				{
					if (tab.Name == sOCFTabName)
					{
						vsDTE.ExecuteCommand("View.PropertiesWindow", ""); 
						tab.Activate();
						tab.Delete();
						Console.WriteLine("Complete.");
						// Returning here still runs finally. Complete means a tab was deleted, and
						// Done means no tab matched.
						return;
					}
				}
				Console.WriteLine("Done.");
			}
			catch (Exception ex)
			{

				// The message is lowercased before the search, so this text matches in any case.
				// This error prints instructions instead of the raw message.
				if (ex.Message.ToLower().IndexOf("call rejected by callee.") > -1)
				{
					Console.WriteLine("Please close all instances of Visual Studio .NET 2003. Run %PROGRAMFILEs%\\OpenNETCF\\Smart Device Framework\\vsint.exe -i from a Command Prompt.");
				}
				else
				{
					Console.WriteLine("Error: " + ex.Message);
					if (bDebug)
					{
						Console.WriteLine("DEBUG: " + ex.Source + ex.StackTrace);
					}
				}
				Console.WriteLine("Press ENTER to quit.");
				Console.ReadLine();
			}
			finally
			{
				MessageFilter.Revoke();
				if (vsDTE != null)
					vsDTE.DTE.Quit();
				collTabs = null;
				toolBox = null;
				toolWindow = null;
				vsDTE = null;
				vsType = null;
			}

		}

		static private void AppendUnsupportedControls(string InstallDir)
		{
			StreamReader sr = null;
			StreamWriter sw = null;
			// There is no catch here, so a missing SDK key or source file throws to the caller.
			try
			{
				RegistryKey regKey = Registry.LocalMachine.OpenSubKey("Software\\Microsoft\\.NETCompactFramework");
				string sdkPath = (string)regKey.GetValue("sdkInstallRoot");
				regKey.Close();

				string destPath = sdkPath + @"\ConnectionManager\Bin\Images\SmartPhone\2003\1033\UnSupportedControls.txt";
				sr = File.OpenText(InstallDir + @"\UnsupportedControls.txt");
				// Append mode means each run adds another copy of the source text to the end of
				// destPath.
				sw = new StreamWriter(destPath, true, Encoding.ASCII);
				sw.Write(sr.ReadToEnd());
			}
			finally
			{
				if (sw != null)
					sw.Close();
				if (sr != null)
					sr.Close();
			}
		}

		/// <summary>
		/// Replaces the [#SMARTPHONE_CONFIG!] placeholder in the device XSL with the text of
		/// spsettings.txt from path if the SDK's UnsupportedControls.txt exists, and removes the
		/// placeholder otherwise.
		/// </summary>
		static private void UpdateXSL(string path)
		{
			StreamReader sr = null;
			StreamWriter sw = null;

			try
			{
				RegistryKey regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\.NETCompactFramework");
				string sdkPath = (string)regKey.GetValue("sdkInstallRoot");
				regKey.Close();

				sr = new StreamReader(path + @"\spsettings.txt");
				string sSettingsText = sr.ReadToEnd();
				sr.Close();

				string devicesPath =  Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
				devicesPath +=@"\Microsoft\VisualStudio\devices\7.1\OpenNETCF_SDF_1_2.xsl";
				sr = new StreamReader(devicesPath);
				string xml = sr.ReadToEnd();
				sr.Close();
				string unsupportedControlsFile = sdkPath + @"\ConnectionManager\Bin\Images\Smartphone\2003\1033\UnsupportedControls.txt";
				// The placeholder is gone after one run, so a later run leaves the content
				// unchanged except for the extra trailing line break that WriteLine adds.
				if (File.Exists(unsupportedControlsFile))
					xml = xml.Replace("[#SMARTPHONE_CONFIG!]", sSettingsText);
				else
					xml = xml.Replace("[#SMARTPHONE_CONFIG!]", "");

				sw = new StreamWriter(devicesPath);
				sw.WriteLine(xml);
				sw.Close();
			}
			catch (Exception ex)
			{
				Console.WriteLine(ex.Message);
				Console.WriteLine("Path: {0}", path);
				// Prints the message and the path argument, then rethrows. The finally block still
				// closes any open reader or writer.
				throw;
			}
			finally
			{
				if (sr != null)
					sr.Close();
				if (sw != null)
					sw.Close();
			}
		}
		
		static private void ShowUsage()
		{
			Console.WriteLine("vsinst.exe [options]");
			Console.WriteLine();
			Console.WriteLine("-i:      Add OpenNETCF Smart Device Framework controls to the ");
			Console.WriteLine("         Visual Studio .NET Toolbox. [alternative /i]");
			Console.WriteLine("-u:      Remove OpenNETCF Smart Device Framework controls from ");
			Console.WriteLine("         the Visual Studio .NET Toolbox. [alternative /u]");
			Console.WriteLine();
		}

		static private void ShowBanner()
		{
			Console.WriteLine();
			Console.WriteLine("OpenNETCF Smart Device Framework Controls Installer");
			Console.WriteLine("Copyright (C) OpenNETCF.example 2003. All rights reserved.");
			Console.WriteLine();
		}
	}
}
