namespace RelayCom.VepsetStack
{
    /// <summary>
    /// The parameter database of a device as the communication stack reads and writes it.
    /// </summary>
    public interface IParameterDB : DataModel.G5.IParameterDB
    {
        Device Device { get; }

        DBItem FindDBItem(string itemName);
    }
}
