/*
 * Runs Setup's install and uninstall commands against temporary folders and checks which files are
 * copied or removed and which message boxes appear. The constructor writes the source files and
 * the registry values that point Setup at those folders. Run invokes the private Main while a
 * timer closes the boxes. Dispose removes the registry tree, the source folders and the temp tree.
 * Tmp is static, so all tests share one path, which is rebuilt and deleted around each test.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace Setup.Tests
{
	// Runs Setup's Main on a registry of its own (MONO_REGISTRY_PATH, in the output folder) whose keys
	// name temp folders; the source folders sit beside Setup.exe, where the program looks for them.
	public class SetupTests : IDisposable
	{
		static readonly string Tmp = Path.Combine(Path.GetTempPath(), "setup-" + Guid.NewGuid().ToString("N"));
		static readonly string Exe = Path.GetDirectoryName(typeof(InTheHand.Setup).Assembly.Location);
		static readonly string Sdk = Path.Combine(Tmp, "vs/CompactFrameworkSDK/v1.0.5000/Windows CE");
		static readonly string Addons = Path.Combine(Tmp, "appdata/Microsoft/visualstudio/devices/addons");
		const string VsKey = @"SOFTWARE\Microsoft\VisualStudio\7.1\InstalledProducts\Smart Device Extensions";

		static SetupTests()
		{
			// Set in the static constructor so the registry location is fixed before any key is
			// opened.
			Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Exe, "registry"));
		}

		public SetupTests()
		{
			// These are recreated for each test because Dispose deletes the whole Tmp tree.
			foreach (string d in new[] { Sdk + "/Designer", Sdk + "/wce300/armv4", Addons, Tmp + "/ce" })
				Directory.CreateDirectory(d);
			// Each source file holds its own relative path as text, so a copy can be traced back
			// to its source.
			Put("dotnet/InTheHand.dll");
			Put("dotnet/design/InTheHand.Design.dll");
			Put("XSL/InTheHand.xsl");
			Put("armv4/native.dll");
			Set(VsKey, "VS7InstallDir", Tmp + "/vs/");
			Set(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Common AppData", Tmp + "/appdata");
			Set(@"SOFTWARE\Microsoft\Windows CE Services", "InstalledDir", Tmp + "/ce");
		}

		public void Dispose()
		{
			// Clears every key the tests wrote, and false keeps a missing tree from throwing.
			Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE", false);
			foreach (string d in new[] { "dotnet", "XSL", "armv4" })
				Directory.Delete(Path.Combine(Exe, d), true);
			Directory.Delete(Tmp, true);
		}

		static void Put(string file)
		{
			string path = Path.Combine(Exe, file);
			Directory.CreateDirectory(Path.GetDirectoryName(path));
			File.WriteAllText(path, file);
		}

		static void Set(string key, string name, string value)
		{
			using (RegistryKey k = Registry.LocalMachine.CreateSubKey(key))
				k.SetValue(name, value);
		}

		// Runs Main; closes each message box it shows and returns their texts.
		static List<string> Run(params string[] args)
		{
			List<string> boxes = new List<string>();
			System.Windows.Forms.Timer t = new System.Windows.Forms.Timer();
			t.Interval = 100;
			// Runs on the UI thread every 100 ms while Main's message box runs its own loop. It
			// reads the text from a form's private msgbox_text field, records it, and closes one
			// box per tick; forms without that field are skipped.
			t.Tick += delegate
			{
				foreach (Form f in Application.OpenForms)
				{
					FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
					if (text == null) continue;
					boxes.Add((string) text.GetValue(f));
					f.Close();
					break;
				}
			};
			t.Start();
			try
			{
				// Main is private and static, so it is reached through reflection; the finally
				// block disposes the timer even if Main throws.
				typeof(InTheHand.Setup).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args });
			}
			finally
			{
				t.Dispose();
			}
			return boxes;
		}

		[Fact]
		public void InstallCopiesAssembliesNativeFilesAndTheXsl()
		{
			Assert.Empty(Run("/Install"));
			Assert.Equal("dotnet/InTheHand.dll", File.ReadAllText(Sdk + "/InTheHand.dll"));
			Assert.True(File.Exists(Sdk + "/Designer/InTheHand.Design.dll"));
			Assert.True(File.Exists(Sdk + "/wce300/armv4/native.dll"));
			Assert.True(File.Exists(Addons + "/InTheHand.xsl"));
		}

		[Fact]
		public void CtlInstallCopiesTheAssembliesOnlyAndCtlUninstallRemovesThem()
		{
			Run("/CtlInstall");
			Assert.True(File.Exists(Sdk + "/InTheHand.dll"));
			Assert.True(File.Exists(Sdk + "/Designer/InTheHand.Design.dll"));
			Assert.False(File.Exists(Addons + "/InTheHand.xsl"));
			Assert.Empty(Run("/CtlUninstall"));
			Assert.False(File.Exists(Sdk + "/InTheHand.dll"));
			Assert.False(File.Exists(Sdk + "/Designer/InTheHand.Design.dll"));
		}

		[Fact]
		public void UninstallRemovesAssembliesAndTheXsl()
		{
			Run("/Install");
			Assert.Empty(Run("/Uninstall"));
			Assert.False(File.Exists(Sdk + "/InTheHand.dll"));
			Assert.False(File.Exists(Sdk + "/Designer/InTheHand.Design.dll"));
			Assert.False(File.Exists(Addons + "/InTheHand.xsl"));
		}

		[Fact]
		public void InstallKeepsAnExistingNativeFile()
		{
			File.WriteAllText(Sdk + "/wce300/armv4/native.dll", "newer");
			Run("/Install");
			// A native file already at the target keeps its content through Install.
			Assert.Equal("newer", File.ReadAllText(Sdk + "/wce300/armv4/native.dll"));
		}

		[Fact]
		public void DeviceInstallStartsTheApplicationManagerWithTheIni()
		{
			// The application manager of the registry's folder: a script that writes down its argument.
			string mgr = Tmp + "/ce/CEAppMgr.exe";
			File.WriteAllText(mgr, "#!/bin/sh\necho \"$@\" > " + Tmp + "/ce/args.txt\n");
			// The script must be executable before Setup can start it.
			Process.Start("chmod", "+x " + mgr).WaitForExit();
			Run("/DeviceInstall", Tmp + "/setup.ini");
			// Polls up to 100 times at 100 ms, about 10 seconds, since the script may write its
			// file after Run returns.
			for (int i = 0; i < 100 && !File.Exists(Tmp + "/ce/args.txt"); i++)
				Thread.Sleep(100);
			Assert.Equal(Tmp + "/setup.ini", File.ReadAllText(Tmp + "/ce/args.txt").Trim());
		}

		[Fact]
		public void CtlInstallWithoutTheVisualStudioKeySaysSo()
		{
			Registry.LocalMachine.DeleteSubKeyTree(VsKey);
			// Without VsKey, CtlInstall shows exactly one box and copies nothing.
			Assert.Equal(new[] { "Visual Studio 2003 Not Found" }, Run("/CtlInstall"));
			Assert.False(File.Exists(Sdk + "/InTheHand.dll"));
		}

		[Fact]
		public void UninstallWithoutTheVisualStudioKeyStillRemovesTheXsl()
		{
			Run("/Install");
			Registry.LocalMachine.DeleteSubKeyTree(VsKey);
			Run("/Uninstall");
			// Deleting VsKey does not stop the XSL under the Common AppData folder from being
			// removed.
			Assert.False(File.Exists(Addons + "/InTheHand.xsl"));
		}
	}
}
