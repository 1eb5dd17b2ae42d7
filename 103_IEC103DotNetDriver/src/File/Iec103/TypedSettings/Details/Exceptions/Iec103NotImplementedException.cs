/*
 * Exception that detail classes throw from members that do not apply to their setting type.
 */
namespace IEC103DotNetDriver.File.Iec103.TypedSettings.Details.Exceptions
{
    using System;

    internal class Iec103NotImplementedException : NotImplementedException
    {
        public Iec103NotImplementedException()
            : base("Using class feature for that context is not allowed.")
        {
        }
    }
}
