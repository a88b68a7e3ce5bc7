// Stands in for the ink pad ActiveX control EasyInk.InkControl as 021 hosts it: the window takes
// strokes drawn with the mouse (pen colour and width) onto a bitmap over a back colour and back
// image, clears, saves and loads it as an image file or as bytes, and raises MouseDown, MouseMove
// and MouseUp with (button, shift, x, y) when asked to. Colours are OLE colours.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;

namespace ComHost.Servers
{
    [ComServer("EasyInk.InkControl", Interface = "IInkControl")]
    public class InkPad : Control
    {
        Bitmap ink = new Bitmap(1, 1);
        Image back;
        Point? last;
        int rotation;

        public InkPad()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public new int BackColor { get; set; } = 0xFFFFFF;
        public new int ForeColor { get; set; }
        public int BorderColor { get; set; }
        public int BorderWidth { get; set; } = 1;
        public int PenWidth { get; set; } = 1;
        public bool Modified { get; set; }
        public bool SendMouseDown { get; set; }
        public bool SendMouseMove { get; set; }
        public bool SendMouseUp { get; set; }
        public int hWnd { get { return (int)Handle; } }

        /// <summary>Degrees the pad is turned by: 0, 90, 180 or 270.</summary>
        public int Rotation
        {
            get { return rotation; }
            set
            {
                if (value % 90 != 0 || value < 0 || value >= 360) throw new Fault(Fault.E_INVALIDARG, "Rotation must be 0, 90, 180 or 270.");
                rotation = value;
            }
        }

        string backImage = "";
        public string BackImage
        {
            get { return backImage; }
            set
            {
                back = string.IsNullOrEmpty(value) ? null : FromBytes(File.ReadAllBytes(value));
                backImage = value ?? "";
                Invalidate();
            }
        }

        public void SetBackImage(byte[] image)
        {
            back = image == null || image.Length == 0 ? null : FromBytes(image);
            backImage = "";
            Invalidate();
        }

        /// <summary>The pad as drawn (back colour, back image, strokes), as bitmap file bytes; set, the strokes become that image.</summary>
        public byte[] ImageData
        {
            get
            {
                using (var stream = new MemoryStream())
                using (Bitmap image = Compose())
                {
                    image.Save(stream, ImageFormat.Bmp);
                    return stream.ToArray();
                }
            }
            set
            {
                Take(FromBytes(value));
            }
        }

        public void Clear()
        {
            Take(null);
        }

        public void LoadImage(string filename)
        {
            Take(FromBytes(File.ReadAllBytes(filename)));
        }

        public void SaveImage(string filename)
        {
            string ext = Path.GetExtension(filename).ToLowerInvariant();
            ImageFormat format = ext == ".png" ? ImageFormat.Png : ext == ".jpg" || ext == ".jpeg" ? ImageFormat.Jpeg : ext == ".gif" ? ImageFormat.Gif : ImageFormat.Bmp;
            using (Bitmap image = Compose()) image.Save(filename, format);
            Modified = false;
        }

        static Image FromBytes(byte[] bytes)
        {
            using (var stream = new MemoryStream(bytes)) using (Image image = Image.FromStream(stream)) return new Bitmap(image);
        }

        /// <summary>New strokes: the given image, or none.</summary>
        void Take(Image image)
        {
            ink.Dispose();
            ink = new Bitmap(Math.Max(1, Math.Max(Width, image == null ? 0 : image.Width)), Math.Max(1, Math.Max(Height, image == null ? 0 : image.Height)), PixelFormat.Format32bppArgb);
            if (image != null)
            {
                using (Graphics g = Graphics.FromImage(ink)) g.DrawImageUnscaled(image, 0, 0);
                image.Dispose();
            }
            Modified = false;
            Invalidate();
        }

        Bitmap Compose()
        {
            var image = new Bitmap(Math.Max(1, Width), Math.Max(1, Height), PixelFormat.Format24bppRgb);
            using (Graphics g = Graphics.FromImage(image)) Draw(g);
            return image;
        }

        void Draw(Graphics g)
        {
            g.Clear(ColorTranslator.FromOle(BackColor));
            if (back != null) g.DrawImage(back, 0, 0, Width, Height);
            g.DrawImageUnscaled(ink, 0, 0);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Draw(e.Graphics);
            if (BorderWidth > 0)
                using (var pen = new Pen(ColorTranslator.FromOle(BorderColor), BorderWidth) { Alignment = PenAlignment.Inset })
                    e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
        }

        protected override void OnResize(EventArgs e)
        {
            if (Width > ink.Width || Height > ink.Height)
            {
                var grown = new Bitmap(Math.Max(Width, ink.Width), Math.Max(Height, ink.Height), PixelFormat.Format32bppArgb);
                using (Graphics g = Graphics.FromImage(grown)) g.DrawImageUnscaled(ink, 0, 0);
                ink.Dispose();
                ink = grown;
            }
            base.OnResize(e);
        }

        void Stroke(Point to)
        {
            using (Graphics g = Graphics.FromImage(ink))
            using (var pen = new Pen(ColorTranslator.FromOle(ForeColor), PenWidth) { StartCap = LineCap.Round, EndCap = LineCap.Round })
            {
                g.SmoothingMode = SmoothingMode.AntiAlias;
                if (last == null || last.Value == to) g.FillEllipse(pen.Brush, to.X - PenWidth / 2f, to.Y - PenWidth / 2f, PenWidth, PenWidth);
                else g.DrawLine(pen, last.Value, to);
            }
            last = to;
            Modified = true;
            Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!Enabled) return;
            last = null;
            if (e.Button == MouseButtons.Left) Stroke(e.Location);
            if (SendMouseDown) Fire("MouseDown", e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (!Enabled) return;
            if (e.Button == MouseButtons.Left && last != null) Stroke(e.Location);
            if (SendMouseMove) Fire("MouseMove", e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!Enabled) return;
            last = null;
            if (SendMouseUp) Fire("MouseUp", e);
        }

        /// <summary>button: 1 left, 2 right, 4 middle; shift: 1 Shift, 2 Ctrl, 4 Alt.</summary>
        void Fire(string name, MouseEventArgs e)
        {
            short button = (short)((e.Button & MouseButtons.Left) != 0 ? 1 : (e.Button & MouseButtons.Right) != 0 ? 2 : (e.Button & MouseButtons.Middle) != 0 ? 4 : 0);
            Keys keys = ModifierKeys;
            short shift = (short)(((keys & Keys.Shift) != 0 ? 1 : 0) | ((keys & Keys.Control) != 0 ? 2 : 0) | ((keys & Keys.Alt) != 0 ? 4 : 0));
            ComEvents.Fire(this, name, button, shift, e.X, e.Y);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                ink.Dispose();
                if (back != null) back.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
