namespace Studio.Data.Library.Container
{
    /// <summary>
    /// Transaction states uses while delete a device folder
    /// </summary>
    public enum FileTransactionStateEnum {NoInited, Inited, Started, Rollbacked, Ended}
}
