using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using Melrovex.Print.Components;
using Melrovex.Print.Document;
using Xunit;

namespace Infrastructure.Tests
{
    public class PrintTests
    {
        /// <summary>
        /// Runs the document's print loop as PrintDocument.Print does with a preview controller,
        /// rendering every page into a bitmap: Mono's PrintDocument.Print and
        /// PreviewPrintController refuse to start while no printer (CUPS) is installed.
        /// </summary>
        private class PreviewedDocument : GenericPrintDocument
        {
            public readonly List<Bitmap> Pages = new List<Bitmap>();

            public void Preview()
            {
                OnBeginPrint(new PrintEventArgs());
                PrintPageEventArgs page;
                do
                {
                    QueryPageSettingsEventArgs query = new QueryPageSettingsEventArgs(new PageSettings());
                    OnQueryPageSettings(query);
                    Bitmap bitmap = new Bitmap(850, 1100);
                    Pages.Add(bitmap);
                    Graphics graphics = Graphics.FromImage(bitmap);
                    graphics.Clear(Color.White);
                    page = new PrintPageEventArgs(graphics, new Rectangle(100, 100, 650, 900), new Rectangle(0, 0, 850, 1100), query.PageSettings);
                    OnPrintPage(page);
                }
                while (page.HasMorePages && Pages.Count < 100);
                OnEndPrint(new PrintEventArgs());
            }
        }

        [Fact]
        public void GenericPrintDocument_PrintsHeaderBodyAndFooterOnEveryPreviewPage()
        {
            PrintableTreeView tree = new PrintableTreeView();
            for (int i = 0; i < 150; i++)
            {
                PrintableTreeNode node = new PrintableTreeNode(new PrintableLabel { Text = "Setting " + i });
                node.Nodes.Add(new PrintableTreeNode(new PrintableCheckBox { Text = "Enabled", Checked = i % 2 == 0 }));
                tree.Nodes.Add(node);
            }
            List<int> headerPages = new List<int>();
            int footers = 0;
            PrintablePanel header = new PrintablePanel(new Size(100, 110));
            PrintablePanel footer = new PrintablePanel(new Size(100, 30));
            PreviewedDocument document = new PreviewedDocument
            {
                BodyComponent = tree,
                HeaderComponent = header,
                FooterComponent = footer
            };
            header.Print += (s, e) =>
            {
                headerPages.Add(document.PageNumber);
                e.GraphicsProxy.Graphics.DrawString("Header", SystemFonts.DefaultFont, Brushes.Black, 0, 0);
            };
            footer.Print += (s, e) => footers++;

            document.Preview();

            int pages = document.Pages.Count;
            Assert.InRange(pages, 2, 99);
            Assert.Equal(pages, footers);
            Assert.Equal(pages, headerPages.Count);
            Assert.Equal(1, headerPages[0]);
            Assert.Equal(pages, headerPages[pages - 1]);
            // the body starts at the margin below the 110 high header
            Assert.NotEqual(Color.White.ToArgb(), FirstInkInColumns(document.Pages[0], 100, 120, 210, 260).ToArgb());
            // the whole tree was printed, then reset for the next print
            Assert.Equal(ComponentPrintState.NotPrinted, tree.State);
        }

        [Fact]
        public void APanelBodyPrintsItsChildrenOnOnePageAndPrintPageHandlersDrawOnThePage()
        {
            PrintablePanel body = new PrintablePanel(new Size(300, 100));
            body.Components.Add(new PrintableLabel { Text = "Relay P433" });
            PreviewedDocument document = new PreviewedDocument { BodyComponent = body };
            int handled = 0;
            document.PrintPage += (s, e) =>
            {
                e.Graphics.DrawString("Page", SystemFonts.DefaultFont, Brushes.Black, 0, 0);
                handled++;
            };

            document.Preview();

            Assert.Single(document.Pages);
            Assert.Equal(1, handled);
            // the label is drawn at the body's top left, below the 110 high header
            Assert.NotEqual(Color.White.ToArgb(), FirstInkInColumns(document.Pages[0], 100, 160, 210, 230).ToArgb());
        }

        private static Color FirstInkInColumns(Bitmap bitmap, int x0, int x1, int y0, int y1)
        {
            for (int y = y0; y < y1; y++)
                for (int x = x0; x < x1; x++)
                    if (bitmap.GetPixel(x, y).ToArgb() != Color.White.ToArgb())
                        return bitmap.GetPixel(x, y);
            return Color.White;
        }
    }
}
