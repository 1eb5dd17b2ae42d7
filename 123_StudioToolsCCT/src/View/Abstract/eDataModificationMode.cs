/*
 * Data modification modes; eUpdateHeader, with value zero, is the only member.
 */
namespace Studio.Tools.CCT.View.Abstract
{
    public enum eDataModificationMode
    {
        eUpdateHeader = 0
    }
}
