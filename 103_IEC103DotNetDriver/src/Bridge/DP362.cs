/*
 * Named integer codes that start at zero and rise by one for each member.
 */
namespace IEC103DotNetDriver.Bridge
{
    enum DP362
    {
        TEMPINFO_NONE = 0,
        TEMPINFO_STARTZSA,
        TEMPINFO_SENDHEXFILE,
        TEMPINFO_ENABLEMODEMCALLBACK,
        TEMPINFO_NEWSETTINGSDOC
    }
}
