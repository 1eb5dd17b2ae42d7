/*
 * Builds a tree of display items over setting elements, where each node wraps one ISettingElement
 * and reads its modified, template and description state straight from it. A node joins its
 * parent's child list when constructed, so children keep construction order. Subclasses fill Name,
 * Value, Address, IconIdx and IsEditable through protected setters and implement UpdateValues to
 * refresh them.
 */
#region namespaces
using System.Collections.Generic;
using System.Drawing;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
#endregion

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Data must be non-null, since IsModified, IsTemplate, UserNote and the flag resets
    /// dereference it.
    /// </summary>
    public abstract class SettingsDocumentBaseItem
    {
        #region change observableCollection to avoid low performance issue if we remove in the beginning of collection
        private readonly List<SettingsDocumentBaseItem> mChildrens = new List<SettingsDocumentBaseItem>();

        public ISettingElement Data { get; private set; }
        public List<SettingsDocumentBaseItem> Childrens => mChildrens;
        #endregion

        /// <summary>
        /// Stays -1 until a subclass sets it.
        /// </summary>
        public virtual int IconIdx
        {
            get
            {
                return mIconIdx;
            }
            protected set
            {
                mIconIdx = value;
            }
        }
        private int mIconIdx = -1;

        /// <summary>
        /// Always returns null and discards assigned values.
        /// </summary>
        public Image Icon
        {
            get
            {
                return null;
            }
            set
            {
            }
        }

        public string Name
        {
            get
            {
                return mName;
            }
            protected set
            {
                mName = value;
            }
        }
        private string mName = string.Empty;

        public bool IsModified
        {
            get
            {
                return Data.IsModified;
            }
        }

        /// <summary>
        /// Writes through to Data rather than keeping a field on the node.
        /// </summary>
        public bool IsTemplateModified
        {
            get
            {
                return Data.IsTemplateModified;
            }
            protected set
            {
                Data.IsTemplateModified = value;
            }
        }

        public bool IsDescriptionModified { get; set; } = false;

        public bool IsTemplate
        {
            get
            {
                return Data.IsTemplate;
            }
        }

        public virtual bool IsEditable
        {
            get
            {
                return mIsEditable;
            }
            protected set
            {
                mIsEditable = value;
            }
        }
        private bool mIsEditable = true;

        public string Value
        {
            get
            {
                return mValue;
            }
            protected set
            {
                mValue = value;
            }
        }
        private string mValue = string.Empty;

        /// <summary>
        /// Builds one line of indent spaces, address, name and value, ended by a newline; for
        /// example indentation 2, address "1.2", name "Speed" and value "10" give "  1.2 Speed 10"
        /// plus the newline.
        /// </summary>
        public virtual string GetClipboardValue(int indentation)
        {
            return string.Format("{0}{1} {2} {3}{4}", new string(' ', indentation), Address, Name, Value, System.Environment.NewLine);
        }

        /// <summary>
        /// A one-element sequence holding Value unless a subclass overrides it.
        /// </summary>
        public virtual IEnumerable<string> FullValuePresentation
        {
            get
            {
                return new string[] { Value };
            }
        }

        public string Address
        {
            get
            {
                return mAddress;
            }
            protected set
            {
                mAddress = value;
            }
        }
        private string mAddress = string.Empty;

        public string UserNote
        {
            get
            {
                return Data.Description;
            }
        }

        /// <summary>
        /// Assigning Parent after construction does not move the node between Childrens lists; only
        /// the constructor adds it.
        /// </summary>
        public SettingsDocumentBaseItem Parent { get; set; }

        public abstract void UpdateValues();

        #region internal members
        /// <summary>
        /// Links into the parent's children before storing Data, and keeps the same element as Tag.
        /// </summary>
        internal SettingsDocumentBaseItem(SettingsDocumentBaseItem parent, ISettingElement settingItem)
        {
            Parent = parent;
            if (Parent != null)
                Parent.Childrens.Add(this);
            Data = settingItem;
            Tag = settingItem;
        }
        #endregion

        #region public virtual methos
        /// <summary>
        /// Clears the node's own flags and, when the element is an ISetting, calls
        /// ResetInitialValue on it; child nodes are not visited.
        /// </summary>
        public virtual void RemoveModifyFlag()
        {
            Data.IsModified = false;
            IsDescriptionModified = false;
            IsTemplateModified = false;
            var setting = Data as ISetting;
            if (setting != null)
            {
                setting.ResetInitialValue();
            }
        }
        #endregion

        #region public prperties
        public object Tag { get; private set; }

        public bool IsModifiedSilent { get; set; }
        #endregion
    }
}
