/*
 * Driver contract between the UI and a device: open and close the link, read or write data items
 * by index, switch auto read and write, and reboot. Operations return int codes, and connection
 * changes and problems arrive through events.
 */
using VelraBex.Infrastructure.Translator;

namespace DataModel.G5
{
    /// <summary>
    /// Interface for setting driver properties/behavior.
    /// 将UI交互的对象，从具体类中暴露出来
    /// </summary>
    public interface IDriver
    {
        ITranslator Translator { get; }
        IParameterDB ParameterDb { get; }
        Device GetHLDevice();
        IMultiTaskHandler GetTaskHandler();

        event System.Action<IDriver, bool, Device.ErrorCode> OnConnectedChanged;

        event System.Action<IDriver, Device.Topic, int> OnProblem;

        int Open();
        int Close();

        int ReadDataItem(IDataItem item, int index);
        int WriteDataItem(IDataItem parameter, int index);

        int GetAutoReadWriteState(out bool read, out bool write);
        int SetAutoReadWriteState(bool read, bool write);

        int Reboot(bool highPriority = true);
    }
}
