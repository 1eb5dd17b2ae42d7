/*
 * Holds data under an InternalClipboardDataFormat tag; besides Unknown, Settings is the only
 * format defined.
 */
namespace Studio.Data.Facade
{
    public interface IInternalClipboard
    {
        InternalClipboardDataFormat CurrentFormat { get; }

        object CurrentData { get; }

        void SetData(InternalClipboardDataFormat format, object data);

        object GetData(InternalClipboardDataFormat format);

        bool GetDataPresent(InternalClipboardDataFormat format);
    }

    public enum InternalClipboardDataFormat
    {
        Unknown = 0,
        Settings
    }
}
