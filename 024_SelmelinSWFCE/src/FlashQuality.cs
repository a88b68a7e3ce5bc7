/*
 * Quality levels. FlashPlayer stores them by name, so renaming a member changes the stored
 * strings.
 */
namespace Selmelin.SWFCE
{
    public enum FlashQuality
    {
        Low = 0x0,
        High = 0x1,
        AutoLow = 0x2,
        AutoHigh = 0x3
    }
}
