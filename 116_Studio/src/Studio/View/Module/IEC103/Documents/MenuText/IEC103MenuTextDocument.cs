/*
 * Provides the editor view for a menu text file of an IEC 103 device. The view adds a numeric
 * text-version box, a regional-language drop-down, and three tree columns: address, reference text
 * and an editable regional text. The presenter is created through CreatePresenter, and the toolbar
 * handlers pass user edits to it. The presenter pushes values back through SetTextVersion and
 * SetLanguageCode. OnSetFileProxy builds the menu text file descriptor from the opened file's path
 * and its parent device before the base class handles the proxy. ChangeLanguage relabels the
 * controls and swaps the drop-down items for localized names, keeping each item's index equal to
 * its language code.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using IEC103DotNetDriver.File.Iec103;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.MsgBox;
using Studio.View.Module.Document.MenuTextDocument;
using Studio.View.Module.Document.MenuTextDocument.Controls;
using Studio.View.Module.Document.MenuTextDocument.Model;
using Studio.View.Module.IEC103.Documents.MenuText.Model;
using Studio.View.Library;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using IEC103MTEFile=IEC103DotNetDriver.File.Iec103.Iec103MTEFile;

namespace Studio.View.Module.IEC103.Documents.MenuText
{
    public class IEC103MenuTextDocument : AbstractMenuTextDocument, IIEC103MenuTextDocumentView
    {
        #region CALL Declarations

        /// <summary>
        /// Toolbar items and tree parts are built in the AddToolStripControls, AddColumns and
        /// AddNodeControls overrides rather than in InitializeComponent, so they stay null until
        /// those overrides run.
        /// </summary>
        private ToolStripSeparator toolStripSeparator;
        private ToolStripLabel textVersionLabel;
        private ToolStripTextBox textVersionValue;
        private ToolStripLabel regionalLanguageLabel;
        private ToolStripComboBox regionalLanguageValue;
        private TreeColumn addressColumn;
        private TreeColumn referenceLanguageColumn;
        private TreeColumn regionalLanguageColumn;
        private NodeTextBox addressNodeControl;
        private NodeTextBox referenceLanguageNodeControl;
        private NodeTextBox regionalLanguageNodeControl;

        #endregion

        #region Fields

        /// <summary>
        /// Snapshot of the text-version box taken on every key press, so the TextChanged handler
        /// can restore it when an edit leaves the box empty.
        /// </summary>
        private string oldTextVersionValue;
        /// <summary>
        /// Disposed in Dispose when not null.
        /// </summary>
        private IContainer components;
        private TreeColumn treeColumn1;
        private TreeColumn treeColumn3;

        #endregion

        #region Constructors & Destructor

        /// <summary>
        /// The model passed to the base constructor pairs with the presenter from CreatePresenter.
        /// The handlers here cast Presenter to that presenter type and do nothing when the cast
        /// fails.
        /// </summary>
        public IEC103MenuTextDocument() : base(new IEC103MenuTextDocumentModel())
        {
            InitializeComponent();
        }

        #endregion

        #region Protected methods

        protected override Studio.View.Module.Document.MenuTextDocument.MenuTextDocumentPresenter CreatePresenter()
        {
            return new IEC103MenuTextDocumentPresenter(this);
        }

        /// <summary>
        /// The combo box starts with the raw enum names in value order, so item index i matches
        /// language code i. ChangeLanguage later replaces each item in place, keeping that mapping.
        /// DropDownList limits the user to the listed entries. MaxLength 3 on the version box
        /// matches the 1 to 255 range enforced on key press.
        /// </summary>
        protected override void AddToolStripControls(ToolStripItemCollection toolStripItemCollection)
        {
            toolStripSeparator = new ToolStripSeparator();
            toolStripSeparator.Name = "toolStripSeparator";
            toolStripSeparator.Size = new Size(6, 25);
            textVersionLabel = new ToolStripLabel();
            textVersionLabel.Name = "textVersionLabel";
            textVersionLabel.Size = new Size(73, 22);
            textVersionValue = new ToolStripTextBox();
            textVersionValue.Name = "textVersionValue";
            textVersionValue.Size = new Size(50, 25);
            textVersionValue.MaxLength = 3;
            textVersionValue.KeyPress += OnTextVersionValueKeyPress;
            textVersionValue.TextChanged += OnTextVersionValueTextChanged;
            regionalLanguageLabel = new ToolStripLabel();
            regionalLanguageLabel.Name = "regionalLanguageLabel";
            regionalLanguageLabel.Size = new Size(108, 22);
            regionalLanguageValue = new ToolStripComboBox();
            regionalLanguageValue.Name = "regionalLanguageValue";
            regionalLanguageValue.Size = new Size(121, 25);
            regionalLanguageValue.DropDownStyle = ComboBoxStyle.DropDownList;
            regionalLanguageValue.Items.AddRange(Enum.GetNames(typeof (Iec103MTELanguageCode)));
            regionalLanguageValue.SelectedIndexChanged += OnRegionalLanguageValueSelectedIndexChanged;
            toolStripItemCollection.Add(toolStripSeparator);
            toolStripItemCollection.Add(textVersionLabel);
            toolStripItemCollection.Add(textVersionValue);
            toolStripItemCollection.Add(regionalLanguageLabel);
            toolStripItemCollection.Add(regionalLanguageValue);
        }

        /// <summary>
        /// All three columns share the base sort handler. The node controls in AddNodeControls
        /// attach to these fields, so this must run before AddNodeControls sets ParentColumn.
        /// </summary>
        protected override void AddColumns(Collection<TreeColumn> columns)
        {
            addressColumn = new TreeColumn();
            addressColumn.Width = 150;
            addressColumn.Sortable = true;
            addressColumn.SortOrderChanged += OnColumnSortOrderChanged;
            referenceLanguageColumn = new TreeColumn();
            referenceLanguageColumn.Width = 250;
            referenceLanguageColumn.Sortable = true;
            referenceLanguageColumn.SortOrderChanged += OnColumnSortOrderChanged;
            regionalLanguageColumn = new TreeColumn();
            regionalLanguageColumn.Width = 250;
            regionalLanguageColumn.Sortable = true;
            regionalLanguageColumn.SortOrderChanged += OnColumnSortOrderChanged;
            columns.Add(addressColumn);
            columns.Add(referenceLanguageColumn);
            columns.Add(regionalLanguageColumn);
        }

        /// <summary>
        /// Each control reads the named property from the node's item: Address, Name or Value. Only
        /// the regional-language column is editable, and it uses MenuTextNodeTextBox instead of a
        /// plain text box.
        /// </summary>
        protected override void AddNodeControls(Collection<NodeControl> controls)
        {
            addressNodeControl = new NodeTextBox();
            addressNodeControl.DataPropertyName = "Address";
            addressNodeControl.IncrementalSearchEnabled = true;
            addressNodeControl.ParentColumn = addressColumn;
            addressNodeControl.EditEnabled = false;
            referenceLanguageNodeControl = new NodeTextBox();
            referenceLanguageNodeControl.DataPropertyName = "Name";
            referenceLanguageNodeControl.IncrementalSearchEnabled = true;
            referenceLanguageNodeControl.ParentColumn = referenceLanguageColumn;
            referenceLanguageNodeControl.EditEnabled = false;
            regionalLanguageNodeControl = new MenuTextNodeTextBox();
            regionalLanguageNodeControl.DataPropertyName = "Value";
            regionalLanguageNodeControl.IncrementalSearchEnabled = true;
            regionalLanguageNodeControl.ParentColumn = regionalLanguageColumn;
            regionalLanguageNodeControl.EditEnabled = true;
            controls.Add(addressNodeControl);
            controls.Add(referenceLanguageNodeControl);
            controls.Add(regionalLanguageNodeControl);
        }

        #endregion

        #region Public methods

        /// <summary>
        /// A null resource manager leaves every label as it was, and the base class is not
        /// relabelled either.
        /// </summary>
        public override void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
            {
                return;
            }

            base.ChangeLanguage(rm);
            // The label text gets a trailing colon, so a resource string "Text version" shows as
            // "Text version:".
            textVersionLabel.Text = string.Format("{0}:", rm.GetString("TextVersion"));
            regionalLanguageLabel.Text = string.Format("{0}:", rm.GetString("RegionalLanguage"));
            addressColumn.Text = rm.GetString("Address");
            referenceLanguageColumn.Text = rm.GetString("ReferenceLanguage");
            regionalLanguageColumn.Text = rm.GetString("RegionalLanguage");
            ChangeRegionalLanguageValues(rm);
        }

        /// <summary>
        /// Rewrites each drop-down item in place and never adds or removes items, so the selected
        /// index and the index-to-code mapping survive a language change. An index with no defined
        /// enum value, or a defined value without a case below, becomes an empty string.
        /// </summary>
        private void ChangeRegionalLanguageValues(IResourceManager rm)
        {
            if (regionalLanguageValue == null || regionalLanguageValue.Items == null)
            {
                return;
            }

            for (int i = 0; i < regionalLanguageValue.Items.Count; i++)
            {
                if (!Enum.IsDefined(typeof (Iec103MTELanguageCode), i))
                {
                    regionalLanguageValue.Items[i] = string.Empty;
                    continue;
                }

                switch ((Iec103MTELanguageCode) i)
                {
                    case Iec103MTELanguageCode.German:
                        regionalLanguageValue.Items[i] = rm.GetString("LangGerman");
                        break;
                    case Iec103MTELanguageCode.English:
                        regionalLanguageValue.Items[i] = rm.GetString("LangEnglish");
                        break;
                    case Iec103MTELanguageCode.French:
                        regionalLanguageValue.Items[i] = rm.GetString("LangFrench");
                        break;
                    case Iec103MTELanguageCode.Spanish:
                        regionalLanguageValue.Items[i] = rm.GetString("LangSpanish");
                        break;
                    case Iec103MTELanguageCode.Polish:
                        regionalLanguageValue.Items[i] = rm.GetString("LangPolish");
                        break;
                    case Iec103MTELanguageCode.Russian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangRussian");
                        break;
                    case Iec103MTELanguageCode.Chinese:
                        regionalLanguageValue.Items[i] = rm.GetString("LangChinese");
                        break;
                    case Iec103MTELanguageCode.Portuguese:
                        regionalLanguageValue.Items[i] = rm.GetString("LangPortuguese");
                        break;
                    case Iec103MTELanguageCode.Dutch:
                        regionalLanguageValue.Items[i] = rm.GetString("LangDutch");
                        break;
                    case Iec103MTELanguageCode.Italian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangItalian");
                        break;
                    case Iec103MTELanguageCode.Romanian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangRomanian");
                        break;
                    case Iec103MTELanguageCode.Danish:
                        regionalLanguageValue.Items[i] = rm.GetString("LangDanish");
                        break;
                    case Iec103MTELanguageCode.Swedish:
                        regionalLanguageValue.Items[i] = rm.GetString("LangSwedish");
                        break;
                    case Iec103MTELanguageCode.Norwegian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangNorwegian");
                        break;
                    case Iec103MTELanguageCode.Turkish:
                        regionalLanguageValue.Items[i] = rm.GetString("LangTurkish");
                        break;
                    case Iec103MTELanguageCode.Hungarian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangHungarian");
                        break;
                    case Iec103MTELanguageCode.Finnish:
                        regionalLanguageValue.Items[i] = rm.GetString("LangFinnish");
                        break;
                    case Iec103MTELanguageCode.Bulgarian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangBulgarian");
                        break;
                    case Iec103MTELanguageCode.Croatian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangCroatian");
                        break;
                    case Iec103MTELanguageCode.Ukrainian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangUkrainian");
                        break;
                    case Iec103MTELanguageCode.Slovenian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangSlovenian");
                        break;
                    case Iec103MTELanguageCode.Czech:
                        regionalLanguageValue.Items[i] = rm.GetString("LangCzech");
                        break;
                    case Iec103MTELanguageCode.Belgian:
                        regionalLanguageValue.Items[i] = rm.GetString("LangBelgian");
                        break;
                    case Iec103MTELanguageCode.Greek:
                        regionalLanguageValue.Items[i] = rm.GetString("LangGreek");
                        break;
                    default:
                        regionalLanguageValue.Items[i] = string.Empty;
                        break;
                }
            }
        }

        /// <summary>
        /// The code is used directly as the item index. If there is no item at that index, the call
        /// is ignored. Setting SelectedIndex raises SelectedIndexChanged, which forwards the same
        /// code to the presenter.
        /// </summary>
        [CLSCompliant(false)]
        public void SetLanguageCode(Iec103MTELanguageCode code)
        {
            int languageCode = (int) code;
            if (regionalLanguageValue.Items.Count > languageCode)
            {
                regionalLanguageValue.SelectedIndex = languageCode;
            }
        }

        /// <summary>
        /// Setting Text raises TextChanged when the text differs. The handler parses the value and
        /// passes it back to the presenter's SetTextVersion.
        /// </summary>
        public void SetTextVersion(int version)
        {
            textVersionValue.Text = version.ToString();
        }

        #endregion

        #region Event handling methods

        /// <summary>
        /// The selected index is treated as the language code. An index of -1, meaning no
        /// selection, is not a defined value, so nothing is sent.
        /// </summary>
        private void OnRegionalLanguageValueSelectedIndexChanged(object sender, EventArgs e)
        {
            IEC103MenuTextDocumentPresenter presenter = Presenter as IEC103MenuTextDocumentPresenter;
            if (presenter != null)
            {
                int regionalLanguageIndex = regionalLanguageValue.SelectedIndex;
                if (!Enum.IsDefined(typeof (Iec103MTELanguageCode), regionalLanguageIndex))
                {
                    return;
                }

                presenter.SetRegionalLanguage((Iec103MTELanguageCode) regionalLanguageIndex);
            }
        }

        /// <summary>
        /// Non-digit, non-control characters are swallowed. Control keys such as Backspace pass
        /// through, and TextChanged handles a box that becomes empty. For a digit, the text that
        /// would result is built and must parse to a value from 1 to 255.
        /// </summary>
        private void OnTextVersionValueKeyPress(object sender, KeyPressEventArgs e)
        {
            bool handle = !(char.IsDigit(e.KeyChar) || char.IsControl(e.KeyChar));
            oldTextVersionValue = textVersionValue.Text;
            if (handle)
            {
                e.Handled = handle;
            }
            else if (char.IsDigit(e.KeyChar))
            {
                int tempTextVersionValue = 0;
                bool isValidInt = false;
                // When Selected is false, the digit is treated as appended: "25" plus '5' gives
                // 255, which is accepted, while "25" plus '6' gives 256, which is rejected.
                // Otherwise the digit replaces the selected range at SelectionStart.
                if (!textVersionValue.Selected)
                {
                    isValidInt =
                        int.TryParse(string.Format("{0}{1}", textVersionValue.Text, e.KeyChar), out tempTextVersionValue);
                }
                else
                {
                    isValidInt = int.TryParse(
                        textVersionValue.Text.Remove(textVersionValue.SelectionStart, textVersionValue.SelectionLength)
                            .Insert(textVersionValue.SelectionStart, e.KeyChar.ToString()), out tempTextVersionValue);
                }

                // The last test rejects keys that leave the number unchanged. For example,
                // inserting '0' before "5" gives "05", which parses to 5 and equals the current
                // text, so leading zeros are blocked. Typing '0' into an empty box parses to 0 and
                // fails the > 0 test.
                if (isValidInt && tempTextVersionValue > 0 && tempTextVersionValue < 256 &&
                    !textVersionValue.Text.Equals(tempTextVersionValue.ToString()))
                {
                    e.Handled = false;
                }
                else
                {
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Emptying the box, for example by deleting the last digit, restores the value saved at
        /// the last key press. That assignment raises TextChanged again with a non-empty value, and
        /// that second call reaches the presenter. Text that does not parse is not sent.
        /// </summary>
        private void OnTextVersionValueTextChanged(object sender, EventArgs e)
        {
            if (textVersionValue.Text.Equals(string.Empty) && !string.IsNullOrEmpty(oldTextVersionValue))
            {
                textVersionValue.Text = oldTextVersionValue;
                return;
            }

            IEC103MenuTextDocumentPresenter presenter = Presenter as IEC103MenuTextDocumentPresenter;
            if (presenter != null)
            {
                int textVersionIntValue;
                if (!int.TryParse(textVersionValue.Text, out textVersionIntValue))
                {
                    return;
                }
                presenter.SetTextVersion(textVersionIntValue);
            }
        }

        #endregion

        #region Override

        /// <summary>
        /// A descriptor is set on the presenter only when the proxy's protocol has a supported
        /// driver with a registered manager. Otherwise Presenter.MenuTextFile is left untouched.
        /// </summary>
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            try
            {
                int protocol = proxy.ProtocolType;
                if (Presenter.DataFacade.IsDriverSupported((ProtocolTypeEnum) protocol) &&
                    Presenter.DataFacade.Drivers.GetManager(protocol) != null)
                {
                    IEC103MTEFile menuTextFile = new IEC103MTEFile();
                    // The path is split into directory and file name, so "dir\menu.ext" gives
                    // FilePath "dir" and FileName "menu.ext".
                    menuTextFile.FilePath = Path.GetDirectoryName(proxy.Path);
                    menuTextFile.FileName = Path.GetFileName(proxy.Path);
                    // Device identity fields come from the nearest DataDevice ancestor of the
                    // proxy's data. Without one, they keep the new file object's defaults.
                    DataDevice parentDevice = proxy.TypedData.GetFirstParentByType<DataDevice>();
                    if (parentDevice != null)
                    {
                        menuTextFile.Type = parentDevice.Type;
                        menuTextFile.Model = parentDevice.Model;
                        menuTextFile.Issue = parentDevice.ModelIssue;
                        menuTextFile.Language = parentDevice.Language;
                    }

                    Presenter.MenuTextFile = menuTextFile;
                }
            }
            finally
            {
                // Runs in finally so the base class always receives the proxy. An exception thrown
                // above still propagates after this call.
                base.OnSetFileProxy(proxy);
            }
        }

        /// <summary>
        /// An empty search text returns at once and leaves the previous searchResults in place.
        /// Nodes whose Tag is not a menu-text item are skipped. A node matches when the lower-cased
        /// address, reference name or regional value contains the search text.
        /// </summary>
        protected override void Search(IEnumerable<TreeNodeAdv> nodesCollection, string searchedText)
        {
            if (string.IsNullOrEmpty(searchedText))
            {
                return;
            }
            List<TreeNodeAdv> searchResultsList = new List<TreeNodeAdv>();
            foreach (TreeNodeAdv treeNode in nodesCollection)
            {
                IEC103MenuTextDocumentItem item = treeNode.Tag as IEC103MenuTextDocumentItem;
                if (item == null)
                {
                    continue;
                }
                if (item.Address.ToLower().Contains(searchedText)
                    || item.Name.ToLower().Contains(searchedText)
                    || item.Value.ToLower().Contains(searchedText))
                {
                    searchResultsList.Add(treeNode);
                }
            }

            // The matches replace the base class's result array. SelectNextResult then moves the
            // tree selection to the next match.
            searchResults = searchResultsList.ToArray();
            base.SelectNextResult();
        }

        #endregion

        #region Protected methods

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion


        #region CALL Responsibility

        /// <summary>
        /// Designer-style setup that sets the form's size and font-based scaling. The working
        /// columns and toolbar items are built by the Add overrides, not here.
        /// </summary>
        [SuppressMessage("Microsoft.ControlHandler", "CH101:RenameControlsAccordingToNamingStrategy")]
        private void InitializeComponent()
        {
            this.treeColumn1 = new Melrovex.TLV.Tree.TreeColumn();
            this.treeColumn3 = new Melrovex.TLV.Tree.TreeColumn();
            this.SuspendLayout();
            // 
            // treeColumn1
            // 
            this.treeColumn1.SortOrder = System.Windows.Forms.SortOrder.None;
            this.treeColumn1.Text = "";
            this.treeColumn1.TooltipText = null;
            this.treeColumn3.SortOrder = System.Windows.Forms.SortOrder.None;
            this.treeColumn3.Text = "";
            this.treeColumn3.TooltipText = null;
            // 
            // IEC103MenuTextDocument
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(868, 284);
            this.Name = "IEC103MenuTextDocument";
            this.Text = "IEC103MenuTextDocument";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
