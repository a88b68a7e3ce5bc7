// Does the wizard script's part: creates the class, calls Init and prints the catalogue.
using System;
using OpenNETCF.VisualStudio.Automation;

class Program
{
	static void Main()
	{
		SDFProjWizClass wiz = new SDFProjWizClass();
		wiz.Init();
		int def = wiz.GetDefaultPlatform();
		for (int p = 0; p < wiz.GetPlatforms(); p++)
		{
			Console.WriteLine("{0}{1} ({2})", p == def ? "* " : "  ", wiz.GetPlatform(p), wiz.GetPlatformDir(p));
			for (int j = 0; j < wiz.GetProjects(p); j++)
				Console.WriteLine("    {0}{1} ({2})", j == wiz.GetDefaultProject(p) ? "* " : "  ", wiz.GetProject(p, j), wiz.GetProjectDir(p, j));
		}
		Console.WriteLine(wiz.GetLocPath("Templates", "default.inf"));
	}
}
