/*
 * Holds a menu entry's descriptor string and the first and last data point indexes it covers, all
 * as public fields set by the constructor and writable afterwards; nothing checks that first lies
 * below last.
 */
namespace CsDMod.Uti
{
    /// -----------------------------------------------------------------------------
    /// 
    /// Class:		MenuTreeItem
    /// 
    /// -----------------------------------------------------------------------------
    /// <summary>
    /// The class 'MenuTreeItem' holds all necessary information
    /// </summary>
    /// -----------------------------------------------------------------------------
    public class MenuTreeItem
    {
        public string strDescriptor;
        public int iFirstMP;
        public int iLastMP;

        public MenuTreeItem(string descriptor, int firstMP, int lastMP)
        {
            this.strDescriptor = descriptor;
            this.iFirstMP = firstMP;
            this.iLastMP = lastMP;
        }
    }
}
