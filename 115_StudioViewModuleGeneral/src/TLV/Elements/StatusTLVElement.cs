/*
 * Childless tree element that shows a caller-supplied status text in bold Tahoma, with its data
 * taken from an unsupported-element proxy and -1 as both icon indexes.
 */
using System.Drawing;
using System.Collections.Generic;

using Studio.Data.Library;
using Studio.Data.Model;


namespace Studio.View.Module.General.TLV.Elements
{
	public class StatusTLVElement : TLVElement
    {
        public StatusTLVElement(IElement element, string text)
        {
            Children = new List<TLVElement>();
            UnsupportedProxyFactory factory = new UnsupportedProxyFactory();
            Data = factory.Create(element);
            DefaultViewFont = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            // NodeFont reuses the same bold Font instance as DefaultViewFont, so the node text is
            // drawn bold.
            NodeFont = DefaultViewFont;
            Text = text;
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
