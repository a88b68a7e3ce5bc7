/*
 * Bit flags that combine, such as Left | Top; Center is zero, meaning no flag is set.
 */
using System;

namespace Selmelin.SWFCE
{
    [Flags]
    public enum FlashAlignMode
    {
        Center =    0x0,
        Left =      0x1,
        Right =     0x2,
        Top =       0x4,
        Bottom =    0x8
    }
}
