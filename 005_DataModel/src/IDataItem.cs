namespace DataModel
{
    /// <summary>
    /// Базовый интерфейс, облегчает управление пересылкой
    /// </summary>
    public interface IDataItem
    {
        // 用于调试；
        string GetPath();
    }
}
