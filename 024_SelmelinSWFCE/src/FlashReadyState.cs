/*
 * Load states passed in ReadyStateChangeEventArgs. Loading is zero and Uninitialized is one.
 */
namespace Selmelin.SWFCE
{
    public enum FlashReadyState
    {
        Loading = 0x0,
        Uninitialized = 0x1,
        Loaded = 0x2,
        Interactive = 0x3,
        Complete = 0x4
    }
}
