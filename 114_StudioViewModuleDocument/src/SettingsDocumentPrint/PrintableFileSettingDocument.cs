/*
 * Builds a print document that lays out a settings file as a tree, with a custom header and footer
 * on each page. The constructor reads the file name, protocol type and the nearest device model
 * and substation name from the file proxy's data ancestors, and fixes the base header and footer
 * heights. OnBeginPrint walks the source tree into a PrintableTreeView body, printing every node
 * or only the selected branches depending on the print range. It then sizes the header and
 * attaches header and footer panels whose Print handlers read Settings.Default each time they
 * draw. For Modbus binary settings, CreateNodes first adds bit checkbox children, and PrintNode
 * checks those children to decide whether the raw value text is printed.
 */
using Melrovex.Print.Components;
using Melrovex.Print.Document;
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Controls;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Text;
using System.Windows.Forms;
using Melrovex.TLV.Tree;
using System.IO;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.SettingsDocumentPrint
{
    using Settings = Studio.Settings.Properties.Settings;

    /// <summary>
    /// Printable Document for Settings
    /// </summary>
    public class PrintableFileSettingDocument : GenericPrintDocument
    {
        /// <summary>
        /// Contains Substation Name
        /// </summary>
        private string mSusbtation = string.Empty;

        /// <summary>
        /// For finding out the Image and Node Icon
        /// </summary>
        private ImageList mDataImageList;

        /// <summary>
        /// Fonts for Header and Footer components
        /// </summary>
        private Font mFontTitle = new Font("Tahoma", 12, FontStyle.Regular);
        private Font mFontHeader = new Font("Tahoma", 10, FontStyle.Regular);
        private Font mFontFooter = new Font("Tahoma", 6, FontStyle.Regular);

        /// <summary>
        /// Source tree whose direct children become the top-level printed nodes; the root itself is
        /// never printed, and OnBeginPrint reads its Children, so it must be set before printing
        /// starts.
        /// </summary>
        private TreeNodeAdv mRootItem = null;
        private string mDeviceModel = null;
        private string mFileName = null;
        /// <summary>
        /// Only ProtocolTypeEnum.Modbus lets binary settings expand into bit checkbox nodes in
        /// CreateNodes.
        /// </summary>
        private ProtocolTypeEnum mProtocolType;
        /// <summary>
        /// Holds the constructor's header height so each OnBeginPrint adds the substation line to
        /// the base value, not to a height already grown by an earlier print; with the substation
        /// enabled the header becomes 110 plus one header-font height on every run.
        /// </summary>
        private int mBaseHeaderHeight;

        public PrintableFileSettingDocument(IFileProxy fileProxy, ImageList dataImageList, TreeNodeAdv rootItem)
        {
            mDataImageList = dataImageList;
            mRootItem = rootItem;
            mFileName = fileProxy.Name;
            mDeviceModel = string.Empty;

            // A missing DataDevice ancestor leaves the model as an empty string, which the header
            // handler treats as "print only the date on that line".
            DataDevice device = fileProxy.Data.GetFirstParentByType<DataDevice>();
            if (device != null)
            {
                mDeviceModel = device.Model;
            }

            mSusbtation = string.Empty;

            // A missing substation ancestor leaves the name empty, so the header still prints the
            // "Substation:" label with nothing after it when that option is on.
            DataSubStation subStation = fileProxy.Data.GetFirstParentByType<DataSubStation>();
            if (subStation != null)
            {
                mSusbtation = subStation.Name;
            }

            mProtocolType = (ProtocolTypeEnum)fileProxy.ProtocolType;

            this.FooterHeight = 30;

            // Default print header height of 110, so that it can accommodate Page Numbers, Date, Model Number and Image
            this.HeaderHeight = 110;
            mBaseHeaderHeight = this.HeaderHeight;
        }

        /// <summary>
        /// Initial Call Back to Print
        /// </summary>
        /// <param name="e"></param>
        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);

            // create detail component
            PrintableTreeView tree = new PrintableTreeView();
            tree.ImageList = mDataImageList;

            // AllPages prints the whole tree; any other range prints only selected nodes, their
            // ancestors and every node under a selected node.
            PrintRange printRange = PrinterSettings.PrintRange;

            //Creating Nodes 
            foreach (TreeNodeAdv itm in mRootItem.Children)
            {
                CreateNodes(tree.Root, itm, printRange == PrintRange.AllPages);
            }

            // The body tree is rebuilt on every print start, so selection changes between prints
            // are picked up.
            base.BodyComponent = tree;

            // create header component
            Size size = new Size(100, mBaseHeaderHeight);
            // The substation line is the only optional header line that enlarges the header; the
            // other optional lines must fit inside the 110 base.
            if (Settings.Default.SettingsPrintIsSubstationEnable)
            {
                //Updating Header Height dynamically if substation included for printing.
                size = new Size(100, mBaseHeaderHeight + mFontHeader.Height);
            }

            // HeaderHeight and the header panel size are kept equal so the panel fills exactly the
            // reserved space.
            this.HeaderHeight = size.Height;

            CreateHeader(size);

            // create footer component
            size = new Size(100, this.FooterHeight);
            CreateFooter(size);
        }

        /// <summary>
        /// Creating Nodes
        /// </summary>
        /// <param name="root"></param>
        /// <param name="evt"></param>
        /// <returns></returns>
        protected bool CreateNodes(PrintableTreeNode root, TreeNodeAdv evt, bool printAll)
        {
            // The printable node is created before the recursion so children can attach to it; if
            // neither this node nor a descendant qualifies, it is simply dropped.
            PrintableTreeNode lNode = new PrintableTreeNode();

            bool isChildselected = false;

            if (evt.Children.Count > 0)
            {
                // add child items
                for (int i = 0; i < evt.Children.Count; ++i)
                {
                    TreeNodeAdv itm = evt.Children[i];
                    // A selected node passes true as printAll to its children, so its whole
                    // subtree prints even though none of it is selected.
                    if (CreateNodes(lNode, itm, evt.IsSelected ? true : printAll) == true)
                    {
                        isChildselected = true;
                    }
                }
            }

            // The returned flag ends up true when this node or any descendant is selected, which
            // is how ancestors of a selected node get printed too.
            if (!isChildselected)
            {
                isChildselected = evt.IsSelected;
            }

            //Printing Selected nodes Or All nodes under Selected Parent.
            if (isChildselected || printAll)
            {
                string nodeText = string.Empty;

                SettingsDocumentBaseItem tag = evt.Tag as SettingsDocumentBaseItem;
                if (tag != null)
                {
                    if (tag is SettingsDocumentGroupItem)
                    {
                        nodeText = string.Format(" {0}\t{1}", tag.Name, tag.UserNote);
                        if (mDataImageList != null)
                        {
                            // Expanded groups use the LevelUp icon; collapsed groups use their own
                            // icon, or LevelDown when IconIdx is -1; each index is set only when
                            // the image list is large enough to hold it.
                            if (evt.IsExpanded == true)
                            {
                                if (mDataImageList.Images.Count > (int)DeviceIconIndex.LevelUp)
                                {
                                    lNode.ImageIndex = (int)DeviceIconIndex.LevelUp;
                                }
                            }
                            else
                            {
                                int iconIndex = tag.IconIdx;

                                if (iconIndex == -1)
                                {
                                    if (mDataImageList.Images.Count > (int)DeviceIconIndex.LevelDown)
                                    {
                                        lNode.ImageIndex = (int)DeviceIconIndex.LevelDown;
                                    }
                                }
                                else
                                {
                                    if (mDataImageList.Images.Count > iconIndex)
                                    {
                                        lNode.ImageIndex = iconIndex;
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        ISetting setting = tag.Tag as ISetting;

                        // Bit nodes must be built before PrintNode runs, because PrintNode decides
                        // the text by looking at these child checkboxes.
                        if (setting != null && IsBinarySetting(setting) && mProtocolType == ProtocolTypeEnum.Modbus)
                        {
                            CreateBitNodes(setting, lNode);
                        }

                        nodeText = PrintNode(tag, setting, lNode);
                        if (mDataImageList != null)
                        {
                            if (tag.IconIdx >= 0 && tag.IconIdx < mDataImageList.Images.Count)
                            {
                                lNode.ImageIndex = tag.IconIdx;
                            }
                        }
                    }

                    // The label is only set when the tag is a SettingsDocumentBaseItem; other tags
                    // still add a node, but it has no content.
                    PrintableLabel lLabel = new PrintableLabel();
                    lLabel.Text = nodeText;
                    lNode.Content = lLabel;
                }

                root.Nodes.Add(lNode);
            }
            return isChildselected;
        }

        /// <summary>
        /// Creating Bit wise Nodes
        /// </summary>
        /// <param name="setting"></param>
        /// <param name="root"></param>
        private void CreateBitNodes(ISetting setting, PrintableTreeNode root)
        {
            // With no IndexStrings, no bit nodes are added and the setting prints as plain text.
            if (setting.IndexStrings != null)
            {
                StringBuilder lBinaryStr = new StringBuilder();
                // MinValue's binary form is trimmed from the left or zero-padded on the left to
                // the length of ValuePresentation, so both strings line up index by index; for
                // example "101" becomes "00101" for length 5 and "01" for length 2.
                lBinaryStr.Append(Conversions.IntToBinary(setting.MinValue));
                if (lBinaryStr.Length > setting.ValuePresentation.Length)
                {
                    lBinaryStr.Remove(0, (lBinaryStr.Length - setting.ValuePresentation.Length));
                }
                else
                {
                    lBinaryStr.Insert(0, "0", (setting.ValuePresentation.Length - lBinaryStr.Length));
                }

                // Walks from the last character to the first, so the rightmost character of
                // ValuePresentation produces the first checkbox.
                for (int lIndex = setting.ValuePresentation.Length -1; lIndex >= 0 ; lIndex--)
                {
                    // add checkbox item
                    PrintableCheckBox lCheckBox = new PrintableCheckBox();
                    // Index lIndex maps to IndexStrings[Count - 1 - lIndex]; with length 4, index
                    // 3 takes IndexStrings[0] and index 0 takes IndexStrings[3]. A count mismatch
                    // puts a fixed error text on the checkbox.
                    if (setting.IndexStrings.Count == setting.ValuePresentation.Length)
                    {
                        lCheckBox.Text = setting.IndexStrings[setting.IndexStrings.Count - 1 - lIndex];
                    }
                    else
                    {
                        lCheckBox.Text = "Database Access Error";
                    }
                    // Any character other than '0' in ValuePresentation counts as checked.
                    lCheckBox.Checked = !(setting.ValuePresentation[lIndex] == '0');

                    // The padded MinValue string acts as a mask: only positions holding '1' get a
                    // printed checkbox.
                    if (lBinaryStr[lIndex].Equals('1'))
                    { 
                        root.Nodes.Add(new PrintableTreeNode(lCheckBox));
                    }
                }
            }
        }

        /// <summary>
        /// Creats Header Component
        /// </summary>
        /// <param name="size"></param>
        protected void CreateHeader(Size size)
        {
            // create printable panel
            PrintablePanel header = new PrintablePanel(size);
            header.Print += OnHeaderPrint;
            this.HeaderComponent = header;
        }

        /// <summary>
        /// Call Back for Printing Header Component
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnHeaderPrint(object sender, PanelPrintEventArgs e)
        {
            //Custom Height for Text Display
            int textHeight = 0;


            // Settings are read on every header draw, so each page reflects the current print
            // options.
            Settings lSettings = Settings.Default;

            Image documentImage = null;


            try
            {
                //Loading the Msicom Image if Image path is null or invald.
                if (string.IsNullOrEmpty(lSettings.SettingsPrintHeaderImagePath) || !File.Exists(lSettings.SettingsPrintHeaderImagePath))
                {
                    documentImage = Properties.Resources.fennoza;
                }
                else
                {
                    documentImage = Image.FromFile(lSettings.SettingsPrintHeaderImagePath);
                }

                if (documentImage != null)
                {
                    // The image is scaled to an 80x80 thumbnail at the panel's top-left corner;
                    // header text is drawn from x = 85, just to the right of it.
                    Bitmap resultImage = documentImage.GetThumbnailImage(80, 80, null, IntPtr.Zero) as Bitmap;
                    if (resultImage != null)
                    {
                        resultImage.MakeTransparent();
                        Rectangle normalizedRect = new Rectangle(0, 0, 80, 80);
                        e.GraphicsProxy.Graphics.DrawImage(resultImage, normalizedRect);
                    }
                }
            }
            catch { }
            finally
            {
                // Only an image loaded from a file is disposed here; the resource image is left
                // alone.
                if (documentImage != null && documentImage != Properties.Resources.fennoza)
                    documentImage.Dispose();
            }


            using (StringFormat lStringFormat = new StringFormat())
            {
                lStringFormat.Alignment = StringAlignment.Far;
                lStringFormat.LineAlignment = StringAlignment.Center;

                // draw page number
                RectangleF lRect = new RectangleF(0, 0, e.Bound.Width, mFontHeader.Height);

                if (lSettings.SettingsPrintIsPageNumbersEnable)
                {
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Page") + ": " + this.PageNumber.ToString(),
                        mFontHeader, Brushes.Black, lRect, lStringFormat);
                }

                // Left-side text starts one title-font height down, below the page-number line.
                textHeight += mFontTitle.Height;
                e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("SettingsFileReport"),
                    mFontHeader, Brushes.Black, 85, textHeight);

                textHeight += mFontHeader.Height;

                if (lSettings.SettingsPrintIsSubstationEnable)
                {
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("Substation") + ": " + mSusbtation,
                        mFontHeader, Brushes.Black, 85, textHeight);

                    textHeight += mFontHeader.Height;
                }

                if (lSettings.SettingsPrintIsDocumentFileNameEnable)
                {
                    e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("File") + ": " + mFileName,
                        mFontHeader, Brushes.Black, 85, textHeight);

                    textHeight += mFontHeader.Height;
                }

                // The date line sits at the current text offset, which depends on how many of the
                // substation and file lines were drawn.
                lRect = new RectangleF(0, textHeight, e.Bound.Width, mFontHeader.Height);

                // With an empty model, only the print date is printed, right-aligned.
                if (string.IsNullOrEmpty(mDeviceModel) == true)
                {
                    if (lSettings.SettingsPrintIsPrintDateEnable)
                    {
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("PrintedOn") + ": " + DateTime.Now.ToString(),
                            mFontHeader, Brushes.Black, lRect, lStringFormat);
                    }
                }
                else
                {
                    // With a model present, the date is right-aligned and the model is drawn left
                    // at x = 85 on the same line.
                    if (lSettings.SettingsPrintIsPrintDateEnable)
                    {
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("PrintedOn") + ": " + DateTime.Now.ToString(),
                            mFontHeader, Brushes.Black, lRect, lStringFormat);
                    }

                    if (lSettings.SettingsPrintIsModelNumberEnable)
                    {
                        e.GraphicsProxy.Graphics.DrawString(LanguageResources.GetString("DeviceModel") + ": " + mDeviceModel,
                            mFontHeader, Brushes.Black, 85, textHeight);
                    }
                }
            }

            if (lSettings.SettingsPrintIsModelNumberEnable || lSettings.SettingsPrintIsPageNumbersEnable)
            {
                textHeight += mFontHeader.Height;
            }

            // draw line at last
            e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray,
                new Point(0, e.Bound.Height - 5), new Point(e.Bound.Width, e.Bound.Height - 5));
        }

        /// <summary>
        /// Creating Footer Componet
        /// </summary>
        /// <param name="size"></param>
        protected void CreateFooter(Size size)
        {
            // create printable panel
            PrintablePanel footer = new PrintablePanel(size);
            footer.Print += OnFooterPrint;
            this.FooterComponent = footer;
        }

        /// <summary>
        /// Call back for Footer Printing
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnFooterPrint(object sender, PanelPrintEventArgs e)
        {
            Settings lSettings = Settings.Default;
            // The line sits just above the footer text: panel height minus the measured text
            // height minus 2; for a 30-high panel and text 10 high, the line is at 18 and the text
            // box starts at 20.
            int lLineHeight = e.Bound.Height - 2 - (int)e.GraphicsProxy.Graphics.MeasureString(lSettings.SettingsPrintFooterDisplayText, mFontFooter).Height;

            // draw line at the upper
            e.GraphicsProxy.Graphics.DrawLine(Pens.LightGray,
                new Point(0, lLineHeight), new Point(e.Bound.Width, lLineHeight));
            

            using (StringFormat lStringFormat = new StringFormat())
            {
                // Horizontal alignment of the footer text comes from the user setting; vertical
                // alignment is always centred.
                lStringFormat.Alignment = lSettings.SettingsPrintFooterTextAlign;
                lStringFormat.LineAlignment = StringAlignment.Center;

                // draw footer text
                RectangleF lRect = new RectangleF(0,
                    lLineHeight + 2,
                    e.Bound.Width, mFontFooter.Height);

                e.GraphicsProxy.Graphics.DrawString(lSettings.SettingsPrintFooterDisplayText, mFontFooter, Brushes.Black, lRect, lStringFormat);
            }
        }
        #region Virtual Methods

        /// <summary>
        /// Updaing Text to Print
        /// </summary>
        /// <param name="itm"> Node to print</param>
        /// <param name="setting">Setting file associated with Node</param>
        /// <param name="node">node associated</param>
        /// <returns></returns>
        protected virtual string PrintNode(SettingsDocumentBaseItem itm, ISetting setting, PrintableTreeNode node)
        {
            // The cast expects every child of node to be a checkbox node from CreateBitNodes; if
            // the item's Value contains any checkbox text, the value is left out because the
            // checkboxes already show it.
            foreach(PrintableTreeNode lNode in node.Nodes)
            {
                string checkedText = ((PrintableCheckBox)lNode.Content).Text;
                if (itm.Value.Contains(checkedText))
                {
                    return string.Format("{0}: {1}:\t{2}", itm.Address, itm.Name.Trim(), itm.UserNote);
                }
            }

            // Otherwise the line reads address, trimmed name, trimmed value and note, with the
            // last three separated by tabs.
            return string.Format("{0}: {1}:\t{2}\t{3}", itm.Address, itm.Name.Trim(), itm.Value.Trim(), itm.UserNote);
        }

        /// <summary>
        /// Six data types count as binary here; only these, under Modbus, are expanded into bit
        /// checkboxes.
        /// </summary>
        public virtual bool IsBinarySetting(ISetting setting)
        {
            return setting.Type == ISetting.tagDataType.Bit
                || setting.Type == ISetting.tagDataType.BitEnum
                || setting.Type == ISetting.tagDataType.TimeBit
                || setting.Type == ISetting.tagDataType.TimeBitEnum
                || setting.Type == ISetting.tagDataType.BitField
                || setting.Type == ISetting.tagDataType.BitFieldEnum;
        }

        #endregion
        
    }
}
