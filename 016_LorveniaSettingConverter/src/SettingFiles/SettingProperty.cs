/*
 * Base for a named property of a Setting that also acts as a unary variable operand in rule
 * expressions. Its Id is derived at construction from the owning setting's Id plus the property
 * name. ToFormattedString renders it as a display name, as a report entry combining the subclass's
 * value text and the unit, or as a variable reference built from the Id. UpdateSettingProperties
 * lets a property ask its setting to refresh its other properties while guarding against re-entry.
 */
using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public abstract class SettingProperty : Operand, IVariableOperand
    {
        #region Constructor

        /// <summary>
        /// SetId runs last because it needs both Setting and Name. With a null setting, Id stays
        /// null.
        /// </summary>
        protected SettingProperty(OperandResultType resultType, OperandType type, Setting setting, string name,
            string nameIndent, bool native)
            : base(OperandArity.Unary, resultType, type)
        {
            this.Setting = setting;
            this.Name = name;
            this.NameIndent = nameIndent;
            this.Native = native;

            this.SetId();
        }

        /// <summary>
        /// Uses an empty NameIndent.
        /// </summary>
        protected SettingProperty(OperandResultType resultType, OperandType type, Setting setting, string name,
            bool native)
            : this(resultType, type, setting, name, string.Empty, native)
        {
        }
        #endregion

        #region Abstract methods
        protected abstract string GetValueString();
        #endregion

        #region Public members

        #region Properties
        public Setting Setting { get; }
        public Interface.SettingFiles.IItemId Id { get; protected set; }
        public string Name { get; }
        public string NameIndent { get; }

        public bool Native { get; }
        public int Index { get; set; } = -1;
        /// <summary>
        /// True when there is no owning setting or the setting is not hidden.
        /// </summary>
        public bool Exists => (this.Setting == null || !this.Setting.Hidden);
        public bool Selectable { get; set; }

        public SettingPropertyDependency Dependency { get; set; }

        public string FullDisplayName
        {
            get
            {
                // Produces the file prefix followed by the setting's full display name, then " : "
                // and the property name.
                return string.Format(Globals.InternalFormatProvider, "{0}{1} : {2}",
                    this.Setting.FilePrefix, this.Setting.FullDisplayName, this.Name);
            }
        }

        #endregion
        #endregion

        #region Public methods

        public void SetId()
        {
            if (this.Setting != null)
            {
                // Combines the setting Id's source, full name and item name with this property's
                // name.
                this.Id = new ItemId(this.Setting.Id.ItemSource, this.Setting.Id.ItemFullName,
                    this.Setting.Id.ItemName, this.Name);
            }
        }

        protected void UpdateSettingProperties()
        {
            if (this.Setting != null)
            {
                // The flag lives on the Setting. While one update is running, calls from any
                // property of the same setting return without doing anything. The finally block
                // clears the flag even when UpdateProperties throws.
                if (this.Setting.UpdatePropertiesInProgress == false)
                {
                    try
                    {
                        this.Setting.UpdatePropertiesInProgress = true;
                        this.Setting.UpdateProperties(this.Name);
                    }
                    finally
                    {
                        this.Setting.UpdatePropertiesInProgress = false;
                    }
                }
            }
        }

        public override string ToFormattedString(OperandFormat format)
        {
            switch (format)
            {
                case OperandFormat.Preview:
                    return FullDisplayName;
                case OperandFormat.ReportFullNames:
                    // When Unit is null the trailing space stays, as in "name (=5 )".
                    return string.Format(Globals.InternalFormatProvider, "{0} (={1} {2})",
                        FullDisplayName, GetValueString(), (Unit!=null) ? Unit.ToString() : string.Empty);
                case OperandFormat.ReportIdentifiers:
                    return string.Format(Globals.InternalFormatProvider, "{0} (={1} {2})",
                        Id.ToString(), GetValueString(), (Unit!=null) ? Unit.ToString() : string.Empty);
                default:
                    // Any other format renders the Id through RuleConsts.VariableFormat.
                    return string.Format(Globals.InternalFormatProvider, RuleConsts.VariableFormat,
                        Id.ToString());
            }
        }
        #endregion
    }
}
