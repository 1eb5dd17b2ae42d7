namespace VelraBex.Infrastructure.Domain.Logic
{
    /// <summary>
    /// One element of a logic workspace: an input, a gate, a logic output or an output.
    /// </summary>
    public interface ILogicItem
    {
        string TagId { get; set; }
        bool IsValid { get; }
        int? OrderNumber { get; }

        /// <summary>
        /// Position of the item when the logic is rebuilt.
        /// </summary>
        int ItemsBuildIndex { get; set; }

        int? RowIndex { get; }
        int InRowIndex { get; }
        void SetRowIndex(int rowIndex, int inRowIndex = 0);
    }
}
