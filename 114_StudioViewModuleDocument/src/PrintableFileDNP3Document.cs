/*
 * Builds a printed report of a DNP3 file view: the rows shown in the view's tree list become a
 * printable tree for the page body, and a header panel and a footer panel are drawn on each page.
 * The constructor reads the file name, and the device model and substation name, from the file
 * proxy's data hierarchy. OnBeginPrint runs at the start of every print job: it rebuilds the body
 * tree from the view, sets the header height and creates both panels. Which header rows, footer
 * text and alignment appear is read from the application print settings when each panel is drawn.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Collections;
using System.IO;
using System.Reflection;

using Melrovex.Print.Components;
using Melrovex.Print.Document;
using Melrovex.TreeListView;

using Studio.View.Module.Document;
using Studio.Data.Library;
using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using Studio.Data.Model.Configuration;

using Melrovex.Globalization;

namespace Studio.View.Module.Document
{
    public class PrintableFileDNP3Document : GenericPrintDocument
    {
        /// <summary>
        /// The as cast leaves this null for any IDocumentDNP3View that is not a DocumentDNP3.
        /// </summary>
        protected DocumentDNP3 mView;
        protected string mSusbtation = String.Empty;

        protected Font mFontTitle = new Font("Tahoma", 12, FontStyle.Regular);
        protected Font mFontHeader = new Font("Tahoma", 10, FontStyle.Regular);
        protected Font mFontFooter = new Font("Tahoma", 6, FontStyle.Regular);

        protected string mDeviceModel;
        protected string mFileName;
        protected IFileProxy mFileProxy;
        /// <summary>
        /// Holds the header height set in the constructor, so each print job starts from the same
        /// value.
        /// </summary>
        private int mBaseHeaderHeight;

        // Constructor
        // -----------

        public PrintableFileDNP3Document(IFileProxy fileProxy, IDocumentDNP3View view)
        {
            mFileProxy = fileProxy;
            mView = view as DocumentDNP3;

            mFileName = mFileProxy.Name;

            // Walks up the parent chain to the first DataDevice; if there is none, mDeviceModel
            // stays null and the header treats it as having no model.
            DataDevice device = mFileProxy.Data.GetFirstParentByType<DataDevice>();
            if (device != null)
                mDeviceModel = device.Model;

            mSusbtation = String.Empty;
            DataSubStation susbtation = fileProxy.Data.GetFirstParentByType<DataSubStation>();
            if (susbtation != null)
                mSusbtation = susbtation.Name;

            // These are the default heights. OnBeginPrint sets HeaderHeight from the default on
            // each print, so printing the same document again does not grow it.
            FooterHeight = 30;
            HeaderHeight = 110;
            mBaseHeaderHeight = HeaderHeight;
        }


        // PrintableDocument
        // ------------------

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);

            // create tree components
            PrintableTreeView tree = new PrintableTreeView();
            // The tree uses the view's small image list, so each copied ImageIndex shows the same
            // icon as on screen.
            tree.ImageList = mView.TreeListView.SmallImageList;

            // Passes whether the user chose to print all pages; the view decides which rows that
            // returns.
            ICollection<TreeListNode> viewCollection = mView.GetDataForPrint(PrinterSettings.PrintRange == PrintRange.AllPages);
            CreateNodes(tree.Root, viewCollection);

            // set tree as body
            BodyComponent = tree;

            // create header
            Size size = new Size(100, mBaseHeaderHeight);
            // With the substation row enabled, the header grows by one header-font line, for
            // example 110 plus the font height, because OnHeaderPrint then draws an extra text
            // row.
            if (Studio.Settings.Properties.Settings.Default.SettingsPrintIsSubstationEnable)
                size = new Size(100, mBaseHeaderHeight + mFontHeader.Height);

            HeaderHeight = size.Height;
            CreateHeader(size);

            // create footer
            size = new Size(100, FooterHeight);
            CreateFooter(size);
        }

        /// <summary>
        /// Rebuilds the hierarchy from a flat, level-tagged list, with the top of the stack as the
        /// current parent. For levels A0, B1, C1, D2, E0: A goes under root; B pushes A and goes
        /// under A; C goes under A; D pushes C and goes under C; E pops twice and goes under root.
        /// The list must start at level 0 and go down at most one level per row, because only one
        /// parent is pushed per step.
        /// </summary>
        private void CreateNodes(PrintableTreeNode root, ICollection<TreeListNode> viewCollection)
        {
            int lastLevel = 0;
            Stack<PrintableTreeNode> nodeStack = new Stack<PrintableTreeNode>();
            PrintableTreeNode lastNode = null;

            nodeStack.Push(root);

            foreach (TreeListNode node in viewCollection)
            {
                PrintableTreeNode newNode = GetPrintableTreeNode(node);

                if (node.Level == lastLevel)
                {
                    lastNode = newNode;
                }
                else if (node.Level > lastLevel)
                {
                    // The previous row becomes the parent of the deeper rows that follow.
                    nodeStack.Push(lastNode);
                    lastNode = newNode;

                    lastLevel = node.Level;
                }
                else // (node.Level < lastLevel)
                {
                    // Pops one parent for each level climbed, back to the parent of the new row's
                    // level.
                    for (int i = 0; i < lastLevel - node.Level; i++)
                        nodeStack.Pop();

                    lastNode = newNode;
                    lastLevel = node.Level;
                }

                // After the level change is handled, the top of the stack is always the new row's
                // parent.
                nodeStack.Peek().Nodes.Add(newNode);
            }
        }

        private PrintableTreeNode GetPrintableTreeNode(TreeListNode treeListNode)
        {
            PrintableTreeNode node = new PrintableTreeNode()
            {
                ImageIndex = treeListNode.ImageIndex
            };

            string text = string.Empty;
            // Only the first column's text is printed; the other subitems of the row are left out.
            text = string.Format("{0}", treeListNode.SubItems[0].Text);

            PrintableLabel label = new PrintableLabel();
            label.Font = treeListNode.Font;
            label.Text = text;

            node.Content = label;

            // Rows drawn in the system gray text color in the view also print in gray.
            if(treeListNode.ForeColor == SystemColors.GrayText)
            {
                label.TextColor = Color.Gray;
            }

            return node;
        }

        private void CreateBitNodes(ISetting setting, PrintableTreeNode root)
        {
            if (setting.IndexStrings != null)
            {
                for (int index = 0; index < setting.ValuePresentation.Length; index++)
                {
                    PrintableCheckBox checkBox = new PrintableCheckBox();
                    checkBox.Text = setting.IndexStrings[setting.IndexStrings.Count - 1 - index];
                    checkBox.Checked = (setting.ValuePresentation[index] == '0' ? false : true);

                    root.Nodes.Add(new PrintableTreeNode(checkBox));
                }
            }
        }


        protected void CreateHeader(Size size)
        {
            PrintablePanel panel = new PrintablePanel(size);
            panel.Print += OnHeaderPrint;

            HeaderComponent = panel;
        }

        /// <summary>
        /// Draws the header in layers: an 80 by 80 logo at the top left, a text column at x = 85
        /// that moves down one header-font line per enabled row, right-aligned page number and
        /// print date, and a gray rule near the bottom.
        /// </summary>
        private void OnHeaderPrint(System.Object sender, PanelPrintEventArgs e)
        {
            int top = 0;
            Studio.Settings.Properties.Settings settings = Studio.Settings.Properties.Settings.Default;
            Image image = null;

            try
            {
                // Uses the built-in resource image when no header image path is set or the file is
                // missing.
                if (String.IsNullOrEmpty(settings.SettingsPrintHeaderImagePath) || !File.Exists(settings.SettingsPrintHeaderImagePath))
                {
                    image = Properties.Resources.fennoza;
                }
                else
                {
                    image = Image.FromFile(settings.SettingsPrintHeaderImagePath);
                }
                if (image != null)
                {
                    // The thumbnail is forced to 80 by 80, so images that are not square are
                    // stretched.
                    Bitmap bitmap = image.GetThumbnailImage(80, 80, null, System.IntPtr.Zero) as Bitmap;
                    if (bitmap != null)
                    {
                        bitmap.MakeTransparent();
                        Rectangle bounds = new Rectangle(0, 0, 80, 80);

                        e.GraphicsProxy.Graphics.DrawImage(bitmap, bounds);
                    }
                }
            }
            catch
            {
            }
            finally
            {
                // Only disposes an image that is not the built-in resource; any error loading or
                // drawing the logo was swallowed above, so the header text still prints.
                if (image != null && image != Properties.Resources.fennoza)
                {
                    image.Dispose();
                }
            }

            using (StringFormat format = new StringFormat())
            {
                format.Alignment = StringAlignment.Far;
                format.LineAlignment = StringAlignment.Center;

                // The first row spans the full width, and with Far alignment the page number sits
                // at its right edge, beside the title.
                RectangleF layout = new RectangleF(0, 0, e.Bound.Width, mFontHeader.Height);

                if (settings.SettingsPrintIsPageNumbersEnable)
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Page") + ": " + PageNumber.ToString(), mFontHeader, Brushes.Black, layout, format);
                #region DNP3 version
                e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("DNP3FileReport"), mFontHeader, Brushes.Black, 85, top);
                top += mFontHeader.Height;

                if (settings.SettingsPrintIsSubstationEnable)
                {
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Substation") + ": " + mSusbtation, mFontHeader, Brushes.Black, 85, top);
                    top += mFontHeader.Height;
                }

                if (settings.SettingsPrintIsDocumentFileNameEnable)
                {
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("File") + ": " + mFileName, mFontHeader, Brushes.Black, 85, top);
                    top += mFontHeader.Height;
                }

                // This row starts below the title and any enabled substation and file rows.
                layout = new RectangleF(0, top, e.Bound.Width, mFontHeader.Height);
                // When there is a device model, the print date goes right-aligned on this row and
                // the model goes at the left text column. When there is no model, only the print
                // date is drawn, right-aligned.
                if (String.IsNullOrEmpty(mDeviceModel))
                {
                    if (settings.SettingsPrintIsPrintDateEnable)
                    {
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("PrintedOn") + ": " + DateTime.Now.ToString(), mFontHeader, Brushes.Black, layout, format);
                    }
                }
                else
                {
                    if (settings.SettingsPrintIsPrintDateEnable)
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("PrintedOn") + ": " + DateTime.Now.ToString(), mFontHeader, Brushes.Black, layout, format);

                    if (settings.SettingsPrintIsModelNumberEnable)
                    {
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("DeviceModel") + ": " + mDeviceModel, mFontHeader, Brushes.Black, 85, top);
                    }
                }
            }

            if (settings.SettingsPrintIsModelNumberEnable || settings.SettingsPrintIsPageNumbersEnable)
            {
                top += mFontHeader.Height;
            }

            // The rule is drawn 5 units above the panel's bottom, whatever the number of rows
            // drawn.
            e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray,
            new Point(0, e.Bound.Height - 5),
            new Point(e.Bound.Width, e.Bound.Height - 5));
            #endregion
        }

        protected void CreateFooter(Size size)
        {
            PrintablePanel panel = new PrintablePanel(size);
            panel.Print += OnFooterPrint;

            FooterComponent = panel;
        }

        private void OnFooterPrint(System.Object sender, PanelPrintEventArgs e)
        {
            Studio.Settings.Properties.Settings settings = Studio.Settings.Properties.Settings.Default;

            // Measures the title string in the footer font only to get a line height. With a
            // 30-unit footer and a measured height of 10, the rule is drawn at 18 and the text row
            // starts at 20.
            int top = e.Bound.Height - (int)(e.GraphicsProxy.Graphics.MeasureString(LanguageResources.GetString("DNP3FileReport"), mFontFooter).Height) - 2;

            e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray,
                                              new Point(0, top),
                                              new Point(e.Bound.Width, top));

            using (StringFormat format = new StringFormat())
            {
                // The horizontal position of the footer text comes from the settings, so it can be
                // left, centre or right.
                format.Alignment = settings.SettingsPrintFooterTextAlign;
                format.LineAlignment = StringAlignment.Center;

                RectangleF layout = new RectangleF(0, top + 2, e.Bound.Width, mFontFooter.Height);

                e.GraphicsProxy.Graphics.DrawString(settings.SettingsPrintFooterDisplayText, mFontFooter, Brushes.Black, layout, format);
            }
        }


        /// <summary>
        /// Gives a tab-separated line of the trimmed name and value, for example " Addr " and " 5 "
        /// give "Addr\t5"; subclasses can override it to change the format.
        /// </summary>
        protected virtual string PrintNode(ACourierDNPSetting setting, PrintableTreeNode node)
        {
            #region DNP3 version
            return String.Format("{0}\t{1}", setting.Name.Trim(), setting.Value.Trim());
            #endregion
        }
    }
}
