/*
 * Declares an empty internal interface that dataModel lists among its bases.
 */
namespace CsDMod
{
    interface dataModelInterface
    {
    }


}
