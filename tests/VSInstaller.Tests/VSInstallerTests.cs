using System;
using System.IO;
using System.Reflection;
using System.Threading;
using Microsoft.Win32;
using OpenNETCF.VisualStudio.Automation;
using Xunit;

namespace VSInstaller.Tests
{
	// Runs vsinst's Main on a registry of its own (MONO_REGISTRY_PATH) whose SDK root is a temp
	// folder. -sp rewrites 027's stylesheet in the common application-data folder: that file is put
	// there from 027's output and put back afterwards, under the lock file that 027's tests hold too.
	public class VSInstallerTests : IDisposable
	{
		static readonly string Tmp = Path.Combine(Path.GetTempPath(), "vsinst-" + Guid.NewGuid().ToString("N"));
		static readonly string Xsl = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "/Microsoft/VisualStudio/devices/7.1/OpenNETCF_SDF_1_2.xsl";
		static readonly string LockPath = Path.Combine(Path.GetTempPath(), "OpenNETCF_SDF_1_2.lock");
		const string CfKey = @"SOFTWARE\Microsoft\.NETCompactFramework";
		readonly FileStream held;
		readonly string[] before;

		static VSInstallerTests()
		{
			Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Tmp + "/registry");
		}

		public VSInstallerTests()
		{
			for (int i = 0; held == null; i++)
			{
				try { held = new FileStream(LockPath, FileMode.CreateNew); }
				catch (IOException) { if (i < 600) Thread.Sleep(100); else File.Delete(LockPath); }
			}
			string dir = Path.GetDirectoryName(Xsl);
			Directory.CreateDirectory(dir);
			before = Directory.GetFiles(dir, "OpenNETCF_SDF_1_2.*");
			foreach (string f in before)
				File.Move(f, f + ".kept");
			foreach (string f in new[] { "OpenNETCF_SDF_1_2.xml", "OpenNETCF_SDF_1_2.xsl" })
				File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(dir, f));
			Directory.CreateDirectory(Tmp + "/sdk/ConnectionManager/Bin/Images/Smartphone/2003/1033");
			File.WriteAllText(Tmp + "/spsettings.txt", "<PLATFORM Name=\"Smartphone 2003\" Default=\"false\" Directory=\"Smartphone\"><PROJECTS/></PLATFORM>");
			using (RegistryKey k = Registry.LocalMachine.CreateSubKey(CfKey))
				k.SetValue("sdkInstallRoot", Tmp + "/sdk");
		}

		public void Dispose()
		{
			string dir = Path.GetDirectoryName(Xsl);
			foreach (string f in Directory.GetFiles(dir, "OpenNETCF_SDF_1_2.*"))
				if (!f.EndsWith(".kept")) File.Delete(f);
			foreach (string f in before)
				File.Move(f + ".kept", f);
			held.Dispose();
			File.Delete(LockPath);
			Directory.Delete(Tmp, true);
		}

		// Runs Main with ENTER typed at its prompt and returns what it printed.
		static string Run(params string[] args)
		{
			TextWriter oldOut = Console.Out;
			TextReader oldIn = Console.In;
			StringWriter output = new StringWriter();
			Console.SetOut(output);
			Console.SetIn(new StringReader("\n"));
			try
			{
				Type.GetType("OpenNETCF.Tools.VSInstaller, vsinst", true).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args });
			}
			finally
			{
				Console.SetOut(oldOut);
				Console.SetIn(oldIn);
			}
			return output.ToString();
		}

		[Fact]
		public void InstallReadsTheSdkRootAndReachesTheToolbox()
		{
			// No development environment here: the toolbox step ends in the program's own error
			// report, and the message filter is revoked through the Ole32 stand-in.
			string output = Run("-i", Tmp);
			Assert.Contains("Performing post-install configuration...", output);
			Assert.Contains("Error: ", output);
			Assert.DoesNotContain("Object reference", output);
			Assert.Contains("Press ENTER to quit.", output);
			// -i alone, as the usage text shows it
			Assert.Contains("Performing post-install configuration...", Run("-i"));
		}

		[Fact]
		public void InstallWithoutTheSdkKeyReportsTheError()
		{
			Registry.LocalMachine.DeleteSubKeyTree(CfKey);
			Assert.Contains("Error: Object reference", Run("-i", Tmp));
		}

		[Fact]
		public void UninstallReachesTheToolbox()
		{
			string output = Run("-u");
			Assert.Contains("Performing pre-uninstall operations...", output);
			Assert.Contains("Error: ", output);
		}

		[Fact]
		public void SmartphoneSettingsGoIntoTheStylesheetWhenTheSdkListsUnsupportedControls()
		{
			File.WriteAllText(Tmp + "/sdk/ConnectionManager/Bin/Images/Smartphone/2003/1033/UnsupportedControls.txt", "");
			Run("-sp", Tmp);
			Assert.DoesNotContain("[#SMARTPHONE_CONFIG!]", File.ReadAllText(Xsl));
			SDFProjWizClass wiz = new SDFProjWizClass();
			wiz.Init();
			Assert.Equal(3, wiz.GetPlatforms());
			Assert.Equal("Smartphone 2003", wiz.GetPlatform(2));
		}

		[Fact]
		public void WithoutTheSmartphoneSdkTheMarkerIsDropped()
		{
			Run("-sp", Tmp);
			string xsl = File.ReadAllText(Xsl);
			Assert.DoesNotContain("[#SMARTPHONE_CONFIG!]", xsl);
			Assert.DoesNotContain("Smartphone", xsl);
		}

		[Fact]
		public void DebugSwitchShowsOnlyTheBanner()
		{
			string output = Run("-d");
			Assert.Contains("Controls Installer", output);
			Assert.DoesNotContain("vsinst.exe [options]", output);
		}
	}
}
