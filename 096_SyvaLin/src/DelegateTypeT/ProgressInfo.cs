using System;

// general delegate definition, used for progress in bar display, start up early to delegate.
namespace DelegateTypeT
{
    // global delegate type definition
    public delegate Int32 TdlgtProgressInfo(Int32 imaxCount, Int32 iActualCount, Int32 iStop, Int32 iActualAction, string strFile);

}
