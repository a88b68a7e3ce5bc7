// Example for 009 (media player control): a form with the player, its buttons and its state.
// Usage: mono MediaPlayerExample.exe [media file]   (without one, a 5 s silent wave file is made)
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Selmelin.WMPCE;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        // Without an argument, a 5-second silent wave file is written to the temp folder first and
        // opened instead.
        string file = args.Length > 0 ? args[0] : Silence(Path.Combine(Path.GetTempPath(), "example.wav"), 5);
        var form = new Form { Text = "Media player", Width = 360, Height = 300 };
        var player = new MediaPlayer { Left = 10, Top = 10, Width = 320, Height = 200, AutoStart = false };
        var state = new Label { Left = 10, Top = 245, Width = 320 };
        // Each play-state change rewrites the label with the event's second parameter and the
        // duration at that moment.
        player.PlayStateChange += (s, e) => state.Text = "Play state " + e.Parameters[1] + ", duration " + player.Duration + " s";
        form.Controls.Add(player);
        form.Controls.Add(state);
        int x = 10;
        foreach (var b in new[] { "Play", "Pause", "Stop" })
        {
            var button = new Button { Text = b, Left = x, Top = 215, Width = 70 };
            button.Click += (s, e) =>
            {
                // Each button's text is also the name of a parameterless MediaPlayer method, found
                // by reflection; anything that method throws arrives wrapped in
                // TargetInvocationException, and the player's ErrorDescription is shown.
                try { typeof(MediaPlayer).GetMethod(b, Type.EmptyTypes).Invoke(player, null); }
                catch (TargetInvocationException) { MessageBox.Show(form, player.ErrorDescription, form.Text); }
            };
            form.Controls.Add(button);
            x += 75;
        }
        player.Open(file);
        // A failed Open is reported once the form is first shown; otherwise playback starts before
        // Application.Run.
        if (player.HasError) form.Shown += (s, e) => MessageBox.Show(form, player.ErrorDescription, form.Text);
        else player.Play();
        Application.Run(form);
    }

    /// <summary>A mono 8 kHz 8-bit PCM wave file of silence.</summary>
    static string Silence(string path, int seconds)
    {
        using (var w = new BinaryWriter(File.Create(path)))
        {
            int n = seconds * 8000;
            // The RIFF size is 36 + n, which is the 44-byte header minus the 8 bytes of "RIFF" and
            // the size field; for 5 s, n = 40000 gives 40036.
            w.Write("RIFF".ToCharArray()); w.Write(36 + n); w.Write("WAVEfmt ".ToCharArray()); w.Write(16);
            // The fmt fields are PCM format 1, one channel, 8000 samples and 8000 bytes a second,
            // block align 1 and 8 bits per sample.
            w.Write((short)1); w.Write((short)1); w.Write(8000); w.Write(8000); w.Write((short)1); w.Write((short)8);
            w.Write("data".ToCharArray()); w.Write(n);
            // 8-bit PCM samples are unsigned with 128 as the midpoint, so every sample is silence.
            for (int i = 0; i < n; i++) w.Write((byte)128);
        }
        return path;
    }
}
