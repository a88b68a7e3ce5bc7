/*
 * Gives each test class a shown form for the control under test, a private temp folder, and
 * helpers that pump messages and build wave files. Place must run before Hosted, because the
 * hosted child window is checked only once the control sits on a shown form. Until runs the
 * message loop while it polls, so event handlers get to run. Dispose closes the form and deletes
 * the folder along with everything the tests wrote.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>A shown form holding the control under test, and files the test writes.</summary>
public abstract class Hosting : IDisposable
{
    protected readonly Form form = new Form { Width = 400, Height = 300 };
    /// <summary>
    /// A GUID makes the folder unique to each test instance.
    /// </summary>
    protected readonly string dir = Path.Combine(Path.GetTempPath(), "controls-" + Guid.NewGuid().ToString("N"));

    protected Hosting()
    {
        Directory.CreateDirectory(dir);
    }

    protected T Place<T>(T control) where T : Control
    {
        form.Controls.Add(control);
        form.Show();
        // Handles pending messages so the control's windows are created before the test inspects
        // them.
        Application.DoEvents();
        return control;
    }

    /// <summary>The window the control hosts (made by the COM host through #18).</summary>
    protected static Control Hosted(Control control)
    {
        // Fails the test unless the control holds exactly one child.
        Assert.Single(control.Controls);
        return control.Controls[0];
    }

    protected static void Until(Func<bool> done, int ms = 5000)
    {
        var watch = Stopwatch.StartNew();
        // Polls about every 10 ms and gives up after ms milliseconds; the final assert fails if
        // done is still false.
        while (!done() && watch.ElapsedMilliseconds < ms)
        {
            Application.DoEvents();
            System.Threading.Thread.Sleep(10);
        }
        Assert.True(done());
    }

    /// <summary>An 8 kHz 8-bit mono PCM wave file of the given length, with cue points (seconds, label) and INFO texts.</summary>
    protected string Wave(string name, double seconds, double[] cues, string[] labels, params string[] info)
    {
        string path = Path.Combine(dir, name);
        var body = new MemoryStream();
        var w = new BinaryWriter(body);
        // Writes a RIFF chunk: the 4-byte id, a zero size placeholder, the body from write, then a
        // seek back to patch the size. Calls can nest, as in the LIST chunks, because each call
        // keeps its own positions.
        Action<string, Action> chunk = (id, write) =>
        {
            w.Write(Encoding.ASCII.GetBytes(id));
            long at = body.Position;
            w.Write(0);
            write();
            long end = body.Position;
            body.Position = at;
            w.Write((int)(end - at - 4));
            body.Position = end;
            // A labl body of id plus "chorus\0" is 11 bytes, so end - at is 15, which is odd; one
            // pad byte follows while the patched size stays 11.
            if ((end - at) % 2 == 1) w.Write((byte)0);
        };
        chunk("fmt ", () => { w.Write((short)1); w.Write((short)1); w.Write(8000); w.Write(8000); w.Write((short)1); w.Write((short)8); });
        // One byte per sample at 8000 Hz, so 2.5 seconds gives 20000 zero bytes.
        chunk("data", () => w.Write(new byte[(int)(seconds * 8000)]));
        chunk("cue ", () =>
        {
            w.Write(cues.Length);
            // Cue ids are 1-based to match the labl ids, and each offset is seconds times 8000, so
            // 1.75 becomes 14000.
            for (int i = 0; i < cues.Length; i++) { w.Write(i + 1); w.Write(0); w.Write(Encoding.ASCII.GetBytes("data")); w.Write(0); w.Write(0); w.Write((int)(cues[i] * 8000)); }
        });
        chunk("LIST", () =>
        {
            w.Write(Encoding.ASCII.GetBytes("adtl"));
            for (int i = 0; i < labels.Length; i++) chunk("labl", () => { w.Write(i + 1); w.Write(Encoding.ASCII.GetBytes(labels[i] + "\0")); });
        });
        chunk("LIST", () =>
        {
            w.Write(Encoding.ASCII.GetBytes("INFO"));
            // info holds id and text pairs; a trailing id that has no text is skipped.
            for (int i = 0; i + 1 < info.Length; i += 2) chunk(info[i], () => w.Write(Encoding.ASCII.GetBytes(info[i + 1] + "\0")));
        });
        using (var f = new BinaryWriter(File.Create(path)))
        {
            f.Write(Encoding.ASCII.GetBytes("RIFF"));
            // The RIFF size covers the "WAVE" tag plus every chunk.
            f.Write((int)body.Length + 4);
            f.Write(Encoding.ASCII.GetBytes("WAVE"));
            f.Write(body.ToArray());
        }
        return path;
    }

    public void Dispose()
    {
        form.Dispose();
        Directory.Delete(dir, true);
    }
}
