/*
 * Identifies a setting item by source file type, full name, name and property. Items can be tested
 * for equality and for compatibility.
 */
using System;

namespace Lorvenia.SettingConverter.Interface.SettingFiles
{
    public interface IItemId : IEquatable<IItemId>
    {
        SettingFileType ItemSource { get; set; }

        string ItemFullName { get; }

        string ItemName { get; }

        string ItemProperty { get; }

        bool IsCompatible(IItemId other);
    }
}
