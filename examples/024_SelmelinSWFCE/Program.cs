// Example for 024 (Flash player control): a form with the player and a grid of its settings.
// Usage: mono FlashExample.exe [movie]
using System;
using System.Windows.Forms;
using Selmelin.SWFCE;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        var form = new Form { Text = "Flash player", Width = 560, Height = 300 };
        var flash = new FlashPlayer { Left = 10, Top = 10, Width = 240, Height = 240 };
        flash.Movie = args.Length > 0 ? args[0] : @"\My Documents\movie.swf";
        flash.Quality = FlashQuality.AutoHigh;
        var grid = new PropertyGrid { Left = 260, Top = 10, Width = 280, Height = 240, SelectedObject = flash };
        form.Controls.Add(flash);
        form.Controls.Add(grid);
        Application.Run(form);
    }
}
