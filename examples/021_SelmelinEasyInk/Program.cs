// Example for 021 (ink control): a form with an ink pad to draw on with the mouse, Clear and Save.
// Usage: mono InkExample.exe [image file to save to, default ink.png in the temp folder]
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Selmelin.EasyInk;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        string file = args.Length > 0 ? args[0] : Path.Combine(Path.GetTempPath(), "ink.png");
        var form = new Form { Text = "Ink", Width = 360, Height = 300 };
        var ink = new InkControl { Left = 10, Top = 10, Width = 320, Height = 200 };
        var status = new Label { Left = 170, Top = 220, Width = 170 };
        form.Controls.Add(ink);
        ink.BackColor = Color.LightYellow;
        ink.ForeColor = Color.DarkBlue;
        ink.PenWidth = 3;
        ink.SendMouseUp = true;
        ink.MouseUp += (s, e) => status.Text = "Stroke ended at " + e.X + ", " + e.Y;
        var clear = new Button { Text = "Clear", Left = 10, Top = 215, Width = 70 };
        clear.Click += (s, e) => ink.Clear();
        var save = new Button { Text = "Save", Left = 85, Top = 215, Width = 70 };
        save.Click += (s, e) => { ink.SaveImage(file); status.Text = "Saved " + file; };
        form.Controls.AddRange(new Control[] { clear, save, status });
        Application.Run(form);
    }
}
