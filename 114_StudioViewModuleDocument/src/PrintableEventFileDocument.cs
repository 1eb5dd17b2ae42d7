/*
 * Prints the events tree shown in a DocumentEvents view as a tree of printable nodes between a
 * header panel and a footer panel. OnBeginPrint copies the view's nodes through CreateNodes. It
 * keeps all of them for an all-pages print, or otherwise only the selected nodes and their
 * ancestors, and then sizes and creates the header and footer. The panel print handlers draw the
 * header and footer and read the user print settings at print time to decide which lines appear.
 * Leaf text comes from the virtual PrintNode.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.Print.Components;
using Melrovex.Print.Document;
using Melrovex.TLV.Tree;
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Settings.Properties;
using Studio.View.Library.Print;
using Studio.View.Module.Document.EventsDocument;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document
{
    public class PrintableEventFileDocument : GenericPrintDocument
    {
        protected DocumentEvents mView;
        protected string mDeviceModel;
        protected string mFileName;
        /// <summary>
        /// Substation name shown in the header; only the proxy constructor fills it.
        /// </summary>
        protected string mSusbtation = String.Empty;

        protected System.Drawing.Font mFontTitle = new System.Drawing.Font("Tahoma", 12, System.Drawing.FontStyle.Regular);
        protected System.Drawing.Font mFontHeader = new System.Drawing.Font("Tahoma", 10, System.Drawing.FontStyle.Regular);
        protected System.Drawing.Font mFontFooter = new System.Drawing.Font("Tahoma", 6, System.Drawing.FontStyle.Regular);

        PrintableTreeView mTreeView;
        protected IFileProxy mFileProxy;
        /// <summary>
        /// Height last added to HeaderHeight for the substation line, kept so the next print can
        /// take it off again.
        /// </summary>
        private int mHeaderExtraHeight = 0;

        #region Constructor

        public PrintableEventFileDocument(IFileProxy fileProxy, IDocumentEventsView view)
        {
            mFileProxy = fileProxy;
            // OnBeginPrint reads the tree from this field, so the view passed in is expected to be
            // a DocumentEvents.
            this.mView = view as DocumentEvents;

            this.mFileName = this.mFileProxy.Name;
            this.mDeviceModel = String.Empty;
            // The device model and substation name come from the nearest matching parents of the
            // proxy's data; without such a parent they stay empty.
            DataDevice device = mFileProxy.Data.GetFirstParentByType<DataDevice>();
            if (device != null)
                this.mDeviceModel = device.Model;

            this.mSusbtation = String.Empty;
            DataSubStation substation = fileProxy.Data.GetFirstParentByType<DataSubStation>();
            if (substation != null)
                this.mSusbtation = substation.Name;

            this.FooterHeight = 30;
            this.HeaderHeight = 110;

        }

        /// <summary>
        /// Built from plain values: no proxy is kept and the substation name stays empty.
        /// </summary>
        public PrintableEventFileDocument(string fileName, string deviceModel, IDocumentEventsView view)
        {
            this.mView = view as DocumentEvents;
            this.mFileName = fileName;
            this.mDeviceModel = deviceModel;
            this.FooterHeight = 30;
            this.HeaderHeight = 110;
        }
        #endregion

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);

            mTreeView = new PrintableTreeView();
            mTreeView.ImageList = new ImageList();
            //selected
            PrintRange printSelected = PrinterSettings.PrintRange;

            foreach (TreeNodeAdv node in mView.TreeListViewAdv.Root.Children)
            {
                // Only a PrintRange of AllPages copies every node; any other range copies the
                // selected nodes and the branches leading to them.
                CreateNodes(mTreeView.Root, node, printSelected == PrintRange.AllPages ? true : false);
            }

            this.BodyComponent = mTreeView;
            // Takes off the extra line added by the previous print before adding it again. With
            // HeaderHeight 110 and a 16-unit font, each print starts at 110 and ends at 126
            // instead of growing by 16 every time.
            this.HeaderHeight -= mHeaderExtraHeight;
            mHeaderExtraHeight = 0;
            Size headerSize = new Size(100, this.HeaderHeight);
            if (Studio.Settings.Properties.Settings.Default.SettingsPrintIsSubstationEnable)
            {
                // One extra line gives room for the substation row in OnHeaderPrint. The extra
                // line is removed again at the start of the next print.
                mHeaderExtraHeight = this.mFontHeader.Height;
                headerSize = new Size(100, this.HeaderHeight + this.mFontHeader.Height);
            }
            this.HeaderHeight = headerSize.Height;

            // The header and footer panels are rebuilt on every print, after the heights are
            // final.
            CreateHeader(headerSize);
            CreateFooter(new Size(100, this.FooterHeight));

        }


        /// <summary>
        /// Copies one view node into a new printable node, visiting the children first so a parent
        /// knows whether anything below it is selected. It returns true when the node or a
        /// descendant is selected. The node is added under root when that holds or when printAll is
        /// set, so with printAll false the unselected branches are dropped.
        /// </summary>
        protected bool CreateNodes(PrintableTreeNode root, TreeNodeAdv evt, bool printAll)
        {
            PrintableTreeNode treeNode = new PrintableTreeNode();
            Boolean requirePrints = false;
            if (evt.Children.Count > 0)
            {
                foreach (TreeNodeAdv child in evt.Children)
                {
                    if (CreateNodes(treeNode, child, printAll))
                        requirePrints = true;
                }
            }

            if (!requirePrints)
                requirePrints = evt.IsSelected;

            if (requirePrints || printAll)
            {
                string text = string.Empty;
                BaseItem item = evt.Tag as BaseItem;

                if (item != null)
                {
                    // Nodes with child items print a summary line and use the image list's first
                    // entry. Only the first icon met is stored, so every such node shows that one
                    // image.
                    if (item.Childrens.Count > 0)
                    {
                        text = string.Format("{0}: {1}", item.Parameter, item.Value);

                        if (mTreeView.ImageList.Images.Count == 0 && item.Icon != null)
                            mTreeView.ImageList.Images.Add(item.Icon);
                        treeNode.ImageIndex = 0;
                    }
                    else
                        text = PrintNode(item, treeNode);

                    PrintableLabel nodeContent = new PrintableLabel();
                    nodeContent.Text = text;

                    treeNode.Content = nodeContent;

                }
                // A node whose Tag is not a BaseItem is still added, with no content.
                root.Nodes.Add(treeNode);
            }
            return requirePrints;
        }
        /// <summary>
        /// Adds one checkbox per character of ValuePresentation, labelled from IndexStrings in
        /// reverse order: with 8 strings, character 0 takes string 7 and character 7 takes string
        /// 0. A '0' character leaves the box clear; any other character ticks it.
        /// </summary>
        void CreateBitNodes(ISetting setting, PrintableTreeNode root)
        {
            if (setting.IndexStrings != null)
            {
                for (int i = 0; i < setting.ValuePresentation.Length; i++)
                {
                    PrintableCheckBox chckBox = new PrintableCheckBox();
                    chckBox.Text = setting.IndexStrings[setting.IndexStrings.Count - 1 - i];
                    chckBox.Checked = setting.ValuePresentation[i] == '0' ? false : true;
                    root.Nodes.Add(new PrintableTreeNode(chckBox));
                }
            }
        }

        protected void CreateHeader(Size size)
        {
            PrintablePanel panel = new PrintablePanel(size);
            // The panel calls OnHeaderPrint each time a header is drawn.
            panel.Print += OnHeaderPrint;

            this.HeaderComponent = panel;
        }

        private void OnHeaderPrint(object sender, PanelPrintEventArgs e)
        {
            // Running vertical offset for the text lines, which start at x 85, to the right of the
            // 80-unit logo.
            var height = 0;
            Studio.Settings.Properties.Settings user = Studio.Settings.Properties.Settings.Default;
            Image img = null;
            try
            {
                // A configured image path overrides the built-in logo.
                if (string.IsNullOrEmpty(user.SettingsPrintHeaderImagePath))
                {
                    img = Resources.fennoza;
                }
                else
                {
                    img = Image.FromFile(user.SettingsPrintHeaderImagePath);
                }
                if (img != null)
                {
                    // The image is scaled to an 80 by 80 thumbnail before it is drawn at the top
                    // left.
                    Bitmap logo = img.GetThumbnailImage(80, 80, null, System.IntPtr.Zero) as Bitmap;
                    if (logo != null)
                    {
                        logo.MakeTransparent();
                        Rectangle logoRect = new Rectangle(0, 0, 80, 80);
                        e.GraphicsProxy.Graphics.DrawImage(logo, logoRect);
                    }
                }


            }
            catch { }
            finally
            {
                if (img != null && img != Resources.fennoza)
                    img.Dispose();
            }

            using (StringFormat sf = new StringFormat())
            {
                sf.Alignment = StringAlignment.Far;
                sf.LineAlignment = StringAlignment.Center;
                var drawRect = new RectangleF(0, 0, e.Bound.Width, this.mFontHeader.Height);
                // When enabled, the page number is right-aligned on the first row while the report
                // title is drawn one title-height lower.
                if (user.SettingsPrintIsPageNumbersEnable)
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Page") + ": " + PageNumber.ToString(), this.mFontHeader, Brushes.Black, drawRect, sf);
                height += mFontTitle.Height;

                e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("EventsReport"), mFontHeader, Brushes.Black, 85, height);
                height += mFontHeader.Height;

                if (user.SettingsPrintIsSubstationEnable)
                {
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Substation") + ": " + mSusbtation, mFontHeader, Brushes.Black, 85, height);
                    height += mFontHeader.Height;
                }

                if (user.SettingsPrintIsDocumentFileNameEnable)
                {
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("File") + ": " + this.mFileName, mFontHeader, Brushes.Black, 85, height);
                    height += mFontHeader.Height;
                }

                // The last row holds the print date right-aligned and, when a model is known and
                // enabled, the model on the left.
                drawRect = new RectangleF(0, height, e.Bound.Width, this.mFontHeader.Height);
                // With an empty model, only the print date is printed, right-aligned.
                if (String.IsNullOrEmpty(mDeviceModel))
                {
                    if (user.SettingsPrintIsPrintDateEnable)
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("PrintedOn") + ": " + DateTime.Now.ToString(), this.mFontHeader, Brushes.Black, drawRect, sf);
                }
                else
                {
                    if (user.SettingsPrintIsPrintDateEnable)
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("PrintedOn") + ": " + DateTime.Now.ToString(), this.mFontHeader, Brushes.Black, drawRect, sf);
                    if (user.SettingsPrintIsModelNumberEnable)
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("DeviceModel") + ": " + this.mDeviceModel, mFontHeader, Brushes.Black, 85, height);
                }
            }

            if (user.SettingsPrintIsModelNumberEnable || user.SettingsPrintIsPageNumbersEnable)
                height += this.mFontHeader.Height;




            // Separator 5 units above the bottom of the header panel, whatever the number of lines
            // printed.
            e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray, new Point(0, e.Bound.Height - 5), new Point(e.Bound.Width, e.Bound.Height - 5));
        }

        protected void CreateFooter(Size size)
        {
            PrintablePanel panel = new PrintablePanel(size);
            panel.Print += OnFooterPrint;

            this.FooterComponent = panel;
        }

        private void OnFooterPrint(object sender, PanelPrintEventArgs e)
        {
            Studio.Settings.Properties.Settings user = Studio.Settings.Properties.Settings.Default;
            // The separator sits 2 units above one line of footer text, whose height is measured
            // with the report title string.
            int separateY = e.Bound.Height -  (int)e.GraphicsProxy.Graphics.MeasureString(LanguageResources.GetString("EventsReport"), this.mFontFooter).Height - 2;
            e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray, new Point(0, separateY), new Point(e.Bound.Width, separateY));


            using (StringFormat sf = new StringFormat())
            {
                // The alignment and the text come from the user's footer settings.
                sf.Alignment = user.SettingsPrintFooterTextAlign;
                sf.LineAlignment = StringAlignment.Center;
                var drawRect = new RectangleF(0, separateY + 2, e.Bound.Width, this.mFontFooter.Height);
                e.GraphicsProxy.Graphics.DrawString(user.SettingsPrintFooterDisplayText, this.mFontFooter, Brushes.Black, drawRect, sf);
            }


        }

        /// <summary>
        /// Default leaf text is "Parameter: Value"; an override can print leaves differently.
        /// </summary>
        protected virtual string PrintNode(BaseItem itm, PrintableTreeNode node)
        {
            return string.Format("{0}: {1}", itm.Parameter, itm.Value);
        }
    }
}
