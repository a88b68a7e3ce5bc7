using System;
using System.Diagnostics;
using System.IO;

namespace ServiceTests
{
    // Starts the SQL Server stand-in and the ASP.NET site with their scripts in stubs/ and stops them
    // by pid. A lock file, held by a flock child process, keeps other test runs off the two ports meanwhile.
    public sealed class Servers : IDisposable
    {
        static readonly string Root = FindRoot();
        readonly Process holder;

        public Servers()
        {
            holder = Process.Start(new ProcessStartInfo("flock", "-w 600 /tmp/parts-servers.lock sh -c 'echo locked; exec cat'")
                { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            if (holder.StandardOutput.ReadLine() != "locked") throw new InvalidOperationException("servers lock not taken");
            Run("SqlServer/start.sh");
            Run("AspNetHost/start.sh");
        }

        static string FindRoot()
        {
            string d = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(d, "stubs"))) d = Path.GetDirectoryName(d.TrimEnd('/'));
            return d;
        }

        public static void Run(string script)
        {
            Process p = Process.Start(new ProcessStartInfo("sh", Path.Combine(Root, "stubs", script)) { UseShellExecute = false });
            p.WaitForExit();
            if (p.ExitCode != 0) throw new InvalidOperationException(script + " failed");
        }

        public void Dispose()
        {
            Run("AspNetHost/stop.sh");
            Run("SqlServer/stop.sh");
            holder.StandardInput.Close();
            holder.WaitForExit();
        }
    }
}
