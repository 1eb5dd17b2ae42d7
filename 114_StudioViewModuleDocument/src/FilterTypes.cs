/*
 * Defines five filter kinds with fixed integer values from zero through four.
 */
namespace Studio.View.Module.Document
{
    public enum FilterTypes
    {
        Conflict = 0,

        LeftOnly = 1,

        RightOnly = 2,

        Equal = 3,

        Visible = 4
    }
}
