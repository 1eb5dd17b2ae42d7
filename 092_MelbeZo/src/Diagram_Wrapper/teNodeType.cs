/*
 * Enumerates the kinds of diagram node, with UnknownNodeType as zero so a default-initialised
 * value reads as unknown.
 */
namespace Diagram_Wrapper
{
    public enum teNodeType
    {
        UnknownNodeType = 0,    // 0
        FdrGrpNodeType,         // 1
        BusbarGrpNodeType,      // 2
        BusbarLeftNodeType,     // 3
        BusbarRightNodeType,    // 4
        BusbarLinkNode,         // 5
        CustomTextNode,         // 6
        SchemeModeNode,         // 7
        CTInfoNode              // 8
    }
}
