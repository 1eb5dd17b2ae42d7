/*
 * A group node that gathers nested composites or symbols. It walks its children from last to first
 * and recurses into child groups, so results come out depth-first in reverse child order.
 */
using System.Collections.Generic;
using MindFusion.Diagramming;
using System.Windows.Forms;
using MindFusion.Drawing;


namespace PSLLib.Symbols
{
    public class CPSLGroup : CPSLSymbolComponent
    {
        public CPSLGroup(MindFusion.Diagramming.Diagram diag) : base(diag)
        {
            m_type = IOSYMBOL.IOSYMBOLID_GROUP;
            Tag = this;
            UpdateProperties();
        }

        public void GetAllComposites(ref List<object> arr)
        {
            // Both collectors append to the caller's list without clearing it, so repeated calls
            // accumulate results. This one reads Container.Children directly, while GetAllSymbols
            // uses GetChild.
            for (int j = GetChildCount() - 1; j >= 0; j--)
            {
                DiagramNode pNode = Container.Children[j];
                CODComponent pCom = pNode as CODComponent;
                if (pNode is CPSLComposite)
                    arr.Add(pCom);
                else if (pNode is CPSLGroup group)
                    group.GetAllComposites(ref arr);
            }
        }
        public void GetAllSymbols(ref List<object> arr)
        {
            for (int j = GetChildCount() - 1; j >= 0; j--)
            {
                DiagramNode pNode = GetChild(j);
                if (pNode is CPSLSymbol)
                    arr.Add(pNode);
                else if (pNode is CPSLGroup group)
                    group.GetAllSymbols(ref arr);
            }
        }
        public void UpdateProperties()
        {
        }
    }
}
