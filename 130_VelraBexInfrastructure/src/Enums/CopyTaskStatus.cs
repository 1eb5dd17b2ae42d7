using System;

namespace VelraBex.Infrastructure.Enums
{
    [Flags]
    public enum CopyTaskStatus
    {
        Ok = 0,
        Error = 1,
        WithIsaFile = 2
    }
}
