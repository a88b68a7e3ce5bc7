/*
 * Hosts a flash player control on the shared test form and checks that its settings round-trip and
 * that its hosted window follows the control. It starts from the defaults, writes every setting,
 * reads each one back, and then checks that focus and resizing reach the hosted window.
 */
using System.Drawing;
using Selmelin.SWFCE;
using Xunit;

public class FlashPlayerTests : Hosting
{
    [Fact]
    public void HostsThePlayerAndKeepsItsSettings()
    {
        FlashPlayer flash = Place(new FlashPlayer { Bounds = new Rectangle(5, 5, 240, 160) });
        Assert.Equal("ShockwaveFlash.ShockwaveFlash", flash.ProgID);
        // The hosted window sits at the control's client origin with the control's size, not at
        // the control's 5,5 offset on the form.
        Assert.Equal(new Rectangle(0, 0, 240, 160), Hosted(flash).Bounds);
        Assert.True(flash.Playing && flash.Sound && flash.Loop);
        Assert.Equal(FlashQuality.High, flash.Quality);
        Assert.Equal(Color.Empty, flash.BackgroundColor);

        flash.Movie = @"\My Documents\intro.swf";
        flash.Playing = false;
        flash.Quality = FlashQuality.AutoLow;
        flash.ScaleMode = FlashScaleMode.ExactFit;
        flash.AlignMode = FlashAlignMode.Top | FlashAlignMode.Left;
        flash.BackgroundColor = Color.FromArgb(0x80, 0x33, 0x66, 0x99);
        flash.Sound = false;

        Assert.Equal(@"\My Documents\intro.swf", flash.Movie);
        Assert.False(flash.Playing);
        Assert.Equal(FlashQuality.AutoLow, flash.Quality);
        Assert.Equal(FlashScaleMode.ExactFit, flash.ScaleMode);
        Assert.Equal(FlashAlignMode.Top | FlashAlignMode.Left, flash.AlignMode);
        // An alpha of 0x80 reads back as 0xFF while red, green and blue survive, so the stored
        // background keeps no transparency.
        Assert.Equal(Color.FromArgb(0xFF, 0x33, 0x66, 0x99), flash.BackgroundColor);
        Assert.False(flash.Sound);

        flash.Focus();
        Assert.True(Hosted(flash).Focused);
        flash.Size = new Size(100, 50);
        Assert.Equal(new Rectangle(0, 0, 100, 50), Hosted(flash).Bounds);
    }
}
