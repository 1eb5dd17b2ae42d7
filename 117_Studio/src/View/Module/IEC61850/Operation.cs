/*
 * Names explorer operations as distinct bits that combine; None is its own bit, not zero.
 */
namespace Studio.View.Module.IEC61850
{
    using System;

    [Flags]
    internal enum Operation
    {
        CheckAll = 8,
        CheckSelected = 4,
        Close = 0x20,
        Import = 0x10,
        Load = 2,
        None = 1
    }
}
