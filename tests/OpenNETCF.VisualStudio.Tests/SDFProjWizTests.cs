/*
 * Tests the project wizard's COM class against a catalogue and stylesheet copied from the test
 * output folder into the shared devices folder. The constructor first takes a cross-process lock
 * by creating a lock file in CreateNew mode, retrying every 100 ms, then saves the current
 * contents of both files and overwrites them. Dispose writes each saved file back, or deletes it
 * if there was none, then releases and deletes the lock. The tests cover the platform and project
 * lookups after Init, Init without the catalogue, and the safety-option calls.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using OpenNETCF.VisualStudio.Automation;
using Xunit;

namespace OpenNETCF.VisualStudio.Tests
{
	// Puts the catalogue and stylesheet that ship with 027 where SDFProjWizClass reads them (the
	// common application-data folder) and puts back what was there afterwards. 030's tests rewrite
	// the same stylesheet, so both hold a lock file while they use it.
	public class SDFProjWizTests : IDisposable
	{
		internal static readonly string Dir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "/Microsoft/VisualStudio/devices/7.1/";
		static readonly string[] Files = { "OpenNETCF_SDF_1_2.xml", "OpenNETCF_SDF_1_2.xsl" };
		static readonly string LockPath = Path.Combine(Path.GetTempPath(), "OpenNETCF_SDF_1_2.lock");
		readonly byte[][] before = new byte[2][];
		readonly FileStream held;

		public SDFProjWizTests()
		{
			// CreateNew fails while another run holds the file. After 600 waits of 100 ms, about a
			// minute, the file is treated as left over and deleted, so the next try succeeds.
			for (int i = 0; held == null; i++)
			{
				try { held = new FileStream(LockPath, FileMode.CreateNew); }
				catch (IOException) { if (i < 600) Thread.Sleep(100); else File.Delete(LockPath); }
			}
			Directory.CreateDirectory(Dir);
			for (int i = 0; i < 2; i++)
			{
				// A null entry in before means the file did not exist, and Dispose deletes it
				// instead of restoring it.
				if (File.Exists(Dir + Files[i]))
					before[i] = File.ReadAllBytes(Dir + Files[i]);
				File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Files[i]), Dir + Files[i], true);
			}
		}

		public void Dispose()
		{
			for (int i = 0; i < 2; i++)
			{
				if (before[i] != null)
					File.WriteAllBytes(Dir + Files[i], before[i]);
				else
					File.Delete(Dir + Files[i]);
			}
			// The lock is released only after both files are put back, so a waiting run never sees
			// this test's copies.
			held.Dispose();
			File.Delete(LockPath);
		}

		[Fact]
		public void InitReadsThePlatformsAndProjects()
		{
			SDFProjWizClass wiz = new SDFProjWizClass();
			wiz.Init();
			// Platforms and projects are indexed from 0. There are 2 platforms, index 1 is Windows
			// CE, and platform 0 has 3 projects.
			Assert.Equal(2, wiz.GetPlatforms());
			Assert.Equal("Windows CE", wiz.GetPlatform(1));
			Assert.Equal(0, wiz.GetDefaultPlatform());
			Assert.Equal("WindowsCE", wiz.GetPlatformDir(1));
			Assert.Equal(3, wiz.GetProjects(0));
			Assert.Equal("Class Library", wiz.GetProject(0, 1));
			Assert.Equal(0, wiz.GetDefaultProject(1));
			Assert.Equal("ConsoleApplication", wiz.GetProjectDir(0, 2));
			// The localised path puts the current UI culture's LCID between the folder and the
			// file name, joined with backslashes.
			Assert.Equal(@"T\" + Thread.CurrentThread.CurrentUICulture.LCID + @"\a.inf", wiz.GetLocPath("T", "a.inf"));
		}

		[Fact]
		public void InitWithoutTheCatalogueThrowsComException()
		{
			File.Delete(Dir + Files[0]);
			Assert.Throws<COMException>(() => new SDFProjWizClass().Init());
		}

		[Fact]
		public void ScriptingIsSafeForDispatchOnly()
		{
			SDFProjWizClass wiz = new SDFProjWizClass();
			Guid dispatch = new Guid("00020400-0000-0000-c000-000000000046"), other = Guid.NewGuid();
			int supported = 0, enabled = 0;
			// 0 is the success return; for the dispatch interface the checks fix the masks at 3
			// supported and 1 enabled.
			Assert.Equal(0, wiz.GetInterfaceSafetyOptions(ref dispatch, ref supported, ref enabled));
			Assert.Equal(3, supported);
			Assert.Equal(1, enabled);
			Assert.Equal(0, wiz.SetInterfaceSafetyOptions(ref dispatch, 1, 1));
			// Asking to enable 3 instead of 1 throws, and so does a query for any interface other
			// than dispatch.
			Assert.Throws<COMException>(() => wiz.SetInterfaceSafetyOptions(ref dispatch, 3, 3));
			Assert.Throws<COMException>(() => wiz.GetInterfaceSafetyOptions(ref other, ref supported, ref enabled));
		}
	}
}
