/*
 * Colours each cell's text from the state of the SettingsDocumentBaseItem behind the node, then
 * lets the base control draw it. Modified items are red, template colours apply when mShowTemplate
 * is set, and dark grey overrides everything for non-editable items.
 */
using System.Drawing;

using Melrovex.TLV.Tree.NodeControls;

using Studio.View.Library.Classes;

namespace Studio.View.Module.Document
{
	internal class SettingsNodeTextBox : Melrovex.TLV.Tree.NodeControls.NodeTextBox
	{
		public bool mShowTemplate;

		#region Methods

		protected override void OnDrawText(DrawEventArgs args)
		{
			try
			{
				var item = args.Node.Tag as SettingsDocumentBaseItem;
				if (item != null)
				{
					//Case 13139
					args.Font = UIHelper.ProturaFont;
					if (item.IsModified)
					{
						args.TextColor = Color.Red;
					}
					else
					{
						args.TextColor = Color.Black;
					}
					if (mShowTemplate)
					{
						//23514
						if (item.IsTemplate && !item.IsModified && !item.IsTemplateModified)
						{
							args.TextColor = Color.Blue;
						}
						// Because this check runs after the blue one, an item that is a template
						// and modified, or whose template is modified, ends up fuchsia.
						if ((item.IsTemplate && item.IsModified) || (item.IsTemplateModified))
						{
							args.TextColor = Color.Fuchsia;
						}
					}
					if (!item.IsEditable)
					{
						args.TextColor = Color.DarkGray;
					}
				}
			}
			finally
			{
				// The finally block ensures the base drawing runs even if reading item state
				// throws; nodes without an item tag draw with default colours.
				base.OnDrawText(args);
			}
		}

		#endregion
	}
}
