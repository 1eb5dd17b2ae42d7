/*
 * Runs a modal editor for one file type: its name, extension, protocol, related file types and
 * external editors. The constructor copies the incoming type's relations into private lists, and
 * OnLoad fills the protocol combo and both checked lists from them. Check, select and checkbox
 * handlers then edit those private lists in place. The caller reads TypeName, Extension,
 * ProtocolType, RelatedTypes and RelatedEditors after OnOkClick has set DialogResult.OK. Each
 * checked list's item indexes line up with mFileTypes or mFileEditors, because the populate
 * methods fill each list and its backing list in the same order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Infrastructure;

namespace Studio.View.Panel.Options.Dialogs
{
    public partial class DialogFileTypeEdit : Form
    {
        /// <summary>
        /// Source of candidate related types; PopulateRelatedTypesList filters it by the selected
        /// protocol.
        /// </summary>
        private FileTypesCollection mFileTypesCollection;
        /// <summary>
        /// Maps the protocol names shown in the combo to their numeric protocol types, and is
        /// enumerated in the same order both for mDriverIdx and for the combo items.
        /// </summary>
        private Dictionary<string, int> mProtocols;
        /// <summary>
        /// Combo index of the protocol to select on load, found by position in mProtocols rather
        /// than by key.
        /// </summary>
        private int mDriverIdx;
        /// <summary>
        /// Only the editors that are FileExternalEditor instances, in the same order as the items
        /// of mEditorsCheckedListBox.
        /// </summary>
        private readonly List<FileExternalEditor> mFileEditors = new List<FileExternalEditor>();
        /// <summary>
        /// The candidate related types for the current protocol, in the same order as the items of
        /// mRelTypesCheckedListBox.
        /// </summary>
        private readonly List<FileType> mFileTypes = new List<FileType>();
        /// <summary>
        /// Relations edited by the dialog; entries are new RelatedFileType objects, so edits do not
        /// touch the lists of the type passed in.
        /// </summary>
        private readonly List<RelatedFileType> mRelatedTypes = new List<RelatedFileType>();
        private readonly List<RelatedFileExternalEditor> mRelatedEditors = new List<RelatedFileExternalEditor>();
        private string mExtension;
        private string mTypeName;
        /// <summary>
        /// The file type being edited, or null when a new one is being created; it is left out of
        /// its own related-type candidates.
        /// </summary>
        private FileType mSelectedType;
 
        /// <summary>
        /// Set when the edited type has a related editor that is not a RelatedFileExternalEditor;
        /// it disables the extension and protocol inputs.
        /// </summary>
        private bool mIsReadOnly;
        /// <summary>
        /// Blocks OnRequiredCheckStateChanged while ShowTypeRequired sets both checkboxes from
        /// code.
        /// </summary>
        private bool mStopPerformRequired;
        /// <summary>
        /// The relation whose Required and Default flags the two checkboxes currently show and
        /// edit, or null when they are hidden.
        /// </summary>
        private RelatedFileType mActualFileType;
        /// <summary>
        /// The related editor whose arguments the arguments text box currently shows and edits, or
        /// null when it is hidden.
        /// </summary>
        private RelatedFileExternalEditor mActualEditor;
        private char[] keyPressExtensionInvalidChars;
        private char[] clipboardExtensionInvalidChars;

        /// <summary>
        /// Gets the name of the type.
        /// </summary>
        /// <value>The name of the type.</value>
        public string TypeName
        {
            get { return mTypeName; }
        }

        /// <summary>
        /// Gets the extension.
        /// </summary>
        /// <value>The extension.</value>
        public string Extension
        {
            get { return mExtension; }
        }

        /// <summary>
        /// Gets the protocol type.
        /// </summary>
        /// <value>The type of the protocol.</value>
        public int ProtocolType
        {
            // Read live from the combo, so it reflects the selection at the time of the call.
            get { return SelectedProtocolType(); }
        }

        /// <summary>
        /// Gets the related types.
        /// </summary>
        /// <value>The related types.</value>
        public List<RelatedFileType> RelatedTypes
        {
            // Removes from the shared mRelatedTypes any relation whose type belongs to another
            // protocol, then returns that same list instance. Switching protocol in the combo does
            // not drop those relations, so they are only pruned here. For example, with protocol 2
            // selected and relations to types of protocols 1 and 2, only the protocol 2 relation
            // stays.
            get
            {
                int selectedProtocolType = SelectedProtocolType();
                // Matches are collected first and removed in a second loop, because removing from
                // a List while enumerating it with foreach throws.
                List<RelatedFileType> typesToDelete = new List<RelatedFileType>();
                foreach (RelatedFileType item in mRelatedTypes)
                {
                    if (item.RelatedType.ProtocolType != selectedProtocolType)
                        typesToDelete.Add(item);
                }
                foreach (RelatedFileType item in typesToDelete)
                {
                    mRelatedTypes.Remove(item);
                }
                typesToDelete.Clear();
                return mRelatedTypes;
            }
        }

        /// <summary>
        /// Gets the related editors.
        /// </summary>
        /// <value>The related editors.</value>
        public List<RelatedFileExternalEditor> RelatedEditors
        {
            get { return mRelatedEditors; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DialogFileTypeEdit"/> class.
        /// </summary>
        /// <param name="protocols">The protocols.</param>
        /// <param name="fileEditors">The file editors.</param>
        /// <param name="fileTypes">The file types.</param>
        public DialogFileTypeEdit(Dictionary<string, int> protocols, FileEditorsCollection fileEditors, FileTypesCollection fileTypes):this (protocols,fileEditors,fileTypes, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DialogFileTypeEdit"/> class.
        /// </summary>
        /// <param name="protocols">The protocols.</param>
        /// <param name="fileEditors">The file editors.</param>
        /// <param name="fileTypes">The file types.</param>
        /// <param name="fileType">Type of the file.</param>
        public DialogFileTypeEdit(Dictionary<string, int> protocols, FileEditorsCollection fileEditors, FileTypesCollection fileTypes, FileType fileType)
        {
            // Everything is copied into fields before InitializeComponent, because the designer
            // wiring and later OnLoad read these fields.
            mSelectedType = fileType;
            mFileTypesCollection = fileTypes;
            foreach (IFileEditor item in fileEditors)
            {
                FileExternalEditor editor = item as FileExternalEditor;
                if (editor != null)
                    mFileEditors.Add(editor);
            }

            // With a null fileType, both relation lists stay empty and the name and extension
            // start as empty strings.
            mRelatedTypes.Clear();
            mRelatedEditors.Clear();
            mExtension = String.Empty;
            mTypeName = String.Empty;
            if(fileType!=null)
            {
                mExtension = fileType.NoDotExtension;
                mTypeName = fileType.Name;
                foreach (RelatedFileType item in fileType.RelatedTypes)
                {
                    RelatedFileType copy = new RelatedFileType(item.RelatedType);
                    copy.IsRequired = item.IsRequired;
                    copy.IsDefault = item.IsDefault;
                    mRelatedTypes.Add(copy);
                }
                foreach (IFileEditor item in fileType.RelatedEditors)
                {
                    RelatedFileExternalEditor editor = item as RelatedFileExternalEditor;
                    if (editor != null)
                    {
                        // A fresh wrapper is built around the same editor, with its arguments
                        // copied, so that Cancel leaves the original relation unchanged.
                        RelatedFileExternalEditor copy = new RelatedFileExternalEditor(editor.RelatedEditor);
                        copy.Arguments = editor.Arguments;
                        mRelatedEditors.Add(copy);
                    }
                    else
                        mIsReadOnly = true;
                }
            }
            
            mProtocols = protocols;
            mDriverIdx = 0;
            // Counts entries until the value matches the type's protocol; for protocols
            // {"A":1,"B":2} and a type with protocol 2 the index is 1. Without a fileType, index 0
            // selects the first protocol.
            if (fileType != null) 
            {
                foreach (var protocol in protocols)
                {
                    if (protocol.Value == fileType.ProtocolType)
                        break;
                    mDriverIdx++;
                }
            }
            InitializeComponent();
            // The arguments box and both relation checkboxes start hidden until an item with an
            // existing relation is selected.
            mLblArguments.Visible = false;
            mTxtBoxArguments.Visible = false;
            mCBRequire.Visible = false;
            mCBDefault.Visible = false;
            mExtensionTextBox.Enabled = !mIsReadOnly;
            mProtocolCB.Enabled = !mIsReadOnly;
            clipboardExtensionInvalidChars = FileTypeUtils.AllInvalidChars;
            keyPressExtensionInvalidChars = FileTypeUtils.InvalidChars;
            CommandManager.RegisterHandlers(this);
        }

        private bool ValidData()
        {
            bool ret = true;
            //Delete all dots in the beginning.
            while (mExtension.IndexOf('.') == 0)
                mExtension = mExtension.Substring(1);

            if (string.IsNullOrEmpty(mExtension))
                ret = false;
            if (string.IsNullOrEmpty(mTypeName))
                ret = false;

            return ret;
        }

        /// <summary>
        /// Trims both inputs and writes them back into the boxes, so Extension and TypeName return
        /// the trimmed text. An extension made only of dots, such as " .. ", returns without
        /// setting DialogResult and the dialog stays open. Otherwise the shared FileTypeUtils check
        /// decides whether to close with OK or to show its warning text.
        /// </summary>
        private void OnOkClick(object sender, EventArgs e)
        {
            
            mExtension = mExtensionTextBox.Text.Trim();
            mTypeName = mTypeNameTextBox.Text.Trim();
            mExtensionTextBox.Text = mExtension;
            mTypeNameTextBox.Text = mTypeName;
            if (string.IsNullOrEmpty(mExtensionTextBox.Text.Replace(".", "")))
            {
                return;
            }
            if (FileTypeUtils.IsValidExtension(mExtension))
                DialogResult = DialogResult.OK;
            else
            {
                string message = FileTypeUtils.GetExtensionErrorMessage(mExtension);
                MessageBox.Show(string.Format("{0}.", message), LanguageResources.GetString("Warning"),
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);

            }
        }

        private void OnCancelClick(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Populates the related types list.
        /// </summary>
        private void PopulateRelatedTypesList()
        {
            mRelTypesCheckedListBox.Items.Clear();
            mFileTypes.Clear();
            int selectedProtocolType = SelectedProtocolType();
            foreach (FileType item in mFileTypesCollection)
            {
                if (item.ProtocolType == selectedProtocolType && item != mSelectedType)
                    mFileTypes.Add(item);
            }
            foreach (FileType item in mFileTypes)
            {
                bool isRequired = false;
                foreach (RelatedFileType relatedType in mRelatedTypes)
                {
                    if (relatedType.RelatedType == item)
                    {
                        isRequired = true;
                        break;
                    }
                }
                string line = String.Format("{0} - {1}", item.NoDotExtension, item.Name);
                mRelTypesCheckedListBox.Items.Add(line, isRequired);
            }

        }

        /// <summary>
        /// Selecteds the type of the protocol.
        /// </summary>
        private int SelectedProtocolType()
        {
            return mProtocols[(string)mProtocolCB.SelectedItem];
        }

        /// <summary>
        /// Populates the related editors list.
        /// </summary>
        private void PopulateRelatedEditorsList()
        {
            mEditorsCheckedListBox.Items.Clear();

            foreach (FileExternalEditor editor in mFileEditors)
            {
                bool isRelated = GetRelatedEditor(editor) != null;
                mEditorsCheckedListBox.Items.Add(editor.Name, isRelated);
            }
        }

        /// <summary>
        /// Called when [load].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("ChangeLanguage")]
        private void OnLoad(object sender, EventArgs e)
        {
            mProtocolCB.Items.Clear();
            foreach (KeyValuePair<string, int> item in mProtocols)
            {
                mProtocolCB.Items.Add(item.Key);
            }
            mProtocolCB.SelectedIndex = mDriverIdx;
            mExtensionTextBox.Text = mExtension;
            mTypeNameTextBox.Text = mTypeName;
            if (mExtension.Equals(String.Empty) || mTypeName.Equals(String.Empty))
            {
                mButtonOk.Enabled = false;
            }
            PopulateRelatedEditorsList();
            PopulateRelatedTypesList();

            if (!DesignMode)
                ChangeLanguage(LanguageResources.Manager);
        }

        /// <summary>
        /// Changes the UI language
        /// </summary>
        /// <param name="rm">The new language</param>
        public void ChangeLanguage(IResourceManager rm)
        {
            mLblTitle.Text = string.Format("{0}...", rm.GetString("FileType"));
            mLblProtocol.Text = rm.GetString("Protocol");
            mRelTypesLabel.Text = rm.GetString("RelatedTypes");
            mLblArguments.Text = rm.GetString("Arguments");
            mTxtBoxArguments.PromptText = rm.GetString("TypeEditorParametersHere");
            mCBRequire.Text = rm.GetString("RequiredRelatedType");

            Text = rm.GetString("FileTypeManagment");
            mEditorsLabel.Text = rm.GetString("Editors");
            mExtensionLabel.Text = rm.GetString("Extension");
            mExtensionTextBox.PromptText = rm.GetString("FileExtension");
            mNameLabel.Text = rm.GetString("Name");
            mTypeNameTextBox.PromptText = rm.GetString("TypeFileTypeNameHere");
            mButtonCancel.Text = rm.GetString("Cancel");
            mButtonOk.Text = rm.GetString("OK");
            mLblInfo.Text = rm.GetString("PleaseEnterFileTypeInformation");
            mCBDefault.Text = rm.GetString("StartAsDefault");
        }

        /// <summary>
        /// Finds the relation wrapping this exact editor instance, compared by reference; it
        /// returns null when there is none.
        /// </summary>
        private RelatedFileExternalEditor GetRelatedEditor(FileExternalEditor editor)
        {
            RelatedFileExternalEditor ret = null;
            foreach(RelatedFileExternalEditor item in mRelatedEditors)
            {
                if (item.RelatedEditor == editor)
                {
                    ret =  item;
                    break;
                }
            }
            
            return ret;
        }

        /// <summary>
        /// ItemCheck fires before the checked state changes, so e.NewValue gives the state being
        /// applied. The handler only adds a relation when none exists and only removes one that
        /// exists, so repeated events leave no duplicates.
        /// </summary>
        private void OnEditorsItemCheck(object sender, ItemCheckEventArgs e)
        {
            int index = e.Index;
            FileExternalEditor editor = mFileEditors[index];
            if (editor != null)
            {
                RelatedFileExternalEditor rEditor = GetRelatedEditor(editor);

                if (e.NewValue == CheckState.Checked)
                {
                    if (rEditor == null)
                    {
                        rEditor = new RelatedFileExternalEditor(editor);
                        mRelatedEditors.Add(rEditor);
                    }
                }
                else
                {
                    if(rEditor!=null)
                        mRelatedEditors.Remove(rEditor);
                }
            }
        }

        /// <summary>
        /// Same pattern as the editors list: mFileTypes[e.Index] is the type for the toggled item.
        /// A new relation starts with the RelatedFileType defaults, and unchecking discards its
        /// Required and Default flags.
        /// </summary>
        private void OnRelTypesItemCheck(object sender, ItemCheckEventArgs e)
        {
            int index = e.Index;
            FileType type = mFileTypes[index];
            if(type!=null)
            {
                bool isRelType = false;
                RelatedFileType rType = null;
                foreach (RelatedFileType item in mRelatedTypes)
                {
                    if(item.RelatedType == type)
                    {
                        isRelType = true;
                        rType = item;
                        break;
                    }
                }
                if (e.NewValue == CheckState.Checked)
                {
                    if(!isRelType)
                        mRelatedTypes.Add(new RelatedFileType(type));
                }
                else
                {
                    if(isRelType)
                        mRelatedTypes.Remove(rType);
                }
            }
        }

        /// <summary>
        /// Shared by both checkboxes. When Default is checked, it clears IsDefault on every
        /// relation before setting it on the current one, so at most one relation is the default.
        /// </summary>
        private void OnRequiredCheckStateChanged(object sender, EventArgs e)
        {
            if (mStopPerformRequired)
                return;
            if (mActualFileType == null)
                return;

            mActualFileType.IsRequired = mCBRequire.Checked;
            if(mCBDefault.Checked)
            {
                foreach (var type in mRelatedTypes)
                {
                    if(type!=null)
                    {
                        type.IsDefault = false;
                    }
                }
            }
            mActualFileType.IsDefault = mCBDefault.Checked;
        }

        private void OnProtocolSelectedIndexChanged(object sender, EventArgs e)
        {
            // Keeps mDriverIdx in step so that a later OnLoad reselects the same protocol.
            // Relations of the old protocol stay in mRelatedTypes until RelatedTypes is read.
            mDriverIdx = mProtocolCB.SelectedIndex;
            PopulateRelatedTypesList();
        }

        /// <summary>
        /// Shows the arguments box only for an editor that is already checked as related.
        /// mActualEditor is set before the text is assigned, so the TextChanged handler writes the
        /// value back into that same relation and not into the previous one.
        /// </summary>
        private void ShowEditorArguments()
        {
            int index = mEditorsCheckedListBox.SelectedIndex;
            bool stopPerformText = false;
            if(index>=0)
            {
                FileExternalEditor editor = mFileEditors[index];
                if(editor!=null)
                {
                    RelatedFileExternalEditor rEditor = GetRelatedEditor(editor);
                    if (rEditor!=null)
                    {
                        mActualEditor = rEditor;
                        mTxtBoxArguments.Text = rEditor.Arguments;
                        stopPerformText = true;

                    }
                }
            }
            if(!stopPerformText)
            {
                mActualEditor = null;
            }

            mLblArguments.Visible = stopPerformText;
            mTxtBoxArguments.Visible = stopPerformText;
        }

        /// <summary>
        /// Shows the two checkboxes only for a type that is already related. The guard flag is
        /// raised while they are set from code, because otherwise the first assignment would fire
        /// OnRequiredCheckStateChanged and write half-updated flags into the previously shown
        /// relation.
        /// </summary>
        private void ShowTypeRequired()
        {
            int index = mRelTypesCheckedListBox.SelectedIndex;
            bool stopPerformRequired = false;
            if(index>=0)
            {
                FileType type = mFileTypes[index];
                if(type!=null)
                {
                    RelatedFileType rType = null;
                    foreach (RelatedFileType item in mRelatedTypes)
                    {
                        if(item.RelatedType == type)
                        {
                            rType = item;
                            break;
                        }
                    }
                    if(rType!=null)
                    {
                        mStopPerformRequired = true;
                        mCBRequire.Checked = rType.IsRequired;
                        mCBDefault.Checked = rType.IsDefault;
                        mActualFileType = rType;
                        stopPerformRequired = true;
                        mStopPerformRequired = false;
                    }
                }
            }
            if(!stopPerformRequired)
            {
                mActualFileType = null;
            }
            mCBRequire.Visible = stopPerformRequired;
            mCBDefault.Visible = stopPerformRequired;
        }

        private void OnFileTypeSelect(object sender, EventArgs e)
        {
            ShowTypeRequired();
        }

        private void OnEditorSelect(object sender, EventArgs e)
        {
            ShowEditorArguments();
        }

        /// <summary>
        /// Writes every keystroke straight into the current relation, so no separate save step is
        /// needed.
        /// </summary>
        private void OnEditorArgumentsChanged(object sender, EventArgs e)
        {
            if(mActualEditor != null)
            {
                mActualEditor.Arguments = mTxtBoxArguments.Text;
            }
        }

        /// <summary>
        /// Double-click refreshes the checkboxes too, since checking an item may create its
        /// relation after the selection has already changed.
        /// </summary>
        private void mRelTypesCheckedListBox_DoubleClick(object sender, EventArgs e)
        {
            ShowTypeRequired();
        }

        private void mExtensionTextBox_KeyPressed(object sender, KeyPressEventArgs e)
        {
        }

        private void mExtensionTextBox_Pasting(object sender, CancelEventArgs e)
        {
            Clipboard.GetText();
        }

        /// <summary>
        /// Double-click refreshes the arguments box after a check has just created the editor
        /// relation.
        /// </summary>
        private void mEditorsCheckedListBox_DoubleClick(object sender, EventArgs e)
        {
            ShowEditorArguments();
        }

        /// <summary>
        /// OK is enabled only while both boxes hold non-blank text.
        /// </summary>
        private void mTypeNameTextBox_TextChanged(object sender, EventArgs e)
        {
            if(!string.IsNullOrEmpty(mTypeNameTextBox.Text.Trim()) && !string.IsNullOrEmpty(mExtensionTextBox.Text.Trim()))
            {
                mButtonOk.Enabled = true;
            }
            else
            {
                mButtonOk.Enabled = false;
            }
        }

        private void mExtensionTextBox_TextChanged(object sender, EventArgs e)
        {
            // An extension of exactly "." also keeps OK disabled. Longer dot-only input such as
            // ".." enables OK, and OnOkClick then rejects it.
            if (!string.IsNullOrEmpty(mTypeNameTextBox.Text.Trim()) && !string.IsNullOrEmpty(mExtensionTextBox.Text.Trim()) && !mExtensionTextBox.Text.Equals("."))
            {
                mButtonOk.Enabled = true;
            }
            else
            {
                mButtonOk.Enabled = false;
            }
        }
    }
}
