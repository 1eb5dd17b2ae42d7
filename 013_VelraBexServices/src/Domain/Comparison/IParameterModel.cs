namespace VelraBex.Services.Domain.Comparison
{
    /// <summary>
    /// Shared by every item that can be placed in a group.
    /// </summary>
    public interface IParameterModel
    {
        string Name { get; set; }
    }
}
