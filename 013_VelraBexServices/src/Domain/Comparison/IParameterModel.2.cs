namespace VelraBex.Services.Domain.Comparison
{
    /// <summary>
    /// Common contract for compared parameters; Name identifies the parameter.
    /// </summary>
    public interface IParameterModel
    {
        string Name { get; set; }
    }
}
