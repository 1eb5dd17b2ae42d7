/*
 * Prints the explorer tree: when printing starts, the TLV model is copied into a printable tree
 * that becomes the body, and header and footer panels are created. The panels draw their content
 * from print settings each time their Print event fires: a logo, title, optional page number and
 * date, a divider line, and footer text. The header and footer heights set in the constructor size
 * the panels and place the drawn lines.
 */
using System.Drawing;
using System.Drawing.Printing;
using Melrovex.Print.Components;
using Melrovex.Print.Document;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Printing;

using System.IO;
using Studio.Settings.Properties;
using Melrovex.Globalization;
using System;

namespace Studio.View.Panel.Explorer
{
	public class PrintablePanelExplorer : GenericPrintDocument
	{
		public TLVModel Model { get; set; }

		protected Font mFontTitle = new Font("Tahoma", 12, FontStyle.Bold);
		protected Font mFontHeader = new Font("Tahoma", 10, FontStyle.Regular);
		protected Font mFontFooter = new Font("Tahoma", 6, FontStyle.Regular);

		public PrintablePanelExplorer()
		{
			// HeaderHeight also places the header divider line at 110 - 15 = 95.
			FooterHeight = 30;
			HeaderHeight = 110;
		}

		protected override void OnBeginPrint(PrintEventArgs e)
		{
			base.OnBeginPrint(e);

			// Without a model, no body, header or footer is assigned and only the base setup runs.
			if (Model == null)
				return; // model is not defined

			// Body
			PrintableTLVControl bodyComponent = new PrintableTLVControl();
			TLVElement element = Model.Root;
			CreateNodes(bodyComponent.Root, element);
			base.BodyComponent = bodyComponent;

			// Header
			CreateHeader(new Size(100, HeaderHeight));

			// Footer
			CreateFooter(new Size(100, FooterHeight));
		}

		/// <summary>
		/// Builds a printable node for evt, fills it recursively with its children, then adds it to
		/// root. Nodes with children get the expanded icon and leaves get the plain icon; a root
		/// with two leaves yields one expanded-icon node holding two leaf nodes.
		/// </summary>
		protected void CreateNodes(PrintableTLVElement root, TLVElement evt)
		{
			PrintableTLVElement circut = new PrintableTLVElement();
			bool isParent = false;
			if (evt.Children.Count > 0)
			{
				isParent = true;
				foreach (TLVElement child in evt.Children)
				{
					CreateNodes(circut, child);
				}
			}
			if (isParent)
			{
				circut.ImageIndex = evt.IndexExpandedIcon;
			}
			else
			{
				circut.ImageIndex = evt.IndexIcon;
			}

			PrintableLabel label = new PrintableLabel();
			label.Text = evt.Text;

			circut.Content = label;
			root.Nodes.Add(circut);
		}

		protected void CreateHeader(Size size)
		{
			PrintablePanel headerPanel = new PrintablePanel(size);
			headerPanel.Print += headerPanel_Print;
			base.HeaderComponent = headerPanel;
		}

		/// <summary>
		/// The logo comes from the settings path when it is set and the file exists, otherwise from
		/// the built-in resource image. It is scaled to 80x80 at the top left, and any failure
		/// while loading or drawing is swallowed so the text is still printed. Only an image loaded
		/// from file is disposed, never the shared resource.
		/// </summary>
		private void headerPanel_Print(object sender, PanelPrintEventArgs e)
        {
            Settings.Properties.Settings s = Settings.Properties.Settings.Default;

            //Draw logo on the header
            Image img = null;
            try
            {
                if (!string.IsNullOrEmpty(s.SettingsPrintHeaderImagePath) && File.Exists(s.SettingsPrintHeaderImagePath))
                {
                    img = Image.FromFile(s.SettingsPrintHeaderImagePath);
                }
                else
                {
                    img = Properties.Resources.fennoza;
                }

                if (img != null)
                {
                    Bitmap bmp = img.GetThumbnailImage(80, 80, null, IntPtr.Zero) as Bitmap;
                    if (bmp != null)
                    {
                        bmp.MakeTransparent();
                        Rectangle rectangle = new Rectangle(0, 0, 80, 80);
                        e.GraphicsProxy.Graphics.DrawImage(bmp, rectangle);
                    }
                }
            }
            catch
            {
            }
            finally
            {
                if (img != null && img != Properties.Resources.fennoza)
                {
                    img.Dispose();
                }
            }

            // Header of page
            RectangleF r = new RectangleF(0, 0, e.Bound.Width, mFontHeader.Height);

            var sf = new StringFormat();
			sf.Alignment = StringAlignment.Far;
			sf.LineAlignment = StringAlignment.Center;

			string explorerInformation = string.Empty;
            //In order to get root name
			if (Model!=null && Model.FlatList.Count > 0)
			{
				explorerInformation = Model.Root.Text;
			}
			
			//Add page number
			if (s.SettingsPrintIsPageNumbersEnable)
			{
				e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Page") + ": " + PageNumber + "", mFontHeader, Brushes.Black, r, sf);
			}

			// The title starts at x = 90, just right of the 80-pixel logo, and the date is drawn
			// beneath it at the title font's height.
			e.GraphicsProxy.Graphics.DrawString(explorerInformation + " " + LanguageResources.GetString("TreeView"), mFontTitle, Brushes.Black, 90, 0);
			
			//Add print date
			if (s.SettingsPrintIsPrintDateEnable)
			{
				e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Date") + ": " + DateTime.Now, mFontHeader, Brushes.Black, 90, mFontTitle.Height);
			}
			// Line
			e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray, new Point(0, HeaderHeight - 15), new Point(e.Bound.Width, HeaderHeight - 15));
		}

		protected void CreateFooter(Size size)
		{
			PrintablePanel footerPanel = new PrintablePanel(size);
			footerPanel.Print += OnFooterPrint;
			base.FooterComponent = footerPanel;
		}

		private void OnFooterPrint(object sender, PanelPrintEventArgs e)
		{
            //Draw line in footer
            Settings.Properties.Settings s = Settings.Properties.Settings.Default;
            // The divider sits above the measured footer text plus 2; with a 30 high bound and
            // text measuring 9, ypos is 30 - 9 - 2 = 19.
            int ypos = e.Bound.Height - ((int)e.GraphicsProxy.Graphics.MeasureString(s.SettingsPrintFooterDisplayText, mFontFooter).Height) - 2;
 
            e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray, new Point(0, ypos), new Point(e.Bound.Width, ypos));

			using (StringFormat f = new StringFormat())
			{
				f.Alignment = s.SettingsPrintFooterTextAlign;
				f.LineAlignment = StringAlignment.Center;
				// The text is placed 2 below the line, horizontally aligned by the footer
				// alignment setting.
				RectangleF r = new RectangleF(0, ypos+2, e.Bound.Width, mFontFooter.Height);
				e.GraphicsProxy.Graphics.DrawString(s.SettingsPrintFooterDisplayText, mFontFooter, Brushes.Black, r, f);
			}		

		}

	}
}
