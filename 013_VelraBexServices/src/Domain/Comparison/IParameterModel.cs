namespace VelraBex.Services.Domain.Comparison
{
    /// <summary>
    /// Shared by every item that can be placed in a group.
    /// Common contract for compared parameters; Name identifies the parameter.
    /// </summary>
    public interface IParameterModel
    {
        string Name { get; set; }
    }
}
