/*
 * Drives an ink control with simulated mouse input and checks the pen settings, the mouse events
 * it reports and the image it produces. Each test gets a 200 by 120 control with a white
 * background and a red pen of width 5. Stroke draws one line at y 60 from x 20 to 180. ImageData
 * is decoded into a bitmap so that single pixels can be sampled.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Selmelin.CFCOM;
using Selmelin.EasyInk;
using Xunit;

public class InkControlTests : Hosting
{
    readonly InkControl ink;

    public InkControlTests()
    {
        ink = Place(new InkControl { Bounds = new Rectangle(0, 0, 200, 120) });
        ink.BackColor = Color.White;
        ink.ForeColor = Color.Red;
        ink.PenWidth = 5;
    }

    /// <summary>Mouse input on the ink window, as the window system would deliver it.</summary>
    void Mouse(string what, MouseButtons button, int x, int y)
    {
        // Calls Control's protected OnMouseDown, OnMouseMove or OnMouseUp through reflection on
        // the hosted window, so the handlers run without real input.
        typeof(Control).GetMethod("OnMouse" + what, BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(Hosted(ink), new object[] { new MouseEventArgs(button, 1, x, y, 0) });
    }

    void Stroke()
    {
        Mouse("Down", MouseButtons.Left, 20, 60);
        Mouse("Move", MouseButtons.Left, 100, 60);
        Mouse("Move", MouseButtons.Left, 180, 60);
        Mouse("Up", MouseButtons.Left, 180, 60);
    }

    static Bitmap Image(byte[] data)
    {
        return new Bitmap(new MemoryStream(data));
    }

    /// <summary>
    /// Loose thresholds accept a near-red pixel, not only an exact match.
    /// </summary>
    static bool Red(Color c) { return c.R > 200 && c.G < 80 && c.B < 80; }

    [Fact]
    public void DrawsStrokesWithThePenAndReportsTheMouse()
    {
        var seen = new List<string>();
        InkControlMouseEventHandler log = (s, e) => seen.Add(e.Button + "," + e.Shift + "," + e.X + "," + e.Y);
        ink.MouseDown += log;
        ink.MouseMove += log;
        ink.MouseUp += log;
        ink.SendMouseDown = ink.SendMouseMove = ink.SendMouseUp = true;
        Assert.Equal(Color.Red.ToArgb(), ink.ForeColor.ToArgb());
        Assert.Equal(5, ink.PenWidth);
        Assert.False(ink.Modified);

        Stroke();

        Assert.True(ink.Modified);
        // There is one entry per simulated input, in order, each carrying that input's
        // coordinates.
        Assert.Equal(new[] { "1,0,20,60", "1,0,100,60", "1,0,180,60", "1,0,180,60" }, seen);
        using (Bitmap b = Image(ink.ImageData))
        {
            Assert.Equal(new Size(200, 120), b.Size);
            // With a pen width of 5, a pixel 2 below the line still lies under the stroke, while y
            // 30 remains background.
            Assert.True(Red(b.GetPixel(60, 60)) && Red(b.GetPixel(60, 62)));
            Assert.Equal(Color.White.ToArgb(), b.GetPixel(60, 30).ToArgb());
        }
    }

    [Fact]
    public void ClearsSavesAndLoadsTheImage()
    {
        Stroke();
        string file = Path.Combine(dir, "ink.png");
        ink.SaveImage(file);
        // Saving clears the Modified flag that the stroke set.
        Assert.False(ink.Modified);
        ink.Clear();
        using (Bitmap b = Image(ink.ImageData)) Assert.Equal(Color.White.ToArgb(), b.GetPixel(60, 60).ToArgb());
        ink.LoadImage(file);
        using (Bitmap b = Image(ink.ImageData)) Assert.True(Red(b.GetPixel(60, 60)));
        Assert.Throws<ComException>(() => ink.LoadImage(Path.Combine(dir, "none.png")));
    }

    [Fact]
    public void ShowsABackImageUnderTheInk()
    {
        using (var back = new Bitmap(10, 10))
        using (var stream = new MemoryStream())
        {
            using (Graphics g = Graphics.FromImage(back)) g.Clear(Color.Blue);
            back.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
            ink.SetBackImage(stream.ToArray());
        }
        Stroke();
        using (Bitmap b = Image(ink.ImageData))
        {
            // The back image is only 10 by 10, yet the pixel at 60,20 reads blue, so the image
            // covers more than its own size, and the stroke is drawn over it.
            Assert.Equal(Color.Blue.ToArgb(), b.GetPixel(60, 20).ToArgb());
            Assert.True(Red(b.GetPixel(60, 60)));
        }
    }
}
