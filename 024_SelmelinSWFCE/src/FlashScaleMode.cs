/*
 * Scaling choices for FlashPlayer.ScaleMode, which defaults to ShowAll, the zero value.
 */
namespace Selmelin.SWFCE
{
    public enum FlashScaleMode
    {
        ShowAll = 0x0,    //default
        NoBorder = 0x1,
        ExactFit = 0x2
    }
}
