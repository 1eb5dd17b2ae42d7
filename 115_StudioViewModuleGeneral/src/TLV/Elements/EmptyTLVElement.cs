/*
 * Childless tree element whose data comes from wrapping the given element in an
 * unsupported-element proxy, shown in regular Tahoma with -1 as both icon indexes.
 */
using System.Drawing;
using System.Collections.Generic;

using Studio.Data.Library;
using Studio.Data.Model;



namespace Studio.View.Module.General.TLV.Elements
{
	public class EmptyTLVElement : TLVElement
	{
        public EmptyTLVElement(IElement element)
        {
            Children = new List<TLVElement>();
            UnsupportedProxyFactory factory = new UnsupportedProxyFactory();
            Data = factory.Create(element);
            // Only DefaultViewFont is set here; NodeFont is left as the base class leaves it,
            // unlike the status element.
            DefaultViewFont = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
        }

        public override int IndexIcon
        {
            get { return -1; }
        }

        public override int IndexExpandedIcon
        {
            get { return -1; }
        }
    }
}
