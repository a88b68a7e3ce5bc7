/*
 * Tests the installer's Main, called through reflection with install or uninstall arguments,
 * against a temporary folder tree and a registry of its own, both set up for every test. The
 * constructor creates the SDK Designer folder, the add-on folder and two small files under an app
 * folder, then writes the SDK root into the registry. Dispose deletes the add-on file, the add-on
 * folder if the test created it, and the whole temporary tree. Run drives Main with a timer that
 * closes whatever form is open, so each message box returns, and the tests check the boxes'
 * captions and the files left behind.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Win32;
using Xunit;

namespace Integrate.Tests
{
	// Runs Integrator.Main on a registry of its own (MONO_REGISTRY_PATH) whose SDK root is a temp
	// folder; the add-on file goes where the program puts it, the common application-data folder.
	public class IntegrateTests : IDisposable
	{
		/// <summary>
		/// Static, so every test in the run shares this one folder name; the registry path is
		/// derived from it once.
		/// </summary>
		static readonly string Tmp = Path.Combine(Path.GetTempPath(), "integrate-" + Guid.NewGuid().ToString("N"));
		static readonly string Sdk = Tmp + "/sdk/v1.0.5000/Windows CE";
		static readonly string Addons = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "/Microsoft/VisualStudio/Devices/Addons";
		const string CfKey = @"Software\Microsoft\.NETCompactFramework";
		/// <summary>
		/// Field initializers run before the constructor body creates the folder, so Dispose
		/// removes the folder only if it did not exist beforehand.
		/// </summary>
		readonly bool madeAddons = !Directory.Exists(Addons);

		static IntegrateTests()
		{
			// Set in the static constructor so the variable is already in place before any test
			// opens the registry.
			Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Tmp + "/registry");
		}

		public IntegrateTests()
		{
			Directory.CreateDirectory(Sdk + "/Designer");
			Directory.CreateDirectory(Tmp + "/app/Managed");
			Directory.CreateDirectory(Addons);
			File.WriteAllText(Tmp + "/app/Managed/DeviceControl.dll", "runtime");
			File.WriteAllText(Tmp + "/app/Managed/DeviceControl.Design.dll", "designer");
			// This is the SDK root under which install copies the two files, as the checks on Sdk
			// in the first test show.
			using (RegistryKey k = Registry.LocalMachine.CreateSubKey(CfKey))
				k.SetValue("sdkInstallRoot", Tmp + "/sdk");
		}

		public void Dispose()
		{
			File.Delete(Addons + "/Addon.xml");
			if (madeAddons)
				Directory.Delete(Addons);
			Directory.Delete(Tmp, true);
		}

		// Runs Main; closes each message box it shows and returns their captions.
		static List<string> Run(params string[] args)
		{
			List<string> boxes = new List<string>();
			// Every 100 ms the tick records the caption of one open form and closes it. It ticks
			// only while a message box of Main is pumping messages.
			Timer t = new Timer();
			t.Interval = 100;
			t.Tick += delegate
			{
				foreach (Form f in Application.OpenForms)
				{
					boxes.Add(f.Text);
					f.Close();
					// Only one form is handled per tick, because closing a form changes the
					// OpenForms collection being enumerated.
					break;
				}
			};
			t.Start();
			try
			{
				// Main is private and static. Invoke wraps any exception from Main in a
				// TargetInvocationException.
				typeof(Integrator).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args });
			}
			finally
			{
				// Disposed in finally so that a throwing Main leaves no timer ticking into the
				// next test.
				t.Dispose();
			}
			return boxes;
		}

		[Fact]
		public void InstallSavesTheAddonCopiesTheFilesAndReachesTheToolbox()
		{
			// No development environment here: the toolbox step ends in the program's own warning.
			Assert.Single(Run("install", "0", Tmp + "/app"));
			Assert.Equal("runtime", File.ReadAllText(Sdk + "/DeviceControl.dll"));
			Assert.Equal("designer", File.ReadAllText(Sdk + "/Designer/DeviceControl.Design.dll"));
			XmlDocument addon = new XmlDocument();
			addon.Load(Addons + "/Addon.xml");
			// RootPath must be the app folder joined with Managed, the folder the two files were
			// copied from.
			Assert.Equal(Path.Combine(Tmp + "/app", "Managed"), addon.SelectSingleNode("//PROPERTY[@Name='RootPath']").InnerText);
		}

		[Fact]
		public void UninstallRemovesTheFilesAndTheAddon()
		{
			Run("install", "0", Tmp + "/app");
			Assert.Single(Run("uninstall"));
			Assert.False(File.Exists(Sdk + "/DeviceControl.dll"));
			Assert.False(File.Exists(Sdk + "/Designer/DeviceControl.Design.dll"));
			Assert.False(File.Exists(Addons + "/Addon.xml"));
		}

		[Fact]
		public void WithoutTheSdkKeyOnlyTheAddonIsInstalled()
		{
			Registry.LocalMachine.DeleteSubKeyTree(CfKey);
			Assert.Empty(Run("install", "0", Tmp + "/app"));
			Assert.True(File.Exists(Addons + "/Addon.xml"));
			Assert.False(File.Exists(Sdk + "/DeviceControl.dll"));
		}

		[Fact]
		public void AWindowHandleThatIsNoNumberIsReported()
		{
			// "main" stands where a number is expected. The single box shown has the exception's
			// type name as its caption, and nothing is copied.
			Assert.Equal(new[] { "FormatException" }, Run("install", "main", Tmp + "/app"));
			Assert.False(File.Exists(Sdk + "/DeviceControl.dll"));
		}
	}
}
