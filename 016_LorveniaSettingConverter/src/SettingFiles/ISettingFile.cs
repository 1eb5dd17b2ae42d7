/*
 * Read access to one loaded setting file: it looks up a setting by id or by display name, returns
 * a setting as a rule operand, and looks up a matrix. The display-name lookup returns a sequence,
 * so one name can yield several settings.
 */
#region ========================================================================= USING =====================================
using System.Collections.Generic;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.SettingFiles.Matrices;
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public interface ISettingFile
    {
        string FilePrefix { get; }
        string Product { get; }

        Setting GetSetting(IItemId id);
        IEnumerable<Setting> GetSetting(string displayName);

        IOperand GetSettingOperand(IItemId id);

        Matrix GetMatrix(IItemId id);
    }
}
